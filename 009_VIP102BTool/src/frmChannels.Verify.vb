' Checks the channel settings form before it is saved, reporting only the first problem it finds.
' VerifyData runs its checks in a fixed order. Each check is guarded by ValMsg being empty and
' MsgShown being False, so the first failure skips every later check. Along the way it trims text
' boxes and writes the values back, fills the caller's dbVoipPhone record for VPH channels, and
' collects hunt group records. Its last step checks the dial code for conflicts through dbAccess.
' VoxConflictPossible and VoxDisablePending share the same device gates and differ only in whether
' the VOX box must be checked or unchecked.
Imports VIP102BTool.modVIPTool
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems

Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when every check passes. MsgShown tells the caller whether the user has
    ''' already been shown a message, whether by the MsgBox here, the conflict dialog, or
    ''' BuildAndCheckHuntRecs. CtrlRec and HuntRecs are outputs. FromApplyButton only affects how
    ''' the conflict dialog's answer is treated.
    ''' </summary>
    Private Function VerifyData(ByVal FromApplyButton As Boolean, ByVal DevType As Integer, ByVal VersObj As System.Version, ByRef MsgShown As Boolean, ByRef CtrlRec As dbVoipPhone, ByRef HuntRecs As List(Of dbHuntGroup)) As Boolean
        Dim Result As Boolean = False
        Dim SaveEnabled As Boolean = False
        Dim ValMsg, ValStr, ValStr1 As String
        Dim IPAddr As String = ""
        Dim UserVal As String = ""
        Dim DialCode As String = ""
        Dim AutoDest As String = ""
        Dim SecAutoDest As String = ""
        Dim ErrCtrl As Control = Nothing
        Dim SelCtrl As Control = Nothing
        Dim ItemRec As dbCodeItem
        Dim CodeErrF As frmCodeErrors
        Dim InvalidItems As List(Of dbCodeItem) = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor
            ' MsgShown is ByRef and may carry a value from the caller, so it is cleared before any
            ' check reads it.
            Result = False
            MsgShown = False

            ValMsg = ""

            ' HuntRecs is always replaced by a new list, so the caller never sees entries from an
            ' earlier call, even when hunt groups are not used.
            HuntRecs = New List(Of dbHuntGroup)

            If ValMsg = "" And Not MsgShown Then
                ' When HaveValidChannel returns False, validation stops with a generic message and
                ' no control to focus.
                If Not HaveValidChannel() Then
                    ValMsg = "The validity of the channel settings could not be determined."
                End If
            End If

            If ValMsg = "" And Not MsgShown Then
                Dim ValidCode As Boolean = False

                ' The trimmed dial code is written back to the box and kept in DialCode, which
                ' later checks compare against the auto destinations and the forwarding codes.
                DialCode = Trim(txtDialCode.Text)
                txtDialCode.Text = DialCode

                ' The dial code must be exactly CURRENT_CODE_LENGTH characters and all digits. If
                ' that length were 4, "0123" would pass, while "123" and "12a4" would fail.
                If DialCode.Length = CURRENT_CODE_LENGTH Then
                    If AllDigits(DialCode) Then
                        ValidCode = True
                    End If
                End If

                If Not ValidCode Then
                    ValMsg = "A " & CURRENT_CODE_LENGTH & " digit Dial Code is required for this channel."
                    ErrCtrl = txtDialCode
                End If
            End If

            ' The caller ID name and number are checked only when the channel has caller ID.
            If m_HasCallerID Then
                If ValMsg = "" And Not MsgShown Then
                    UserVal = Trim(txtCIDName.Text)
                    txtCIDName.Text = UserVal

                    ' A '|' anywhere in the trimmed name rejects it.
                    If InStr(UserVal, "|") > 0 Then
                        ValMsg = "The CID Name contains an illegal character '|'"
                        ErrCtrl = txtCIDName
                    End If
                End If

                If ValMsg = "" And Not MsgShown Then
                    UserVal = Trim(txtCIDNumber.Text)
                    txtCIDNumber.Text = UserVal

                    If Not AllDigits(UserVal) Then
                        ValMsg = "The CID Number can contain only digits."
                        ErrCtrl = txtCIDNumber
                    End If
                End If
            End If

            If ValMsg = "" And Not MsgShown Then
                ' Auto destinations are checked here only for linked-input or auto-destination
                ' channels that do not use hunt groups. When hunt groups are used,
                ' BuildAndCheckHuntRecs validates them further down instead.
                If m_HasLinkedInput Or m_UseAutoDestValues Then
                    If Not m_UseHuntGroups Then
                        Dim ValidAutoDest As Boolean = False
                        Dim AutoDestCtrl As Control

                        ' The value comes from the lookup combo or the free text box, depending on
                        ' m_HasAutoDestLookup. The matching control is the one focused on error.
                        AutoDest = GetAutoDestination()

                        If Not m_HasAutoDestLookup Then
                            AutoDestCtrl = txtAutoDest
                        Else
                            AutoDestCtrl = cboAutoDest
                        End If

                        SelCtrl = AutoDestCtrl

                        ' A blank destination is allowed. A non-blank one must be
                        ' CURRENT_CODE_LENGTH digits and differ from DialCode. ValStr keeps the
                        ' primary value only when it is valid, for the comparison with the
                        ' secondary value.
                        If AutoDest.Length > 0 Then
                            If AutoDest.Length = CURRENT_CODE_LENGTH Then
                                If AllDigits(AutoDest) Then
                                    ValidAutoDest = True
                                    ValStr = AutoDest
                                End If
                            End If

                            If Not ValidAutoDest Then
                                ValMsg = "The Auto Destination must be either " & CURRENT_CODE_LENGTH & " digits or left blank."
                                ErrCtrl = AutoDestCtrl
                            End If

                            If ValidAutoDest Then
                                If AutoDest = DialCode Then
                                    ValMsg = "The Auto Destination cannot be identical to the Dial Code."
                                    ErrCtrl = AutoDestCtrl
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If ValMsg = "" And Not MsgShown Then
                If m_HasLinkedInput Or m_UseAutoDestValues Then
                    ' The secondary destination is checked for linked-input channels, or when the
                    ' device reports ChannelSecAutoDest for this feature set and version.
                    If (m_HasLinkedInput Or DEVINFO(DevType).ChannelSecAutoDest.HasFeature(m_FeatSet, VersObj)) Then
                        If Not m_UseHuntGroups Then
                            Dim ValidAutoDest As Boolean = False
                            Dim AutoDestCtrl As Control

                            SecAutoDest = GetSecAutoDestination()

                            If Not m_HasAutoDestLookup Then
                                AutoDestCtrl = txtSecAutoDest
                            Else
                                AutoDestCtrl = cboSecAutoDest
                            End If

                            SelCtrl = AutoDestCtrl

                            If SecAutoDest.Length > 0 Then
                                If SecAutoDest.Length = CURRENT_CODE_LENGTH Then
                                    If AllDigits(SecAutoDest) Then
                                        ValidAutoDest = True
                                        ValStr1 = SecAutoDest
                                    End If
                                End If

                                If Not ValidAutoDest Then
                                    ValMsg = "The Secondary Auto Destination must be either " & CURRENT_CODE_LENGTH & " digits or left blank."
                                    ErrCtrl = AutoDestCtrl
                                End If

                                If ValidAutoDest Then
                                    If SecAutoDest = DialCode Then
                                        ValMsg = "The Secondary Auto Destination cannot be identical to the Dial Code."
                                        ErrCtrl = AutoDestCtrl
                                    ElseIf ValStr = ValStr1 Then
                                        If Not DEVINFO(DevType).AllowChannelAutoDestMatch Then
                                            ValMsg = "The Primary and Secondary Auto Destinations must be different."
                                            ErrCtrl = AutoDestCtrl
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Call Forward Busy follows the same rule as the auto destinations: blank or
            ' CURRENT_CODE_LENGTH digits, and not equal to DialCode. The trimmed text is written
            ' back only when it is valid.
            If DEVINFO(DevType).HasChannelFwdBusy Then
                If ValMsg = "" And Not MsgShown Then
                    Dim ValidCode As Boolean = False

                    ValStr = Trim(txtFwdBusy.Text)

                    If ValStr.Length > 0 Then
                        If ValStr.Length = CURRENT_CODE_LENGTH Then
                            If AllDigits(ValStr) Then
                                ValidCode = True
                                txtFwdBusy.Text = ValStr
                            End If
                        End If

                        If Not ValidCode Then
                            ValMsg = "Call Forward Busy must be either " & CURRENT_CODE_LENGTH & " digits or left blank."
                            ErrCtrl = txtFwdBusy
                        End If

                        If ValidCode Then
                            If ValStr = DialCode Then
                                ValMsg = "Call Forward Busy cannot be identical to the Dial Code."
                                ErrCtrl = txtFwdBusy
                            End If
                        End If
                    End If
                End If
            End If

            ' Call Forward No Answer uses the same rule as Forward Busy, but it is gated by a
            ' feature check on both the feature set and the version.
            If DEVINFO(DevType).ChannelFwdNoAnswer.HasFeature(m_FeatSet, VersObj) Then
                If ValMsg = "" And Not MsgShown Then
                    Dim ValidCode As Boolean = False
                    ValStr = Trim(txtFwdNoAnswer.Text)

                    If ValStr.Length > 0 Then
                        If ValStr.Length = CURRENT_CODE_LENGTH Then
                            If AllDigits(ValStr) Then
                                ValidCode = True
                                txtFwdNoAnswer.Text = ValStr
                            End If
                        End If

                        If Not ValidCode Then
                            ValMsg = "Call Forward No Answer must be either " & CURRENT_CODE_LENGTH & " digits or left blank."
                            ErrCtrl = txtFwdNoAnswer
                        End If

                        If ValidCode Then
                            If ValStr = DialCode Then
                                ValMsg = "Call Forward No Answer cannot be identical to the Dial Code."
                                ErrCtrl = txtFwdNoAnswer
                            End If
                        End If
                    End If
                End If
            End If

            ' Auto DTMF is gated on the version alone. A blank string is accepted, and a non-blank
            ' one must pass AllDTMFDigits.
            If DEVINFO(DevType).ChannelAutoDTMF.HasFeature(VersObj) Then
                If ValMsg = "" And Not MsgShown Then
                    Dim ValidDTMF As Boolean = False

                    ValStr = Trim(txtAutoDTMF.Text)
                    txtAutoDTMF.Text = ValStr

                    If ValStr.Length > 0 Then
                        If Not AllDTMFDigits(ValStr, True) Then
                            ValMsg = "The following characters are allowed in the Auto DTMF string:  0-9 * # ,"
                            ErrCtrl = txtAutoDTMF
                        End If
                    End If
                End If
            End If

            ' A blank stealth password is replaced by the default "lockdown". A password
            ' containing a space is an error only while stealth mode is enabled; otherwise it is
            ' quietly reset to the default.
            If ValMsg = "" And Not MsgShown Then
                If m_AllowStealthMode Then
                    ValStr = Trim(txtStealthPassword.Text)

                    If String.IsNullOrWhiteSpace((ValStr)) Then
                        txtStealthPassword.Text = "lockdown"
                    Else
                        txtStealthPassword.Text = ValStr

                        If ValStr.Contains(" ") Then
                            If chkStealthEnable.Checked Then
                                ValMsg = "The Stealth Mode Password cannot contain any whitespace."
                                ErrCtrl = txtStealthPassword
                            Else
                                txtStealthPassword.Text = "lockdown"
                            End If
                        End If
                    End If
                End If
            End If

            ' The timer fields never produce an error. A blank or non-numeric value becomes the
            ' device default, and a numeric value is passed through the Adjust function. A digit
            ' string too large for Integer makes CInt throw, which lands in the Catch and returns
            ' False without a message.
            If m_HasVPH OrElse DEVINFO(DevType).ChannelTimers.HasFeature(VersObj) Then
                If ValMsg = "" And Not MsgShown Then
                    ValStr = Trim(cboIdleTimeout.Text)

                    If ValStr.Length = 0 Then
                        ValStr = DEVINFO(DevType).DefaultIdleTimeout
                    Else
                        If Not AllDigits(ValStr) Then
                            ValStr = DEVINFO(DevType).DefaultIdleTimeout
                        Else
                            ValStr = AdjustIdleTimeout(CInt(ValStr))
                        End If
                    End If

                    ' The combo text is rewritten only when it differs by an exact, case-sensitive
                    ' comparison.
                    If StrComp(cboIdleTimeout.Text, ValStr, CompareMethod.Binary) <> 0 Then
                        cboIdleTimeout.Text = ValStr
                    End If
                End If

                If ValMsg = "" And Not MsgShown Then
                    ValStr = Trim(cboCallTimer.Text)

                    If ValStr.Length = 0 Then
                        ValStr = DEVINFO(DevType).DefaultCallTimer
                    Else
                        If Not AllDigits(ValStr) Then
                            ValStr = DEVINFO(DevType).DefaultCallTimer
                        Else
                            ValStr = AdjustCallTimer(CInt(ValStr))
                        End If
                    End If

                    If StrComp(cboCallTimer.Text, ValStr, CompareMethod.Binary) <> 0 Then
                        cboCallTimer.Text = ValStr
                    End If
                End If
            End If

            If ValMsg = "" And Not MsgShown Then
                ' For linked-input channels, when SaveEnabled is set, at least one of Auto Answer
                ' or Voice Announce must be checked. No control is focused on this error.
                If m_HasLinkedInput And SaveEnabled Then
                    If Not chkAutoAnswer.Checked And Not chkVoiceAnnounce.Checked Then
                        ValMsg = "Auto Answer and Voice Announce cannot both be disabled."
                    End If
                End If
            End If

            If ValMsg = "" And Not MsgShown Then
                If m_HasLinkedInput And m_UseHuntGroups Then
                    ' BuildAndCheckHuntRecs fills HuntRecs and may show its own message, setting
                    ' MsgShown. The generic message is used only when it did not.
                    If Not BuildAndCheckHuntRecs(DialCode, MsgShown, HuntRecs) Then
                        If Not MsgShown Then
                            ValMsg = "The Auto Destinations could not be validated."
                        End If
                    End If
                End If
            End If

            If ValMsg = "" And Not MsgShown Then
                If m_HasVPH Then
                    ' A new record is created with InitDefaults and the form's MAC only when the
                    ' caller passed Nothing; otherwise the caller's record is edited in place.
                    ' Fields are written as each check passes, so a failure partway leaves the
                    ' earlier fields already updated.
                    If CtrlRec Is Nothing Then
                        CtrlRec = New dbVoipPhone
                        InitDefaults(CtrlRec, DevType)
                        CtrlRec.MacNum = m_MacNum
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        UserVal = Trim(txtPassCode.Text)

                        txtPassCode.Text = UserVal

                        If AllDigits(UserVal) Then
                            CtrlRec.PassCode = UserVal
                        Else
                            ValMsg = "The Access Passcode can only contain digits."
                            ErrCtrl = txtPassCode
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboFirstKeyTimeout.SelectedItem IsNot Nothing Then
                            ' The timeout is the integer value of the selected item's text. An
                            ' empty selection is an error, not a default.
                            CtrlRec.FirstKeyTimeout = CInt(cboFirstKeyTimeout.SelectedItem.ToString)
                        Else
                            ValMsg = "A valid First Key Timeout value must be selected."
                            ErrCtrl = cboFirstKeyTimeout
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboInterKeyTimeout.SelectedItem IsNot Nothing Then
                            CtrlRec.InterKeyTimeout = CInt(cboInterKeyTimeout.SelectedItem.ToString)
                        Else
                            ValMsg = "A valid Inter Key Timeout value must be selected."
                            ErrCtrl = cboInterKeyTimeout
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboStartKey.SelectedItem IsNot Nothing Then
                            ' The key combos hold clsItemForStrList items, and the item's ItemVal
                            ' is what is stored in the record.
                            CtrlRec.StartKey = DirectCast(cboStartKey.SelectedItem, clsItemForStrList).ItemVal
                        Else
                            ValMsg = "A valid Start Key must be selected."
                            ErrCtrl = cboStartKey
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboRelayKey.SelectedItem IsNot Nothing Then
                            CtrlRec.RelayKey = DirectCast(cboRelayKey.SelectedItem, clsItemForStrList).ItemVal
                        Else
                            ValMsg = "A valid Relay Key must be selected."
                            ErrCtrl = cboRelayKey
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboRelayActivate.SelectedItem IsNot Nothing Then
                            CtrlRec.RelayActivate = DirectCast(cboRelayActivate.SelectedItem, clsItemForStrList).ItemVal
                        Else
                            ValMsg = "A valid Relay Activate Key must be selected."
                            ErrCtrl = cboRelayActivate
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboRelayDeactivate.SelectedItem IsNot Nothing Then
                            CtrlRec.RelayDeactivate = DirectCast(cboRelayDeactivate.SelectedItem, clsItemForStrList).ItemVal
                        Else
                            ValMsg = "A valid Relay Deactivate Key must be selected."
                            ErrCtrl = cboRelayDeactivate
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboSwitchKey.SelectedItem IsNot Nothing Then
                            CtrlRec.SwitchKey = DirectCast(cboSwitchKey.SelectedItem, clsItemForStrList).ItemVal
                        Else
                            ValMsg = "A valid Control Group Key must be selected."
                            ErrCtrl = cboSwitchKey
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboSwitchActivate.SelectedItem IsNot Nothing Then
                            CtrlRec.SwitchActivate = DirectCast(cboSwitchActivate.SelectedItem, clsItemForStrList).ItemVal
                        Else
                            ValMsg = "A valid Control Group Activate Key must be selected."
                            ErrCtrl = cboSwitchActivate
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If cboSwitchDeactivate.SelectedItem IsNot Nothing Then
                            CtrlRec.SwitchDeactivate = DirectCast(cboSwitchDeactivate.SelectedItem, clsItemForStrList).ItemVal
                        Else
                            ValMsg = "A valid Control Group Deactivate Key must be selected."
                            ErrCtrl = cboSwitchDeactivate
                        End If
                    End If

                    ' Once all the keys are read, the relay key must differ from the control group
                    ' key, and each activate key must differ from its deactivate key. These errors
                    ' leave ErrCtrl as it was, so no control is focused.
                    If ValMsg = "" And Not MsgShown Then
                        If CtrlRec.RelayKey = CtrlRec.SwitchKey Then
                            ValMsg = "The Relay Key cannot match the Control Group Key."
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If CtrlRec.RelayActivate = CtrlRec.RelayDeactivate Then
                            ValMsg = "The Relay Activate Key cannot match the Deactivate Key."
                        End If
                    End If

                    If ValMsg = "" And Not MsgShown Then
                        If CtrlRec.SwitchActivate = CtrlRec.SwitchDeactivate Then
                            ValMsg = "The Control Group Activate Key cannot match the Deactivate Key."
                        End If
                    End If
                End If
            End If

            If ValMsg = "" And Not MsgShown Then
                ValStr = DialCode

                ' The channel's dial code is described as a ChannelCode item, identified by MAC,
                ' channel index and device type, so that dbAccess can look for conflicting codes.
                ItemRec = New dbCodeItem
                ItemRec.DialCode = ValStr
                ItemRec.CodeType = CodeTypes.ChannelCode
                ItemRec.CurrentCode = ValStr
                ItemRec.MacNum = m_MacNum
                ItemRec.ItemIndex = m_ChannelNum
                ItemRec.DevType = DevType

                ' Without an IP address, or when the conflict lookup fails, the dial code is
                ' treated as undetermined rather than valid.
                If dbAccess.Devices_GetIPForCache(m_MacNum, True, IPAddr) Then
                    ItemRec.IPAddr = IPAddr
                End If

                If ItemRec.IPAddr = "" Then
                    ValMsg = "The validity of the entered dial code could not be determined."
                    ErrCtrl = txtDialCode
                ElseIf Not dbAccess.DialCodes_GetItemConflicts(InvalidItems, ItemRec) Then
                    ValMsg = "The validity of the entered dial code could not be determined."
                    ErrCtrl = txtDialCode
                ElseIf InvalidItems.Count > 0 Then
                    CodeErrF = New frmCodeErrors
                    CodeErrF.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered
                    CodeErrF.EnteredItem = ItemRec
                    CodeErrF.InvalidCodes = InvalidItems
                    CodeErrF.AvoidFullRefresh = True
                    CodeErrF.ShowDialog()

                    If Not FromApplyButton Or Not CodeErrF.AllowContinue Then
                        MsgShown = True
                        ErrCtrl = txtDialCode
                    End If

                    ' A form shown with ShowDialog is not disposed when it closes, so it is
                    ' disposed here.
                    CodeErrF.Dispose()
                    CodeErrF = Nothing
                End If
            End If

            ' The MsgBox appears only when nothing else has told the user, so a failure is
            ' reported once. The cursor is reset first so the box is not shown under the wait
            ' cursor.
            If ValMsg = "" And Not MsgShown Then
                Result = True
            Else
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(ValMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                If (ErrCtrl IsNot Nothing) Then
                    ' Focus is given only to an enabled control.
                    If ErrCtrl.Enabled Then
                        ErrCtrl.Focus()
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            ' Any exception is only traced. The return value is False because Result is set to
            ' True only at the very end.
            Trace.WriteLine(ex.ToString)
            Return Result
        Finally
            ' The wait cursor set at the start is restored on every exit path.
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Returns True only for a non-negative device index whose device has channel VOX and a
    ''' Standard input style, whose config style enforces the VOX/audio toggle, and whose VOX box is
    ''' checked. A negative DevType returns False before DEVINFO is indexed, and an exception is
    ''' traced and returns False.
    ''' </summary>
    Private Function VoxConflictPossible(DevType As Integer) As Boolean
        Dim Result As Boolean = False

        Try
            If (DevType >= 0) Then
                If DEVINFO(DevType).HasChannelVOX AndAlso (DEVINFO(DevType).InputStyle = InputStyles.Standard) Then
                    If (DeviceInfo.EnforceVoxAudioToggle(m_ConfigStyle) AndAlso chkVOX.Checked) Then
                        Result = True
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function


    ''' <summary>
    ''' Uses the same gates as VoxConflictPossible but requires the VOX box to be unchecked. For a
    ''' device that passes the gates, exactly one of the two functions returns True.
    ''' </summary>
    Private Function VoxDisablePending(DevType As Integer) As Boolean
        Dim Result As Boolean = False

        Try
            If (DevType >= 0) Then
                If DEVINFO(DevType).HasChannelVOX AndAlso (DEVINFO(DevType).InputStyle = InputStyles.Standard) Then
                    If (DeviceInfo.EnforceVoxAudioToggle(m_ConfigStyle) AndAlso (chkVOX.Checked = False)) Then
                        Result = True
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

End Class
