
' Fills the channel form's combo boxes, hunt group grid, trackbars and tooltips with their fixed
' or device-dependent choices, and holds small helpers that read form state. Most fill routines
' share one pattern: suspend drawing, clear, add items, select a default, trace any exception and
' return False, then resume drawing in Finally. InitBaseControls runs the fixed fills and returns
' False if any of them failed, but it still runs the rest. FillNumRings, FillRingTone and
' FillCodecList depend on the current feature set or codec list, and FillListsForVPH records its
' success in m_VPHListsFilled. HandleItemSwitched decides whether a channel change may go ahead
' after trying to save the current channel.
Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

#Region "Constants"


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Builds four blank hunt group rows with empty Day and Night cells, replacing any rows already
    ''' in the grid.
    ''' </summary>
    Private Function CreateHuntRows() As Boolean
        Try

            dgHuntGroups.SuspendLayout()
            dgHuntGroups.Rows.Clear()

            For i As Integer = 1 To 4
                Dim dgRow As New DataGridViewRow
                ' CreateCells sizes the row to the grid's columns, so colDay.Index and
                ' colNight.Index address the right cells.
                dgRow.CreateCells(dgHuntGroups)
                dgRow.Cells(colDay.Index).Value = ""
                dgRow.Cells(colNight.Index).Value = ""
                dgHuntGroups.Rows.Add(dgRow)
            Next

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs on success and failure alike, so the grid always resumes layout and shows no
            ' selected cell.
            dgHuntGroups.ResumeLayout()
            dgHuntGroups.ClearSelection()
        End Try

    End Function

    ''' <summary>
    ''' Lists the codecs that have a description, with each codec as the item value. Codecs whose
    ''' description is blank or whitespace are left out. The result is True whenever no exception
    ''' occurs, even if the box ends up empty.
    ''' </summary>
    Private Function FillCodecList(ByVal CodecList As List(Of VoipDeviceInfo.DeviceEnums.Codecs)) As Boolean

        Try

            FillCodecList = True
            cboCodecType.BeginUpdate()
            cboCodecType.Items.Clear()

            'Make certain we have a codec list.
            If CodecList Is Nothing Then CodecList = New List(Of VoipDeviceInfo.DeviceEnums.Codecs)
            ' An empty list passed in gets the CODEC_UNDEF entry added to the caller's own list object.
            If CodecList.Count = 0 Then CodecList.Add(VoipDeviceInfo.DeviceEnums.Codecs.CODEC_UNDEF)

            'Now fill the list.
            For Each CodecVal In CodecList

                Dim Description As String
                Description = VoipDeviceInfo.DeviceInfo.GetCodecDesc(CodecVal)
                If Not String.IsNullOrWhiteSpace(Description) Then
                    cboCodecType.Items.Add(New clsItemForList(CodecVal, Description))
                End If

            Next

            'If nothing is selected, select it.
            If cboCodecType.Items.Count > 0 Then cboCodecType.SelectedIndex = 0

        Catch ex As Exception
            FillCodecList = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboCodecType.EndUpdate()
        End Try

    End Function

    Private Function FillCallTimer() As Boolean
        Try

            cboCallTimer.BeginUpdate()
            cboCallTimer.Items.Clear()
            ' Limits typed text to the digit count of the largest value, so a user cannot type a
            ' longer number than the list offers.
            cboCallTimer.MaxLength = Len(CStr(CALL_TIMER_MAX))

            'We do one item every 15 seconds.
            Dim val As Integer
            ' Adds every step from the minimum; the maximum is listed only if the span divides
            ' evenly by the step.
            For val = CALL_TIMER_MIN To CALL_TIMER_MAX Step CALL_TIMER_STEP
                cboCallTimer.Items.Add(val)
            Next

            'Now that we know the items, we can set the default value.
            cboCallTimer.Text = "0"


            FillCallTimer = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillCallTimer = False
        Finally
            cboCallTimer.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Builds 100 entries with values 0 to 99; value 0 carries the disabled text instead of a
    ''' number.
    ''' </summary>
    Private Function FillDNDOverride() As Boolean

        Try

            cboDNDOverride.BeginUpdate()
            cboDNDOverride.Items.Clear()

            'First the none. This is the default.
            cboDNDOverride.Items.Add(New clsItemForList(0, "Do Not Disturb Disabled"))

            'Now go thru the list.
            Dim val As Integer
            For val = 1 To 99
                cboDNDOverride.Items.Add(New clsItemForList(val, CStr(val)))
            Next

            'most common needed value is the default 0. This represents no override.
            cboDNDOverride.SelectedIndex = 0

            FillDNDOverride = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillDNDOverride = False
        Finally
            cboDNDOverride.EndUpdate()
        End Try

    End Function
    ''' <summary>
    ''' Uses the default set, #, * and the digits 0 to 9, which gives 12 items with # selected.
    ''' </summary>
    Private Function FillForDTMF(ByVal cbo As ComboBox) As Boolean

        Return FillForDTMF(cbo, False, True, True, True)

    End Function

    ''' <summary>
    ''' Leaves out None. With AllowDigits False only # and * are listed.
    ''' </summary>
    Private Function FillForDTMF(ByVal cbo As ComboBox, ByVal AllowDigits As Boolean) As Boolean

        Return FillForDTMF(cbo, False, True, True, AllowDigits)

    End Function

    ''' <summary>
    ''' Items are added in a fixed order (None, #, *, digits), so the first allowed kind becomes the
    ''' default selection. For example, with all flags True there are 13 items and None is selected.
    ''' </summary>
    Private Function FillForDTMF(ByVal cbo As ComboBox, _
                                  ByVal AllowNone As Boolean, _
                                  ByVal AllowPound As Boolean, _
                                  ByVal AllowStar As Boolean, _
                                  ByVal AllowDigits As Boolean) As Boolean

        'This populates the list for codes for control activation.
        If cbo Is Nothing Then Exit Function
        Try

            FillForDTMF = True
            cbo.BeginUpdate()
            cbo.Items.Clear()


            If AllowNone Then
                cbo.Items.Add(New clsItemForStrList("", "None"))
            End If

            If AllowPound Then
                cbo.Items.Add(New clsItemForStrList("#", "#"))
            End If

            If AllowStar Then
                cbo.Items.Add(New clsItemForStrList("*", "*"))
            End If

            If AllowDigits Then
                For i As Integer = 0 To 9
                    cbo.Items.Add(New clsItemForStrList(i, i))
                Next
            End If

            If cbo.Items.Count > 0 Then cbo.SelectedIndex = 0

        Catch ex As Exception
            FillForDTMF = False
            Trace.WriteLine(ex.ToString)
        Finally
            cbo.EndUpdate()
        End Try

    End Function

    ''' <summary>
    ''' Adds each integer from MinValue to MaxValue, both included, and selects MinValue. For
    ''' example, 5 to 20 gives 16 items with 5 selected.
    ''' </summary>
    Private Function FillForNumeric(ByVal cbo As ComboBox, _
                                    ByVal MinValue As Integer, _
                                    ByVal MaxValue As Integer) As Boolean

        'This fills a list from MinValue to MaxValue.
        If cbo Is Nothing Then Exit Function
        ' An inverted range returns False without touching the box.
        If MinValue > MaxValue Then Exit Function
        Try

            FillForNumeric = True
            cbo.BeginUpdate()
            cbo.Items.Clear()

            For i As Integer = MinValue To MaxValue
                cbo.Items.Add(i)
            Next

            If cbo.Items.Count > 0 Then cbo.SelectedIndex = 0

        Catch ex As Exception
            FillForNumeric = False
            Trace.WriteLine(ex.ToString)
        Finally
            cbo.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Fills the key-sequence lists. Start Key allows None as well, the relay and switch keys allow
    ''' digits only, and the activate and deactivate lists allow # and *.
    ''' </summary>
    Private Function FillListsForVPH() As Boolean

        Try

            FillListsForVPH = True

            ' Each fill still runs after an earlier one fails, so one bad box does not leave the
            ' others empty.
            If Not FillForDTMF(cboStartKey, True, True, True, True) Then FillListsForVPH = False
            If Not FillForDTMF(cboRelayKey, False, False, False, True) Then FillListsForVPH = False
            If Not FillForDTMF(cboRelayActivate, False) Then FillListsForVPH = False
            If Not FillForDTMF(cboRelayDeactivate, False) Then FillListsForVPH = False
            If Not FillForDTMF(cboSwitchKey, False, False, False, True) Then FillListsForVPH = False
            If Not FillForDTMF(cboSwitchActivate, False) Then FillListsForVPH = False
            If Not FillForDTMF(cboSwitchDeactivate, False) Then FillListsForVPH = False

            If Not FillForNumeric(cboFirstKeyTimeout, 0, 60) Then FillListsForVPH = False
            If Not FillForNumeric(cboInterKeyTimeout, 5, 20) Then FillListsForVPH = False

        Catch ex As Exception
            FillListsForVPH = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The flag is only set, never cleared here, so a later failed refill leaves an earlier
            ' True in place.
            If FillListsForVPH Then m_VPHListsFilled = True
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as FillCallTimer: numeric items from the idle-timeout constants, a
    ''' MaxLength from the digit count, and "0" as the default text.
    ''' </summary>
    Private Function FillIdleTimeout() As Boolean
        Try

            cboIdleTimeout.BeginUpdate()
            cboIdleTimeout.Items.Clear()
            cboIdleTimeout.MaxLength = Len(CStr(IDLE_TIMEOUT_MAX))

            'Multiples of 5.
            For val As Integer = IDLE_TIMEOUT_MIN To IDLE_TIMEOUT_MAX Step IDLE_TIMEOUT_STEP
                cboIdleTimeout.Items.Add(val)
            Next

            'Now that we know the items, we can set the default value.
            cboIdleTimeout.Text = "0"


            FillIdleTimeout = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillIdleTimeout = False
        Finally
            cboIdleTimeout.EndUpdate()
        End Try
    End Function

    Private Function FillNoFwdTimeout() As Boolean
        Try

            cboNoFwdTimeout.BeginUpdate()
            cboNoFwdTimeout.Items.Clear()

            'Zero is first - it's the default.
            cboNoFwdTimeout.Items.Add(New clsItemForList(0, "None"))

            ' Yields "1 Rings" through "20 Rings", with the ring count as each item's value, after
            ' the 0 "None" entry.
            For i = 1 To 20
                Dim str As String = String.Format("{0} Rings", i)
                cboNoFwdTimeout.Items.Add(New clsItemForList(i, str))
            Next

            cboNoFwdTimeout.SelectedIndex = 0

            FillNoFwdTimeout = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillNoFwdTimeout = False
        Finally
            cboNoFwdTimeout.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the list only when its size differs from the feature set's ring maximum plus one.
    ''' For example, a maximum of 8 needs 9 items, 0 to 8. When the size already matches, the items
    ''' and the current selection are kept.
    ''' </summary>
    Private Function FillNumRings() As Boolean
        Try
            Dim HiBound As Integer = VoipDeviceInfo.DeviceInfo.GetMaxNumRings(m_FeatSet)
            If (HiBound + 1) <> cboNumRings.Items.Count Then
                'We need to re-fill box.
                cboNumRings.BeginUpdate()
                cboNumRings.Items.Clear()
                Dim i As Integer
                For i = 0 To HiBound
                    Dim sDesc As String = String.Format("{0} Rings", i)
                    cboNumRings.Items.Add(New clsItemForList(i, sDesc))
                Next
                'Now that we know the items, we can set the default value.
                cboNumRings.SelectedIndex = 0
            End If

            FillNumRings = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillNumRings = False
        Finally
            cboNumRings.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Always lists Standard Tone with value 0 first and selects it. Then it adds the tones the
    ''' feature set reports, in ascending order. For example, a set of {3, 0, 1} gives Standard
    ''' Tone, Tone 1, Tone 3.
    ''' </summary>
    Private Function FillRingTone() As Boolean
        Try
            FillRingTone = True

            Const STANDARD_TONE As Integer = 0

            Dim Tone As Integer

            Dim sDesc As String
            Dim lst As List(Of Integer) = Nothing

            cboRingTone.BeginUpdate()
            cboRingTone.Items.Clear()

            'First the default - always a 0.
            cboRingTone.Items.Add(New clsItemForList(STANDARD_TONE, "Standard Tone"))
            cboRingTone.SelectedIndex = 0

            'Now the others.
            If m_FeatSet IsNot Nothing AndAlso m_FeatSet.Supports(VoipDeviceInfo.DeviceEnums.FeatureTypes.GB_RingTones) Then
                Dim ToneSet As HashSet(Of Integer) = Nothing
                ToneSet = m_FeatSet.GetFeatStringValues(VoipDeviceInfo.DeviceEnums.FeatureTypes.GB_RingTones)
                If ToneSet IsNot Nothing AndAlso ToneSet.Count > 0 Then
                    lst = ToneSet.ToList
                    ' A HashSet has no reliable order, so sorting keeps the list stable between
                    ' fills.
                    lst.Sort()
                End If
            End If

            If lst IsNot Nothing AndAlso lst.Count > 0 Then
                For Each Tone In lst
                    ' Tone 0 is skipped because the standard entry already stands for it, and
                    ' listing it again would add a duplicate value.
                    If Tone <> STANDARD_TONE Then
                        sDesc = String.Format("Tone {0}", Tone)
                        cboRingTone.Items.Add(New clsItemForList(Tone, sDesc))
                    End If
                Next
            End If


        Catch ex As Exception
            FillRingTone = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboRingTone.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Returns the card stored under CardNum. It returns Nothing when the device has no serial
    ''' cards, when no card map is loaded, or when the number is not a key.
    ''' </summary>
    Private Function GetCardItem(ByVal CardNum As Integer) As VoipDeviceInfo.VCSDevice.CardItem
        Try

            Dim CurrCard As VoipDeviceInfo.VCSDevice.CardItem = Nothing
            If m_HasSerialCards AndAlso m_CardInfo IsNot Nothing AndAlso m_CardInfo.ContainsKey(CardNum) Then

                CurrCard = m_CardInfo(CardNum)
            End If

            Return CurrCard
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns an empty destination while hunt groups or aux input limits are in use. Otherwise it
    ''' reads the lookup combo when one is available, or else the free-text box.
    ''' </summary>
    Private Function GetAutoDestination() As String
        ' Or, unlike OrElse, evaluates both sides, so UseAuxInputLimits is called even when
        ' m_UseHuntGroups is True.
        If (m_UseHuntGroups Or UseAuxInputLimits()) Then
            Return ""
        Else

            If m_HasAutoDestLookup Then
                Return cboAutoDest.GetItemValue()
            Else
                Return txtAutoDest.Text
            End If


        End If
    End Function

    ''' <summary>
    ''' Same rules as GetAutoDestination, applied to the secondary destination controls.
    ''' </summary>
    Private Function GetSecAutoDestination() As String
        If (m_UseHuntGroups Or UseAuxInputLimits()) Then
            Return ""
        Else

            If m_HasAutoDestLookup Then
                Return cboSecAutoDest.GetItemValue()
            Else
                Return txtSecAutoDest.Text
            End If


        End If
    End Function

    ''' <summary>
    ''' Steps a left position from m_CheckLeft1 to m_CheckLeft2 to m_CheckLeft3. A value at the
    ''' third position, or any value not among them, comes back unchanged. If two of these fields
    ''' hold the same value, the earlier case wins.
    ''' </summary>
    Private Function GetNextCheckLeft(ByVal CurrLeft As Integer) As Integer

        Select Case CurrLeft
            Case m_CheckLeft1
                Return m_CheckLeft2
            Case m_CheckLeft2
                Return m_CheckLeft3
            Case Else
                Return CurrLeft
        End Select

    End Function

    ''' <summary>
    ''' Returns True when the switch may proceed. That covers ignored clicks, a successful save, and
    ''' a user who answers Yes after a save that failed without an error.
    ''' </summary>
    Private Function HandleItemSwitched() As Boolean
        'Save any changes from the current channel. Called when we switch channels.
        Try

            'This returns False only if we had an error and want to stop.
            HandleItemSwitched = True

            'We need to save the data on the current channel and let them try again.
            'But do nothing if we are ignoring clicks.
            If m_IgnoreClicks Then Exit Try

            Dim ErrorOccurred As Boolean
            ' The empty True branch means a successful save keeps the result True.
            If SaveData(False, ErrorOccurred) Then
            ElseIf ErrorOccurred Then

                'the save fail. just stop - the error message should already be displayed.
                HandleItemSwitched = False

            Else
                ' DefaultButton2 makes No the default answer, so pressing Enter cancels the
                ' switch.
                HandleItemSwitched = MsgBox("The data for the current channel could not be saved.  Do you want to continue?", _
                                            MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, _
                                            "Data Error") = MsgBoxResult.Yes
            End If


        Catch ex As Exception
            HandleItemSwitched = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Card and channel numbers use -1 to mean not selected, so 0 counts as a valid selection for
    ''' both.
    ''' </summary>
    Private Function HaveValidChannel() As Boolean

        'If this returns false, then either we have not selected a card or
        '  selected a channel number.
        Try

            'Assume false until proven true.
            HaveValidChannel = False

            If m_LastCardNum > -1 AndAlso m_ChannelNum > -1 Then
                'We have both valid channel and card.
                HaveValidChannel = True
            End If

        Catch ex As Exception
            HaveValidChannel = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Hides the main, button and card panels.
    ''' </summary>
    Private Function HideAllControls() As Boolean
        'Hide all controls.
        Try
            PanelMain.Visible = False
            PanelButtons.Visible = False
            PanelCard.Visible = False

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Sets up controls whose choices never change between channels. A failed fill sets the result
    ''' to False, but the remaining setup still runs.
    ''' </summary>
    Private Function InitBaseControls() As Boolean
        Try

            'First do base stuff.
            Dim retValue As Boolean = True

            'Initialize the radio buttons for modes. You should only have to
            '   do this once as the rules don't change.
            rbTalkback.AutoCheck = False
            rbOneWay.AutoCheck = False
            rbLineOut.AutoCheck = False
            rbTalkback.Checked = False
            rbOneWay.Checked = False
            rbLineOut.Checked = False

            SetupModeButton(rbTalkback)
            SetupModeButton(rbOneWay)
            SetupModeButton(rbLineOut)

            'Set text boxes to max size.
            txtDesc.MaxLength = 19
            txtCIDName.MaxLength = 15
            txtCIDNumber.MaxLength = 10
            txtStealthPassword.MaxLength = 20
            txtPassCode.MaxLength = 8

            ' Each fill's failure is recorded, but setup continues so the form stays usable.
            If Not CreateHuntRows() Then retValue = False

            If Not FillIdleTimeout() Then retValue = False
            If Not FillCallTimer() Then retValue = False
            If Not FillNoFwdTimeout() Then retValue = False
            If Not FillDNDOverride() Then retValue = False


            'Custom filling the lists.
            cboAccessLevel.Items.Clear()
            ' The stored values (0, 5, 2, 6) are not in list order, so code must find an item by
            ' its value, not by its index.
            cboAccessLevel.Items.Add(New clsItemForList(0, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.Normal)))
            cboAccessLevel.Items.Add(New clsItemForList(5, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.Emergency)))
            cboAccessLevel.Items.Add(New clsItemForList(2, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.NormalEmerg)))
            cboAccessLevel.Items.Add(New clsItemForList(6, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.Ignore)))
            cboAccessLevel.SelectedIndex = 0

            ' The night list uses the same value and description pairs as the day list, in the
            ' same order.
            cboAccessNight.Items.Clear()
            cboAccessNight.Items.Add(New clsItemForList(0, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.Normal)))
            cboAccessNight.Items.Add(New clsItemForList(5, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.Emergency)))
            cboAccessNight.Items.Add(New clsItemForList(2, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.NormalEmerg)))
            cboAccessNight.Items.Add(New clsItemForList(6, VoipDeviceInfo.DeviceInfo.GetAccessLevelDesc(VoipDeviceInfo.DeviceEnums.AccessLevels.Ignore)))
            cboAccessNight.SelectedIndex = 0

            'Default for gain are -48 min; 28 max. Set to 0.
            tbRecVol.Minimum = -48
            ' Minimum is set before Maximum, and Value 0 lies inside -48 to 28, so no assignment
            ' falls outside the range.
            tbRecVol.Maximum = 28
            tbRecVol.Value = 0

            tbXmtVol.Minimum = -48
            tbXmtVol.Maximum = 28
            tbXmtVol.Value = 0

            tbPageVol.Minimum = -48
            tbPageVol.Maximum = 28
            tbPageVol.Value = 0

            tbExtRecVol.Minimum = -48
            tbExtRecVol.Maximum = 28
            tbExtRecVol.Value = 0

            tbExtXmtVol.Minimum = -48
            tbExtXmtVol.Maximum = 28
            tbExtXmtVol.Value = 0


            'The tool tips on the VOX.
            Dim VoxMsg As String, VOXFuncName As String
            ' The tooltip names the Standard input function by looking up its description, so the
            ' text matches the wording the device info gives for that function.
            VOXFuncName = VoipDeviceInfo.DeviceInfo.GetInputFunctionDesc(VoipDeviceInfo.DeviceEnums.InputStyles.Standard, 0)
            VoxMsg = "When using VOX, inputs mapped to this channel configured for " & vbNewLine & VOXFuncName & " should be disabled."
            ToolTip1.SetToolTip(pbVOXInfo, VoxMsg)
            ToolTip1.AutoPopDelay = 10000    'The message will be displayed for a long time. Value in Milliseconds.
            ToolTip1.InitialDelay = 100      'We should not have to wait long for the tooltip to appear. Value in Milliseconds.

            VoxMsg = "System Hunt Group Timeout should be adjusted" & vbNewLine & "to accommodate multiple Auto Destinations."
            ToolTip1.SetToolTip(pbHuntGroup, VoxMsg)

            VoxMsg = "The number of unanswered rings before the call is forwarded."
            ToolTip1.SetToolTip(cboNumRings, VoxMsg)

            VoxMsg = "The Ring Timeout when Call Fwd No Answer is NOT configured."
            ToolTip1.SetToolTip(lblNoFwdTimeout, VoxMsg)
            ToolTip1.SetToolTip(cboNoFwdTimeout, VoxMsg)

            VoxMsg = "If defined, VIP Phone must enter this passcode to continue the session."
            ToolTip1.SetToolTip(lblPassCode, VoxMsg)
            ToolTip1.SetToolTip(txtPassCode, VoxMsg)

            VoxMsg = "Indicates the key, if any, that is required to start a key sequence."
            ToolTip1.SetToolTip(lblStartKey, VoxMsg)
            ToolTip1.SetToolTip(cboStartKey, VoxMsg)

            VoxMsg = "Once dialtone starts, duration to wait for first key in the sequence."
            ToolTip1.SetToolTip(lblFirstKeyTimeout, VoxMsg)
            ToolTip1.SetToolTip(cboFirstKeyTimeout, VoxMsg)

            VoxMsg = "Once first sequence key is entered, duration allowed between key entries."
            ToolTip1.SetToolTip(lblInterKeyTimeout, VoxMsg)
            ToolTip1.SetToolTip(cboInterKeyTimeout, VoxMsg)

            VoxMsg = "Specifies that a Relay is to be controlled."
            ToolTip1.SetToolTip(lblRelayKey, VoxMsg)
            ToolTip1.SetToolTip(cboRelayKey, VoxMsg)

            VoxMsg = "Specified Relay will be Activated."
            ToolTip1.SetToolTip(lblRelayActivate, VoxMsg)
            ToolTip1.SetToolTip(cboRelayActivate, VoxMsg)

            VoxMsg = "Specified Relay will be Deactivated."
            ToolTip1.SetToolTip(lblRelayDeactivate, VoxMsg)
            ToolTip1.SetToolTip(cboRelayDeactivate, VoxMsg)

            VoxMsg = "Specifies that a Control Group (Input) is to be controlled."
            ToolTip1.SetToolTip(lblSwitchKey, VoxMsg)
            ToolTip1.SetToolTip(cboSwitchKey, VoxMsg)

            VoxMsg = "Specified Control Group (Input) will be Activated."
            ToolTip1.SetToolTip(lblSwitchActivate, VoxMsg)
            ToolTip1.SetToolTip(cboSwitchActivate, VoxMsg)

            VoxMsg = "Specified Control Group (Input) will be Deactivated."
            ToolTip1.SetToolTip(lblSwitchDeactivate, VoxMsg)
            ToolTip1.SetToolTip(cboSwitchDeactivate, VoxMsg)

            ' The context menu takes its render mode from GetRenderMode, so it is drawn in the
            ' same style as the rest of the form.
            VolumeContextMenu.RenderMode = GetRenderMode()

            Return retValue

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function
#End Region

End Class
