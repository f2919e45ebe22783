Option Strict On
Option Explicit On

Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports Nortavio.Common
Imports Nortavio.Common.LogWriter
Imports Nortavio.Common.Utility
Imports VoipShell

Partial Friend Class frmInputs
    Inherits System.Windows.Forms.Form

    '* saves input information.  returns true on success, false on failure
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim RetVal As Boolean = False
        Dim Success As Boolean = True

        Dim TransactionID As String = ""
        Dim GroupID As String
        Dim TrxDescNew As String = ""
        Dim TrxDescOld As String = ""
        Dim SelFunction As Integer
        Dim NumResendTime As Integer
        Dim TempVal As Integer
        Dim HasVoxChanged As Boolean
        Dim PrevInputVox As Integer
        Dim PrevInputChnl As Integer
        Dim ShowVoxMsg As Boolean
        Dim ConflictChnlNum As Integer
        Dim RelayButtonSelected As Boolean
        Dim UpdateStatus As Boolean
        Dim DeleteStatus As Boolean
        Dim SuperChanged As Boolean
        Dim DoInsertChnl As Boolean
        Dim UpChnlSuper As Boolean
        Dim NewDefChnlNum As Integer

        Dim lvItem As ListViewItem
        Dim dbCodeMap As dbCodeMap
        Dim dbInputPrev As dbInput = Nothing
        Dim dbInput As dbInput = Nothing
        Dim dbInput848 As dbInput848 = Nothing
        Dim dbChnl As dbChannel = Nothing
        Dim dbInputChnl As dbInputChannel = Nothing
        Dim aryMacs As List(Of String) = Nothing
        Dim hashMacs As HashSet(Of String) = Nothing
        Dim dbSelect As dbGroupSelect = Nothing
        Dim aryGroups As HashSet(Of String) = Nothing
        Dim colSelect As List(Of dbGroupSelect) = Nothing

        Try

            Success = True
            MsgShown = False  'assume no warning msgs will be displayed
            RetVal = False
            ShowVoxMsg = False
            HasVoxChanged = False
            RelayButtonSelected = False
            UpChnlSuper = False
            DoInsertChnl = False
            SuperChanged = False
            ConflictChnlNum = -1
            PrevInputChnl = -1
            ' 255 marks "no previous input". It never equals function 0, 8 or 15, so a new input
            ' can trigger the VOX prompt and is not treated as leaving function 8 or 15.
            PrevInputVox = 255

            hashMacs = New HashSet(Of String)

            '* if none of the data has changed, no action is needed
            '* otherwise verify input data, then save 
            If Not m_InfoChanged Then
                ' Nothing changed, so the call succeeds without touching the database.
                RetVal = True
            ElseIf HaveValidInput() AndAlso VerifyData(MsgShown) Then

                Dim FormDataValid As Boolean = True
                Me.Cursor = Cursors.WaitCursor

                '* insert or update input
                If Not m_Use848Values Then
                    '* if an entry already exists in the database don't modify the lock status
                    If Not dbAccess.Inputs_GetItem(dbInputPrev, m_MacNum, m_BaseIndex, m_InputNum) Then
                        ' A failed lookup is treated as a new input. No lock message is carried
                        ' over, and the previous values stay as sentinels.
                        dbInputPrev = Nothing
                    ElseIf dbInputPrev IsNot Nothing Then
                        PrevInputChnl = dbInputPrev.Channel
                        PrevInputVox = dbInputPrev.InputFunction
                    End If

                    SelFunction = GetSelectedFunction()
                    dbInput = New dbInput
                    InitDefaults(dbInput, SelFunction)
                    dbInput.MacNum = m_MacNum
                    dbInput.BaseIndex = m_BaseIndex
                    dbInput.InputNum = m_InputNum
                    dbInput.Channel = GetInputChannelNum(SelFunction)
                    dbInput.InputFunction = SelFunction
                    If dbInputPrev IsNot Nothing Then
                        ' The new record starts from defaults, so the stored lock message is
                        ' copied over to keep it from being lost.
                        dbInput.LockMsg = dbInputPrev.LockMsg
                    End If

                    '* save detailed information. non-strobe inputs don't have any details.
                    If DEVINFO.InputFuncAllowsActivateOn(SelFunction) Then
                        ' With no selection the type keeps the value set by InitDefaults.
                        If cboType.SelectedIndex >= 0 Then dbInput.InputType = DirectCast(cboType.SelectedItem, clsItemForList).ItemVal
                    End If
                    If SelFunction = 8 Then
                        dbInput.SyslogMsg = modUtility.FixStringForTool(txtSyslogMsg.Text)
                        dbInput.DestCode = Trim(txtDestCode.Text)
                    End If

                    If DEVINFO.InputFuncAllowsAutoDest(m_ConfigStyle, SelFunction) Then
                        dbInput.ValAuto = GetAutoDestination()
                        dbInput.ValSec = GetSecAutoDestination()
                        If m_HasSIPSettings Then
                            dbInput.SIPAuto = txtSIPAuto.Text
                            dbInput.SIPSec = txtSIPSec.Text
                        End If
                    End If

                    '* assign SIP forward request if supported
                    If AllowSIPFwdRequest(SelFunction) Then
                        dbInput.SIPFwdRequest = txtSIPFwdRequest.Text
                    End If

                    If AllowIgnoreBoot(SelFunction) Then
                        dbInput.IgnoreBoot = chkIgnoreBoot.Checked
                    End If

                    If AllowValidityDelayStnd(SelFunction) Then
                        If chkValidityDelayStnd.Checked Then
                            dbInput.ValidityDelay = dpValidityDelayStnd.Duration
                        Else
                            dbInput.ValidityDelay = 0
                        End If
                    End If

                    If DEVINFO.InputFuncAllowsStrobeGroup(SelFunction) Then
                        ' With no selection the strobe group keeps the value set by InitDefaults.
                        If cboStrobeGroup.SelectedItem Is Nothing = False Then
                            dbInput.StrobeGroup = DirectCast(cboStrobeGroup.SelectedItem, clsItemForStrList).ItemVal
                        End If
                    End If
                    If SelFunction = 18 Then
                        dbInput.StrobeDuration = dpStrobeDuration.Duration
                        dbInput.AllowCancel = chkAllowCancel.Checked
                    End If
                    If SelFunction = 21 Then
                        If cboDNDPriority.SelectedItem Is Nothing Then
                            ' 5 is used when no DND priority is selected.
                            dbInput.DNDPriority = 5
                        Else : dbInput.DNDPriority = CInt(cboDNDPriority.SelectedItem.ToString)
                        End If
                        ' An unchecked box stores a duration of 0 rather than the picker value.
                        If chkDNDDuration.Checked Then
                            dbInput.DNDDuration = dpDNDDuration.Duration
                        Else : dbInput.DNDDuration = 0
                        End If
                        If chkDNDNotify.Checked Then
                            dbInput.DNDNotify = dpDNDNotify.Duration
                        Else : dbInput.DNDNotify = 0
                        End If
                    End If

                    '* copy the sound machine settings
                    If SelFunction = 22 Then
                        dbInput.SMAddress = txtSMAddress.Text
                        dbInput.SMPlaylist = txtSMPlaylist.Text
                        dbInput.SMToken = txtSMToken.Text
                        If cboSMProtocol.SelectedItem Is Nothing Then
                            dbInput.SMProtocol = 0
                        Else : dbInput.SMProtocol = DirectCast(cboSMProtocol.SelectedItem, clsItemForList).ItemVal
                        End If
                        ' Validation applies only to protocol 1. Any other protocol always stores
                        ' False.
                        If dbInput.SMProtocol = 1 Then
                            dbInput.SMValidate = chkSMValidate.Checked
                        Else
                            dbInput.SMValidate = False
                        End If
                    End If

                    '* access level is only for serial cards and HasDetachInputs
                    If DEVINFO.InputFuncAllowsAccessLevel(m_HasSerialCards, SelFunction) Then
                        dbInput.AccessLevel = DirectCast(cboAccessLevel.SelectedItem, clsItemForList).ItemVal
                        dbInput.AccessNight = DirectCast(cboAccessNight.SelectedItem, clsItemForList).ItemVal
                    End If

                    If m_SuperStyle = SuperviseStyles.Local Then
                        If DEVINFO.InputFuncAllowsSupervise(SelFunction) Then
                            dbInput.Supervised = chkSuperInputLocal.Checked
                        End If
                    End If

                    'save config if it is the only desciminator on a port
                    If StyleUsesConfig(m_ConfigStyle) Then
                        dbInput.ToolFlag = m_InputConfig
                    End If

                    '* get the LED value for the input
                    dbInput.Led = DEVINFO.GetInputLedValue(m_ConfigStyle, m_InputConfig, m_InputType, m_InputNum)

                    '*unique for GroupSelect
                    If SelFunction = 12 Then
                        aryGroups = New HashSet(Of String)
                        colSelect = New List(Of dbGroupSelect)
                        ' Groups are keyed by item Name, and the HashSet keeps a group from being
                        ' added twice.
                        For Each lvItem In lvGroups.Items
                            If lvItem.Checked = True Then
                                GroupID = lvItem.Name
                                If aryGroups.Contains(GroupID) = False Then
                                    aryGroups.Add(GroupID)
                                    dbSelect = New dbGroupSelect
                                    dbSelect.MacNum = m_MacNum
                                    dbSelect.BaseIndex = m_BaseIndex
                                    dbSelect.InputNum = m_InputNum
                                    dbSelect.GroupID = GroupID
                                    colSelect.Add(dbSelect)
                                End If
                            End If
                        Next
                    End If

                    '* if needed, disable VOX activate of default channel
                    If DEVINFO(m_DevType).HasChannelVOX And DEVINFO.EnforceVoxAudioToggle(m_ConfigStyle) Then
                        If SelFunction = 0 Then
                            ' The prompt appears only when the function becomes 0 or its channel
                            ' changes. Re-saving an unchanged function-0 input does not ask again.
                            If PrevInputVox <> SelFunction Or _
                                PrevInputChnl <> dbInput.Channel Then
                                If dbAccess.Channels_GetItem(dbChnl, m_MacNum, dbInput.Channel) Then
                                    If dbChnl.VOX Then
                                        ' The wait cursor is dropped before the message box, so
                                        ' the prompt does not show a busy cursor.
                                        Me.Cursor = Cursors.Default

                                        Select Case MsgBox(DEVINFO.GetInputFunctionDesc(InputStyles.Standard, SelFunction) & " is being enabled.  Disable VOX Activation on the associated channel?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel, "Disable VOX")
                                            Case MsgBoxResult.Yes
                                                ShowVoxMsg = True

                                            Case MsgBoxResult.No
                                                ShowVoxMsg = False

                                            ' Cancel aborts the whole save. MsgShown tells the
                                            ' caller a message was already shown, and the
                                            ' transaction is never started.
                                            Case Else
                                                FormDataValid = False
                                                MsgShown = True
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    End If

                Else 'Has848Values
                    ' The old description is kept, so the code list can replace it with the new
                    ' name.
                    If dbAccess.Inputs848_GetItem(dbInput848, m_MacNum, m_InputNum) Then
                        TrxDescOld = dbInput848.Description
                    Else
                        dbInput848 = New dbInput848
                    End If

                    InitDefaults(dbInput848)
                    dbInput848.MacNum = m_MacNum
                    dbInput848.InputNum = m_InputNum
                    TrxDescNew = modUtility.FixStringForTool(txtName.Text)
                    dbInput848.Description = TrxDescNew
                    dbInput848.GroupHandshake = chkGroupHandshake.Checked
                    If cboPriority.SelectedIndex >= 0 Then dbInput848.Priority = DirectCast(cboPriority.SelectedItem, clsItemForStrList).ItemVal
                    If cboSendState.SelectedIndex >= 0 Then dbInput848.SendState = DirectCast(cboSendState.SelectedItem, clsItemForStrList).ItemVal

                    If m_HasBootDelay Then
                        If chkBootDelay.Checked Then
                            dbInput848.BootDelay = dpBootDelay.Duration
                        Else : dbInput848.BootDelay = 0
                        End If
                    End If
                    If m_HasValidityDelay Then
                        If chkValidityDelay848.Checked Then
                            dbInput848.ValidityDelay = dpValidityDelay848.Duration
                        Else : dbInput848.ValidityDelay = 0
                        End If
                    End If
                    If m_HasSIPActiveTime Then
                        ' The selected index itself is stored as the value, so the list order must
                        ' match the stored codes.
                        If cboSIPActiveTime.SelectedIndex >= 0 Then dbInput848.SIPActiveTime = cboSIPActiveTime.SelectedIndex
                    End If
                    If m_HasVPH Then
                        If cboVPHActiveTime.SelectedIndex >= 0 Then dbInput848.VPHActiveTime = cboVPHActiveTime.SelectedIndex
                        If cboBaseActiveTime.SelectedIndex >= 0 Then dbInput848.BaseActiveTime = cboBaseActiveTime.SelectedIndex
                        ' Negative means no valid selection, and the default is kept.
                        TempVal = cboCtlMode.GetItemValue()
                        If TempVal >= 0 Then dbInput848.CtlMode = TempVal
                        TempVal = cboDeactivateMode.GetItemValue()
                        If TempVal >= 0 Then dbInput848.DeactivateMode = TempVal
                    End If
                    ' As above, the index is the stored value.
                    If cboResendInterval.SelectedIndex >= 0 Then dbInput848.ResendInterval = cboResendInterval.SelectedIndex
                    '* resend check time is in HH:MM:SS format
                    NumResendTime = 0
                    ' Val gives 0 for non-numeric text. For example, 1 h, 2 min and 3 s gives 3600
                    ' + 120 + 3 = 3723 seconds.
                    NumResendTime = CInt(NumResendTime + 3600 * Val(txtHours.Text))
                    NumResendTime = CInt(NumResendTime + 60 * Val(txtMins.Text))
                    NumResendTime = CInt(NumResendTime + Val(txtSecs.Text))
                    ' The time is clamped to 0..64800 seconds, which is 18 hours. A value beyond
                    ' the Integer range makes CInt throw, and the save returns False.
                    If NumResendTime < 0 Then
                        NumResendTime = 0
                    ElseIf NumResendTime > 18 * 3600 Then
                        NumResendTime = 18 * 3600
                    End If
                    dbInput848.ResendCheck = NumResendTime

                    '* clear destination code info
                    dbInput848.DestCode = ""
                    dbInput848.DestRelay = 0
                    dbInput848.DestGroup = False
                    dbInput848.DestFormat = CodeMapFormats.Unknown
                    '* create dial string based on the selected function
                    If cboControl.SelectedIndex >= 0 Then
                        dbCodeMap = CType(cboControl.SelectedItem, dbCodeMap)
                        If dbCodeMap.IsEmtpyItem = False AndAlso dbCodeMap.CodeString.Length > 0 Then
                            If dbCodeMap.MapFormat = CodeMapFormats.Relay Then
                                '* when the control is relays, then enter the key func and the default group
                                RelayButtonSelected = True
                                dbInput848.DestCode = dbCodeMap.DialCode
                                dbInput848.DestRelay = 0
                                dbInput848.DestGroup = True
                                dbInput848.DestFormat = CodeMapFormats.Relay
                            Else 'Is codemap
                                ' For code maps the map's index is stored as the relay, and the
                                ' group flag is cleared.
                                dbInput848.DestCode = dbCodeMap.DialCode
                                dbInput848.DestRelay = dbCodeMap.Index
                                dbInput848.DestGroup = False
                                dbInput848.DestFormat = dbCodeMap.MapFormat
                            End If
                        End If
                    End If
                End If

                '* insert or update input channel if the input is a serial card
                '* only add it if the device as a card and a channel and super is not location based
                If Success And FormDataValid And Not MsgShown AndAlso Not m_Use848Values Then

                    ' Base-level supervision is saved only for the Base style. Every other style
                    ' stores False on the channel row.
                    UpChnlSuper = If(m_SuperStyle = SuperviseStyles.Base, chkSuperInputBase.Checked, False)

                    '* update supervision settings
                    If m_ConfigStyle = InputConfigStyles.MultiConfig Or m_SuperStyle = SuperviseStyles.Base Then
                        ' A missing channel row is created with defaults, and the current config
                        ' and supervision are applied on top.
                        If Not dbAccess.InputChannels_GetItem(dbInputChnl, m_MacNum, m_BaseIndex) Then
                            '* if the entry is missing, we need to add it in
                            DoInsertChnl = True
                            dbInputChnl = New dbInputChannel
                            InitDefaults(dbInputChnl, m_BaseIndex, m_NumChannels)
                            dbInputChnl.MacNum = m_MacNum
                            dbInputChnl.InputConfig = m_InputConfig
                            dbInputChnl.Supervised = UpChnlSuper
                        Else
                            ' Each field is compared before it is set, so an unchanged row causes
                            ' no write at all.
                            NewDefChnlNum = GetDefaultChannelNum(True)
                            If dbInputChnl.Channel <> NewDefChnlNum Then
                                DoInsertChnl = True
                                dbInputChnl.Channel = NewDefChnlNum
                            End If
                            If dbInputChnl.InputConfig <> m_InputConfig Then
                                DoInsertChnl = True
                                dbInputChnl.InputConfig = m_InputConfig
                            End If
                            If dbInputChnl.Supervised <> UpChnlSuper Then
                                SuperChanged = True
                                dbInputChnl.Supervised = UpChnlSuper
                            End If
                        End If
                    End If

                End If


                ' Nothing is written unless validation passed and no prompt was cancelled. All
                ' tables are then changed in one transaction.
                If Success And FormDataValid And Not MsgShown Then
                    '* use the same transaction to update multiple tables
                    '* and start at the device list level
                    Me.Cursor = Cursors.WaitCursor
                    If Not dbAccess.Transaction_Begin(TransactionID) Then
                        Success = False
                    Else
                        If Not m_Use848Values Then

                            '* serial card configuration edits
                            If Success Then
                                ' A channel or config change writes the whole row, and that row
                                ' already carries the new Supervised value. The supervised-only
                                ' call is used only when nothing else changed.
                                If DoInsertChnl Then
                                    If dbInputChnl Is Nothing Then
                                        Success = False
                                    ElseIf Not dbAccess.InputChannels_AddEdit(dbInputChnl) Then
                                        Success = False
                                    End If
                                ElseIf SuperChanged Then
                                    If Not dbAccess.InputChannels_SetSupervised(m_MacNum, m_BaseIndex, UpChnlSuper) Then
                                        Success = False
                                    End If
                                End If
                            End If

                            If Success Then
                                '* save the input data
                                If Not dbAccess.Inputs_AddEdit(dbInput) Then
                                    Success = False
                                End If
                            End If

                            '* if needed, disable VOX activate of default channel
                            '* and notify user what has happened
                            If Success Then
                                If ShowVoxMsg Then
                                    If Not dbAccess.Channels_SetVOX(m_MacNum, dbInput.Channel, False) Then
                                        Success = False
                                    End If
                                End If
                            End If

                            '* handle audio input changes
                            If Success Then
                                ' The conflict is only recorded here. The screen state is changed
                                ' after commit, so a rollback leaves the display unchanged.
                                HasVoxChanged = VoxConflictPresent(dbInput.InputFunction, dbInput.Channel)
                                If HasVoxChanged Then ConflictChnlNum = dbInput.Channel
                            End If

                            '* update the group select entries
                            If Success Then
                                ' Every group-select row for this input is deleted, whatever the
                                ' function. The rows are then re-added only for function 12, so
                                ' switching away from 12 leaves none behind.
                                If Not dbAccess.GroupSelect_DeleteInput(m_MacNum, m_BaseIndex, m_InputNum, DeleteStatus) Then
                                    Success = False
                                End If
                            End If
                            If Success Then
                                ' colSelect is built only when SelFunction is 12, and
                                ' InputFunction was set from SelFunction, so it is never Nothing
                                ' here.
                                If dbInput.InputFunction = 12 Then
                                    If Not dbAccess.GroupSelect_Add(colSelect) Then
                                        Success = False
                                    End If
                                End If
                            End If

                            '* update the ExtSuperList table by checking if:
                            '*   Input relay type is changed.
                            '* could test or for changes, but I thought the extra processing was too high.
                            If Success Then
                                ' This runs when the new or the previous function is 8, so an
                                ' input that stops being function 8 is also synchronized.
                                If (dbInput.InputFunction = 8 Or PrevInputVox = 8) Then
                                    ' Both outputs are reset first, so results from the earlier
                                    ' sync cannot be merged twice or taken as this call's result.
                                    UpdateStatus = False
                                    aryMacs = Nothing
                                    If Not dbAccess.ExtSuperList_Synchronize(m_MacNum, m_BaseIndex, m_InputNum, aryMacs, UpdateStatus) Then
                                        Success = False
                                    Else
                                        If UpdateStatus Then
                                            If aryMacs IsNot Nothing AndAlso aryMacs.Count > 0 Then
                                                hashMacs.UnionWith(aryMacs)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            '* update the Lockdown table by checking if:
                            '*   input function has changed
                            '*   audio input changes
                            If Success Then
                                ' This runs when the new or the previous function is 15, so
                                ' leaving function 15 also updates the lockdown data.
                                If (dbInput.InputFunction = 15 Or PrevInputVox = 15) Then
                                    UpdateStatus = False
                                    aryMacs = Nothing
                                    ' If the channel is unchanged and a previous row existed, only
                                    ' that channel is synchronized. A new input, or one whose
                                    ' channel moved, gets the device-wide sync instead.
                                    If dbInput.Channel = PrevInputChnl And PrevInputChnl >= 0 And PrevInputChnl <> -1 Then
                                        If Not dbAccess.Lockdown_Synchronize(m_MacNum, PrevInputChnl, aryMacs, UpdateStatus) Then
                                            Success = False
                                        End If
                                    Else
                                        If Not dbAccess.Lockdown_Synchronize(m_MacNum, aryMacs, UpdateStatus) Then
                                            Success = False
                                        End If
                                    End If
                                    If Success Then
                                        If UpdateStatus Then
                                            If aryMacs IsNot Nothing AndAlso aryMacs.Count > 0 Then
                                                hashMacs.UnionWith(aryMacs)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Else 'If m_Use848Values

                            If Success Then
                                If Not dbAccess.Inputs848_AddEdit(dbInput848) Then
                                    Success = False
                                End If
                            End If

                            If Success Then
                                If Not dbAccess.CodeList_UpdateDesc(m_MacNum, m_InputNum, 2, TrxDescNew, TrxDescOld, UpdateStatus) Then
                                    Success = False
                                End If
                            End If
                            ' UpdateStatus here comes from the description update. aryMacs is
                            ' still Nothing before this call, so only devices that call returns
                            ' are merged.
                            If Success And UpdateStatus Then
                                If Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, aryMacs) Then
                                    Success = False
                                ElseIf aryMacs IsNot Nothing Then
                                    If aryMacs.Count > 0 Then
                                        hashMacs.UnionWith(aryMacs)
                                    End If
                                End If

                            End If
                        End If  'If Not m_Use848Values

                        '* all devices to the list need to be updated
                        If Success Then
                            ' The edited device is always flagged. The other affected devices,
                            ' collected in hashMacs, are reported to the main form only after
                            ' commit.
                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                Success = False
                            End If
                        End If

                        '* commit, rollback, or cancel the transaction
                        If Not Success Then
                            ' On any failure everything in the transaction is undone, and none of
                            ' the main-form update flags are set.
                            dbAccess.Transaction_Rollback()
                        Else
                            RetVal = dbAccess.Transaction_Commit()
                            If RetVal Then
                                ' Screen state is refreshed only after a successful commit, so it
                                ' never shows uncommitted data.
                                SetVOXInfoState(HasVoxChanged, ConflictChnlNum)
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                frmMaine.DefInstance.SetListUpdateRequired(True, hashMacs.ToList)

                                '* check for any relay group 0 issues
                                If m_Use848Values And RelayButtonSelected Then
                                    CheckForEmptyRelayGroups()
                                End If
                            End If
                        End If
                    End If  'If Not dbAccess.Transaction_Begin
                End If 'If Success And FormDataValid And Not MsgShown
            End If

            Return RetVal

        Catch ex As Exception
            ' An exception at any step rolls back the transaction this call opened and returns the
            ' current RetVal.
            dbAccess.Transaction_Rollback(TransactionID)
            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally
            ' The changed state is cleared only when the save succeeds or nothing had changed.
            ' After a failed or cancelled save, Apply and Cancel stay enabled and the edits remain
            ' pending.
            If RetVal Then SetChangedState(False)
            Me.Cursor = Cursors.Default

        End Try

    End Function

    ''' <summary>
    ''' Checks the entries SaveData stores for a standard input: a selected function, a dest code
    ''' of CURRENT_CODE_LENGTH digits (or blank) for ExtSupervision, a valid IP address or host
    ''' name (or blank) for the SiteManager address, and both access levels where the function
    ''' has them. 848 inputs have nothing to check here.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim Result As Boolean = False
        Dim CtrlFocus As Control = Nothing
        Dim EMsg As String = ""
        Dim SelFunction As Integer
        Dim TempStr As String
        Dim AddrType As IPHOST_TYPE

        Try
            Me.Cursor = Cursors.WaitCursor
            MsgShown = False

            If Not m_Use848Values Then
                If cboFunction.SelectedIndex < 0 Then
                    EMsg = "A valid Input Function must be selected."
                    CtrlFocus = cboFunction
                End If
                SelFunction = GetSelectedFunction()

                If Len(EMsg) = 0 AndAlso SelFunction = InputFuncsStnd.ExtSupervision Then
                    ' The trimmed code is written back, as SaveData stores the trimmed text.
                    TempStr = Trim(txtDestCode.Text)
                    txtDestCode.Text = TempStr
                    If TempStr.Length > 0 AndAlso Not (TempStr.Length = CURRENT_CODE_LENGTH AndAlso AllDigits(TempStr)) Then
                        EMsg = "The Dial Code must be " & CURRENT_CODE_LENGTH & " digits or left blank."
                        CtrlFocus = txtDestCode
                    End If
                End If

                If Len(EMsg) = 0 AndAlso SelFunction = InputFuncsStnd.SiteManager Then
                    TempStr = Trim(txtSMAddress.Text)
                    txtSMAddress.Text = TempStr
                    If TempStr.Length > 0 AndAlso Not ValidNetAddress(TempStr, AddrType) Then
                        EMsg = "The Address must be a valid IP Address or Host Name."
                        CtrlFocus = txtSMAddress
                    End If
                End If

                If Len(EMsg) = 0 AndAlso DEVINFO.InputFuncAllowsAccessLevel(m_HasSerialCards, SelFunction) Then
                    If cboAccessLevel.SelectedIndex < 0 Then
                        EMsg = "A valid Access Level must be selected."
                        CtrlFocus = cboAccessLevel
                    ElseIf cboAccessNight.SelectedIndex < 0 Then
                        EMsg = "A valid Night Access Level must be selected."
                        CtrlFocus = cboAccessNight
                    End If
                End If
            End If

            If Len(EMsg) = 0 Then
                Result = True
            Else
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(EMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If CtrlFocus IsNot Nothing AndAlso CtrlFocus.Enabled Then CtrlFocus.Focus()
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' True when an AudioOnOff input would turn on the audio of a channel whose VOX activation
    ''' is still on, on devices that keep VOX and audio inputs apart. The channel is read from the
    ''' database, so a VOX just cleared by SaveData is no conflict.
    ''' </summary>
    Private Function VoxConflictPresent(ByVal InputFunction As Integer, ByVal Channel As Integer) As Boolean
        Dim ChnlRec As dbChannel = Nothing

        Try
            If m_DevType < 0 OrElse Channel < 0 OrElse InputFunction <> InputFuncsStnd.AudioOnOff Then Return False
            If Not (DEVINFO(m_DevType).HasChannelVOX AndAlso DeviceInfo.EnforceVoxAudioToggle(m_ConfigStyle)) Then Return False
            If Not dbAccess.Channels_GetItem(ChnlRec, m_MacNum, Channel) Then Return False
            Return ChnlRec.VOX
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SelectChannelNum(ByVal ChannelNum As Integer) As Boolean

        Try

            SelectChannelNum = False
            Dim idx As Integer
            Dim retIdx As Integer = -1


            ' A negative number removes any placeholder entry and falls back to the first item.
            If ChannelNum < 0 Then
                '* deselect existing item
                If m_MissingChnlIndex >= 0 Then
                    ' At most one placeholder entry exists, and m_MissingChnlIndex tracks it, with
                    ' -1 meaning none.
                    cboChannel.Items.RemoveAt(m_MissingChnlIndex)
                    m_MissingChnlIndex = -1
                End If
                '* if combo box has a default select it
                If cboChannel.Items.Count > 0 Then cboChannel.SelectedIndex = 0
            Else
                '* see if the question mark entry is another value is present.
                SelectComboByValue(cboChannel, ChannelNum, retIdx)

                ' If the channel is in the list, a placeholder is kept only when it is the entry
                ' just selected.
                If retIdx >= 0 Then
                    SelectChannelNum = True
                    '* if ChannelNum is semi-disabled, then that item is not a MissingChannel
                    If m_MissingChnlIndex >= 0 Then
                        If m_MissingChnlIndex <> retIdx Then
                            cboChannel.Items.RemoveAt(m_MissingChnlIndex)
                            m_MissingChnlIndex = -1
                        End If
                    End If
                Else
                    '* times like if we select a group, then we do not expect to find ChannelNum
                    '* in the combo box.  So remove the existing entry and add a new one.
                    If m_MissingChnlIndex >= 0 Then
                        cboChannel.Items.RemoveAt(m_MissingChnlIndex)
                        m_MissingChnlIndex = -1
                    End If

                    idx = -1
                    Dim strChnlNum As String = DEVINFO.GetPortIndexString(m_DevType, ChannelNum, -1)
                    ' Add returns the new item's index, which is remembered so the entry can be
                    ' removed later.
                    idx = cboChannel.Items.Add(New clsItemForList(ChannelNum, strChnlNum))
                    If idx >= 0 Then
                        m_MissingChnlIndex = idx
                        cboChannel.SelectedIndex = idx
                        SelectChannelNum = True
                    End If
                End If
            End If
            ' True means an entry for ChannelNum is now selected.
            Return SelectChannelNum

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return SelectChannelNum
        End Try

    End Function
    '* sets the tab's name based on the absolute input number
    Private Sub SetAbsoluteInputLabel()

        Dim NewText As String = ""

        Try

            '* for style 2 just show the input number
            If m_HasSerialCards Then
                If m_InputNum >= 0 Then
                    ' The label is 1-based, so input 0 shows as "Input 1".
                    NewText = "Input " & m_InputNum + 1
                Else : NewText = ""
                End If
            Else
                NewText = ""
            End If

        Catch ex As Exception
            NewText = ""
            Trace.WriteLine(ex.ToString)

        Finally
            ' The label is set in Finally, so an error leaves it blank rather than stale.
            GroupBoxInput.Text = NewText
        End Try

    End Sub

    '* enables or disables the autodest controls
    Private Sub SetAutoDestVisibility(ByVal HasFeature As Boolean)

        Try
            ' When the feature is on, exactly one of the combo box or the text box is shown,
            ' chosen by whether lookup is available.
            lblValAuto.Visible = HasFeature
            If m_HasAutoDestLookup Then
                cboValAuto.Visible = HasFeature
                txtValAuto.Visible = False
            Else
                cboValAuto.Visible = False
                txtValAuto.Visible = HasFeature
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '* enables or disables the autodest controls
    Private Sub SetSecAutoDestVisibility(ByVal HasFeature As Boolean)

        Try

            ' As with the primary destination, exactly one of the combo box or the text box is
            ' shown.
            lblValSec.Visible = HasFeature
            If m_HasAutoDestLookup Then
                cboValSec.Visible = HasFeature
                txtValSec.Visible = False
            Else
                cboValSec.Visible = False
                txtValSec.Visible = HasFeature
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    '* enables or disables device select items that link/detach inputs.
    '* detach and autolink controls also depend on the type of model.
    Private Function SetAutoLinkState(ByVal AutoLinkState As Boolean) As Boolean

        Try

            Dim HasDevices As Boolean
            Dim HasFeature As Boolean
            Dim LinkedState As Boolean

            HasDevices = TabControl1.TabCount > 0
            '* only models with serial cards can use AutoLink settings to detach inputs
            If m_HasSerialCards Then
                HasFeature = HasDevices And m_HasDetachInputs
                cmdLink.Visible = HasFeature
                cmdLink.Enabled = HasFeature
                ' Tag keeps the link state for the button's own handler.
                cmdLink.Tag = AutoLinkState
                '* LinkState indicates if the inputs are attached to the default channel
                '* AutoLinkState indicates if the user defined inputs tracks the default
                LinkedState = AutoLinkState
                ' A linked input follows the default channel, so its controls and copy are
                ' disabled.
                If LinkedState Then
                    'clear group panel controls
                    GroupBoxInput.Enabled = False
                    cmdCopy.Enabled = False
                    cmdLink.Text = "Detach from default channel"
                Else  'If Not LinkState Then
                    ' Detached inputs can be edited only on models that support detaching.
                    GroupBoxInput.Enabled = m_HasDetachInputs
                    cmdCopy.Enabled = m_HasDetachInputs
                    cmdLink.Text = "Attach to default channel"
                End If
            Else
                cmdLink.Visible = False
                cmdLink.Enabled = False
                cmdLink.Tag = False
                GroupBoxInput.Enabled = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try

            ' The main form's pending flag and this form's buttons are kept in step with
            ' m_InfoChanged.
            frmMaine.DefInstance.SetChangesPending(ChangedState)

            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function


    '* adjusts the config and main panel locations based on the number of channels.
    '* settings will be used if the AutoSroll is enabled.
    Private Function SetControlLocations(ByVal NumInputChannels As Integer) As Boolean

        Try

            Dim PageOffset As System.Drawing.Point
            Dim ScrollSize As Integer
            Dim AdjustSpace As Integer = 0

            '* get the screen scroll position adjustment
            If AutoScroll Then
                ' AutoScrollPosition is zero or negative, so adding its Y converts initial tops
                ' into current scrolled positions.
                PageOffset = AutoScrollPosition
            Else : PageOffset = New System.Drawing.Point(0, 0)
            End If
            PanelCard.Top = m_InitCardTop + PageOffset.Y

            If m_HasSerialCards Then
                '* serial cards.  move the main panel up into the config panel's position.
                '* Main Panel overlappes the Config Panel using the Groupbox
                AdjustSpace = m_InitMainTop - m_InitConfigTop

            Else
                If m_ConfigStyle = InputConfigStyles.MultiConfig Then
                    '* non-serial cards use the config panel for selecting the type of
                    '* physical inputs.  If there aren't any, then we move the main panel
                    '* up into the config panel's position
                    If NumInputChannels > 0 Then
                        AdjustSpace = 0
                        PanelConfig.Top = m_InitConfigTop + PageOffset.Y
                    Else 'NumInputChannels = 0
                        ' With no input channels, the config panel takes the card panel's place,
                        ' and the main panel moves up by the same amount.
                        AdjustSpace = m_InitConfigTop - m_InitCardTop
                        PanelConfig.Top = m_InitCardTop + PageOffset.Y
                    End If

                ElseIf m_ConfigStyle = InputConfigStyles.SingleConfig Then
                    '* non-serial cards with no config use the card panel to select the
                    '* type of physical inputs or function
                    '* config and card inhabit the same space
                    AdjustSpace = m_InitConfigTop - m_InitCardTop
                    PanelConfig.Top = m_InitCardTop + PageOffset.Y

                Else
                    '* which has only normal inputs.  If the settings changed the scroll bar may be visible.
                    '* if the screen is too small to handle the settings, then move up the ControlMain panel to
                    '* accommodate a vertical scrolling bar.
                    ScrollSize = m_Scaler.ScaleHeightByCurrent(MAIN_NORM_TOP)
                    If m_InitMainTop > ScrollSize Then
                        AdjustSpace = m_InitMainTop - ScrollSize
                    End If
                End If

            End If
            '* adjust the location of specific items
            PanelMain.Top = (m_InitMainTop - AdjustSpace) + PageOffset.Y
            PanelButtons.Top = (m_InitCmdTop - AdjustSpace) + PageOffset.Y

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '* sets the m_BaseIndex, m_InputNum vars based on the 
    '* current card and port number selected
    '* if we have a card, then we have to consider the card structure
    '* if the input config is determined by cards\pushbuttons using config, then we
    '* have to use the BaseIndex element
    Private Function SetCurrentInput() As Boolean

        Try

            '* setup member vars
            m_LastPortNum = 0
            ' The values are reset first, so a failure or no selection leaves -1 rather than a
            ' stale input.
            m_LastCardNum = -1
            m_BaseIndex = -1
            m_InputNum = -1

            '* get selected card index and config info
            If cboCardNum.SelectedIndex >= 0 Then
                m_LastCardNum = DirectCast(cboCardNum.SelectedItem, clsItemForList).ItemVal
                '* BaseIndex is used when config is set by card 
                If m_ConfigStyle = InputConfigStyles.MultiConfig Then
                    ' Only card-based config uses the card number as BaseIndex. All other styles
                    ' use 0.
                    m_BaseIndex = m_LastCardNum
                Else
                    m_BaseIndex = 0
                End If

                '* get selected port number and calc absolute input number
                '* based on card selection and device type
                If TabControl1.TabCount > 0 AndAlso TabControl1.SelectedTab IsNot Nothing Then
                    m_LastPortNum = TabControl1.SelectedIndex
                    If m_HasSerialCards Then
                        ' With serial cards the absolute input comes from the card and port.
                        ' Otherwise the tab index is the input number.
                        m_InputNum = VCSDevice.VCSCardInfo.GetAbsPort(m_LastCardNum, m_LastPortNum)
                    Else 'normal output port
                        m_InputNum = m_LastPortNum
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            '* set the input port label
            SetAbsoluteInputLabel()
        End Try

    End Function

    '* sets the visibility of main form controls.  
    '* returns true on success, false on failure.
    Private Function SetMainControlStates() As Boolean

        Try

            Dim HasDevices As Boolean
            Dim HasFeature As Boolean

            ' Assigning the function name sets the return value, so falling through returns True.
            SetMainControlStates = True
            HasDevices = (TabControl1.TabCount > 0)
            PanelMain.Visible = HasDevices
            PanelButtons.Visible = HasDevices

            cmdApply.Visible = HasDevices
            cmdCancel.Visible = HasDevices
            '* the copy button is used for standard inputs, the defaults button for 848 inputs
            If m_Use848Values Then
                cmdCopy.Visible = False
                cmdDefaults.Visible = HasDevices
            Else
                cmdCopy.Visible = HasDevices
                cmdDefaults.Visible = False
            End If

            '* only models with serial cards can use AutoLink settings to detach inputs.
            HasFeature = HasDevices And m_HasDetachInputs
            cmdLink.Visible = HasFeature
            cmdLink.Enabled = HasFeature

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function


End Class
