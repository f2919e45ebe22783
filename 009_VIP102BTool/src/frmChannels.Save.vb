' Saves the edits made on the channel settings form and keeps part of the form's layout and
' selection state. SaveData does the main work. It checks for pending changes and a selected
' channel, verifies the data, and asks the user about code references and VOX input changes. It
' then copies control values into the channel, input and VoIP phone records and writes them in one
' database transaction, together with the code list, lockdown and hunt group updates, before
' refreshing caches and the main form. SetChangedState owns the m_InfoChanged flag that SaveData
' reads first and clears after a commit, and SetCurrentChannel derives the m_ChannelNum that
' SaveData and the label helper use. Several methods save and restore m_IgnoreClicks around their
' control updates, so those updates are not processed as user clicks.
#Region "Imports"

Imports Nortavio.Common

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

#End Region

Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

#Region "Methods - General Operations"

    ''' <summary>
    ''' Returns True when there was nothing to save or when the transaction committed. It returns
    ''' False otherwise, including when no valid channel is selected, the box record cannot be read,
    ''' verification fails, the user cancels a prompt or a write fails. FromApplyButton is only
    ''' passed on to VerifyData. MsgShown is cleared on entry and set to True when the user cancels
    ''' a prompt here; VerifyData may set it too, so the caller can avoid showing a second message.
    ''' </summary>
    Public Function SaveData(ByVal FromApplyButton As Boolean, ByRef MsgShown As Boolean) As Boolean
    ' -----------------------------------------------------------------------------------
    ' saves changed data to the database
    ' -----------------------------------------------------------------------------------
        Dim AddCodeForReference As Boolean
        Dim OldCode As String
        Dim OldDesc As String
        Dim NewCode As String
        Dim NewDesc As String
        Dim DevType As Integer
        Dim strMatch As String
        Dim Result As frmCodeReferences.ReferenceResult

        Dim SuccessState As Boolean
        Dim oldIgnoreClicks As Boolean
        Dim trnID As String = ""
        Dim RetVal As Boolean
        Dim SaveOK As Boolean
        Dim ViewCodeChange As Boolean
        Dim SpkCodeChange As Boolean
        Dim VolChange As Boolean
        Dim ltrStates As Boolean
        Dim UpdateFlag As Boolean
        Dim UpdateLockdown As Boolean
        Dim VoxDisableInp As Boolean
        Dim RestoreInputs As Boolean
        Dim BoxFw As Version
        Dim CodeLength As Integer
        Dim CodeSuccessList As List(Of String) = Nothing
        Dim LockSuccessList As List(Of String) = Nothing

        Dim boxInfo As dbBox = Nothing
        Dim inputInfo As dbInput = Nothing
        Dim channelInfo As dbChannel = Nothing
        Dim voipPhone As dbVoipPhone = Nothing
        Dim changeCodeTypes As HashSet(Of CodeListItemTypes)

        ' Filled by VerifyData and written by HuntGroups_Add only when the channel has a linked
        ' input and uses hunt groups.
        Dim hunts As List(Of dbHuntGroup) = Nothing
        Dim LinkedAutoFunc As Integer

        Try
            ' turn off click processing
            oldIgnoreClicks = m_IgnoreClicks
            ' Click processing stays off for the whole save, so handlers do not react while this
            ' method changes controls such as txtDesc; the Finally block restores the value found
            ' on entry rather than forcing False.
            m_IgnoreClicks = True

            ' set default return values
            SuccessState = False
            MsgShown = False

            ' init vol change flag
            VolChange = False

            ' init flags for access to input settings
            VoxDisableInp = False
            ' Both flags are set only by the VOX prompts below and are applied inside the
            ' transaction.
            RestoreInputs = False

            ' if no changes are pending then nothing to do
            If (m_InfoChanged = False) Then
                ' With nothing pending the call succeeds without touching the database.
                SuccessState = True
                Exit Try
            End If

            ' if no channel selected then nothing to do
            If (HaveValidChannel() = False) Then
                ' SuccessState is still False here, so a save with pending changes but no channel
                ' returns False.
                Exit Try
            End If

            ' make sure  desc and code field are processed if needed
            txtDesc_LostFocus(Me, New EventArgs)
            ' Calling the LostFocus handlers directly applies their processing before
            ' txtDialCode.Text and txtDesc.Text are read below, even if focus never left those
            ' boxes.
            txtDialCode_LostFocus(Me, New EventArgs)

            ' get current device type
            If (dbAccess.Boxes_GetItem(boxInfo, m_MacNum) = False) Then
                ' Without a box record there is no device type, so the save stops here and returns
                ' False.
                Exit Try
            End If
            ' DevType and BoxFw gate almost every feature check below, so a field is saved only
            ' when the device and its firmware support it.
            DevType = boxInfo.DevType
            BoxFw = boxInfo.GetVersion()

            ' if no channel info for VPH then create structure now
            If (m_HasVPH = True) Then
                ' A missing VoIP phone record is built from device defaults, so the transmit
                ' volume and timer fields set below and VoipPhone_AddEdit have an object to work
                ' with.
                If dbAccess.VoipPhone_GetItem(m_MacNum, voipPhone) = False Then
                    voipPhone = New dbVoipPhone()
                    InitDefaults(voipPhone, DevType)
                    voipPhone.MacNum = m_MacNum
                End If
            End If

            ' -------------------------
            ' verify data
            ' -------------------------
            If (VerifyData(FromApplyButton, DevType, BoxFw, MsgShown, voipPhone, hunts) = False) Then
                Exit Try
            End If

            ' -------------------------
            ' prepare data for updates
            ' -------------------------

            ' set cursor to wait
            Me.Cursor = Cursors.WaitCursor
            ' RetVal gates the remaining stages; it turns False only when the user cancels in a
            ' dialog, after which nothing is written and the method returns False.
            RetVal = True
            AddCodeForReference = False

            ' get current values from controls
            NewCode = txtDialCode.Text

            ' An existing channel supplies the old code and description used later to update the
            ' code list and lockdown table; for a new channel both stay empty, which sends those
            ' updates down their synchronize branches.
            If dbAccess.Channels_GetItem(channelInfo, m_MacNum, m_ChannelNum) Then
                OldCode = channelInfo.DialCode
                OldDesc = channelInfo.Description
            Else
                OldCode = ""
                OldDesc = ""

                channelInfo = New dbChannel()
                InitDefaults(channelInfo, DevType)
                channelInfo.MacNum = m_MacNum
                channelInfo.Channel = m_ChannelNum
                channelInfo.OneWayFlag = False

                ' Only a new channel gets its one-way flag here: Dual mode copies the box flag
                ' when the firmware supports a global one-way setting, FixedOW forces True, and
                ' ChannelSpecific leaves False for VerifyData to handle.
                Select Case DEVINFO(DevType).OneWayMode
                    Case VoipDeviceInfo.DeviceEnums.OneWayModes.ChannelSpecific
                        ' do nothing for now, handled in verify data
                    Case VoipDeviceInfo.DeviceEnums.OneWayModes.Dual
                        If DEVINFO.SupportsOneWayGlobal(DevType, BoxFw) Then
                            channelInfo.OneWayFlag = boxInfo.OneWayFlag
                        End If
                    Case VoipDeviceInfo.DeviceEnums.OneWayModes.FixedOW
                        channelInfo.OneWayFlag = True
                End Select
            End If

            ' -----------------------------------
            ' update the input database table
            ' -----------------------------------
            If (m_HasLinkedInput) Then
                ' The device's default input function is used both to create a missing input
                ' record and to restore its auto link, so an existing linked input is reset to
                ' that default as well.
                LinkedAutoFunc = DEVINFO(DevType).InputFuncDefault

                If dbAccess.Inputs_GetItem(inputInfo, m_MacNum, 0, m_ChannelNum) = False Then
                    inputInfo = New dbInput()
                    InitDefaults(inputInfo, LinkedAutoFunc)
                    inputInfo.MacNum = m_MacNum
                    inputInfo.InputNum = m_ChannelNum
                End If

                inputInfo.RestoreAutoLink(LinkedAutoFunc)
            End If

            ' -----------------------------------
            ' handle code changes 
            ' -----------------------------------
            If (RetVal And (OldCode <> NewCode) _
                        AndAlso dbAccess.Channels_CodeMappingsExist(False, OldCode)) Then

                ' The reference dialog appears only when the dial code changed and the old code
                ' still has mappings; its Result decides, inside the transaction, whether those
                ' mappings are cleared, moved to the new code or left alone.
                Dim decCodeRef As New frmCodeReferences()
                decCodeRef.NewCode = NewCode
                decCodeRef.OldCode = OldCode
                decCodeRef.ShowDialog()
                Result = decCodeRef.Result
                decCodeRef.Dispose()

                ' Set whatever the user chose, so the mapping sync step later knows the dialog ran
                ' and that Result holds a value.
                AddCodeForReference = True

                Select Case Result
                    Case frmCodeReferences.ReferenceResult.CancelCodeChange
                        ' Cancelling keeps the old code: nothing is written, and MsgShown tells
                        ' the caller the user already saw a dialog.
                        RetVal = False
                        MsgShown = True

                    Case Else
                        ' The wait cursor is set again after the dialog for the work that follows.
                        Me.Cursor = Cursors.WaitCursor

                End Select

            End If

            ' ----------------------------------------
            ' check for VOX Activate Pending action
            ' ----------------------------------------
            If RetVal Then
                ' verify if inputs need to be updated
                If channelInfo.VOX() Then
                    ' channelInfo still holds the stored VOX value here, because chkVOX is copied
                    ' into it only later. When VOX is stored as on, every path in this block jumps
                    ' to the label, so the enable check below runs only when VOX is stored as off.
                    ' The prompt is skipped unless a disable is pending, the channel uses a linked
                    ' input or auto destination values without hunt groups, an auto destination is
                    ' set, the device offers AudioOnOff and some input of this channel is
                    ' NotActive.
                    If Not VoxDisablePending(DevType) Then
                        GoTo LabelVOXChecksDone
                    End If

                    ' The two flags combined with Or and compared with False give True only when
                    ' neither is in use; for example, both False gives False = False, so the
                    ' prompt is skipped.
                    If (m_HasLinkedInput Or m_UseAutoDestValues) = False OrElse m_UseHuntGroups = True Then
                        GoTo LabelVOXChecksDone
                    End If

                    If String.IsNullOrWhiteSpace(GetAutoDestination()) Then
                        GoTo LabelVOXChecksDone
                    End If

                    If Not DeviceInfo.GetStndInputFunctions(DevType, InputTypes.Normal, m_FeatSet).Contains(InputFuncsStnd.AudioOnOff) Then
                        GoTo LabelVOXChecksDone
                    End If

                    ' see if there are any inputs to modify
                    If Not dbAccess.Inputs_AnyForFunction(m_MacNum, m_ChannelNum, InputFuncsStnd.NotActive) Then
                        GoTo LabelVOXChecksDone
                    End If

                    ' The normal cursor is restored so the message box is not shown under the wait
                    ' cursor.
                    Me.Cursor = Cursors.Default

                    ' determine user response
                    strMatch = DeviceInfo.GetInputFunctionDesc(0, InputFuncsStnd.AudioOnOff)

                    ' Yes marks the inactive inputs to be reset to AudioOnOff in the transaction,
                    ' No saves without touching inputs, and Cancel or closing the box aborts the
                    ' whole save.
                    Select Case MsgBox("VOX Activation is being disabled. " &
                                       " Restore inactive inputs for this channel to " & strMatch & "?",
                                       MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Restore Inputs")

                        Case MsgBoxResult.Yes
                            RestoreInputs = True
                            GoTo LabelVOXChecksDone

                        Case MsgBoxResult.No
                            RestoreInputs = False
                            GoTo LabelVOXChecksDone

                        Case Else
                            ' cancel the save
                            RetVal = False
                            MsgShown = True
                            GoTo LabelVOXChecksDone
                    End Select
                End If

                ' Reached only when the stored VOX value is off; the prompt appears only if VOX
                ' may conflict and some input of this channel is set to AudioOnOff.
                If VoxConflictPossible(DevType) Then
                    If dbAccess.Inputs_AnyForFunction(m_MacNum, m_ChannelNum, InputFuncsStnd.AudioOnOff) Then
                        Me.Cursor = Cursors.Default

                        strMatch = DeviceInfo.GetInputFunctionDesc(0, InputFuncsStnd.AudioOnOff)

                        ' Yes disables those inputs inside the transaction, No leaves them, and
                        ' any other answer aborts the save with MsgShown set.
                        Select Case MsgBox("VOX Activation is being enabled. " &
                                           " Disable inputs mapped to this channel that are configured for " & strMatch & "?",
                                           MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Disable Inputs")

                            Case MsgBoxResult.Yes
                                VoxDisableInp = True
                                GoTo LabelVOXChecksDone

                            Case MsgBoxResult.No
                                VoxDisableInp = False
                                GoTo LabelVOXChecksDone

                            Case Else
                                ' cancel the save
                                RetVal = False
                                MsgShown = True
                                GoTo LabelVOXChecksDone
                        End Select

                    End If
                End If
            End If

' Reached by falling through or by a jump from the VOX checks; from here RetVal alone decides
' whether anything is saved.
LabelVOXChecksDone:

            ' -----------------------------------
            ' update the channel database table
            ' -----------------------------------
            If (RetVal) Then

                ' set cursor to wait
                Me.Cursor = Cursors.WaitCursor

                ' From here the control values are copied into the in-memory records; nothing
                ' reaches the database until the transaction below.
                channelInfo.DialCode() = NewCode

                ' The description passes through the tool cleanup and then the device-specific
                ' fix, and this value is also used for the code list update and m_LastDesc.
                NewDesc = FixStringForTool(txtDesc.Text)
                NewDesc = DEVINFO.FixChannelDesc(NewDesc, DevType)
                channelInfo.Description = NewDesc

                ' When cleanup changed the text, the box is updated so the form shows what is
                ' stored; click processing is off while this happens.
                If StrComp(NewDesc, txtDesc.Text) <> 0 Then
                    txtDesc.Text = NewDesc
                End If

                ' With a linked input, destinations, access levels and input supervision are
                ' stored on the input record, auto answer is forced on and voice announce off, and
                ' the channel's own auto destination fields are left as they were.
                If (m_HasLinkedInput) Then
                    inputInfo.ValAuto() = GetAutoDestination()
                    inputInfo.ValSec() = GetSecAutoDestination()
                    inputInfo.AccessLevel() = CType(cboAccessLevel.SelectedItem, clsItemForList).ItemVal
                    inputInfo.AccessNight() = CType(cboAccessNight.SelectedItem, clsItemForList).ItemVal
                    inputInfo.AutoAnswer = True
                    inputInfo.VoiceAnnounce = False
                    If m_HasSupervise Then
                        inputInfo.Supervised() = chkSuperInput.Checked
                    End If
                Else
                    ' Without a linked input, both channel auto destinations are cleared first and
                    ' refilled only when hunt groups are off and auto destination values are used;
                    ' for example, with hunt groups in use both fields are saved as empty strings.
                    channelInfo.AutoDestination = ""
                    channelInfo.SecAutoDestination = ""

                    If DEVINFO(DevType).ChannelAutoAnswer.HasFeature(BoxFw) Then
                        channelInfo.AutoAnswer = chkAutoAnswer.Checked
                    End If

                    If m_UseHuntGroups = False Then
                        If m_UseAutoDestValues Then
                            channelInfo.AutoDestination = GetAutoDestination()

                            If DEVINFO(DevType).ChannelSecAutoDest.HasFeature(
                                m_FeatSet, BoxFw) Then
                                channelInfo.SecAutoDestination = GetSecAutoDestination()
                            End If
                        End If
                    End If
                End If

                If (m_HasSupervise) Then
                    channelInfo.Supervised() = chkSuperSpeaker.Checked
                End If

                ' handle CallerID
                If (m_HasCallerID = True) Then
                    ' CIDName goes through the same cleanup as the description; when the device
                    ' has no caller ID both fields are stored empty.
                    channelInfo.CIDName() = FixStringForTool(txtCIDName.Text)
                    channelInfo.CIDNumber() = txtCIDNumber.Text
                Else
                    channelInfo.CIDName() = ""
                    channelInfo.CIDNumber() = ""
                End If

                If (DEVINFO(DevType).HasChannelCodec = True) Then
                    If (cboCodecType.SelectedItem Is Nothing) Then
                        ' With no codec selected, G711 is stored.
                        channelInfo.CodecType() = Codecs.G711
                    Else
                        channelInfo.CodecType() = CType(cboCodecType.SelectedItem, clsItemForList).ItemVal
                    End If
                End If

                If (DEVINFO(DevType).HasChannelFwdBusy = True) Then
                    channelInfo.FwdBusy() = txtFwdBusy.Text
                End If

                If DEVINFO(DevType).ChannelFwdNoAnswer.HasFeature(m_FeatSet, BoxFw) Then
                    channelInfo.FwdNoAnswer() = txtFwdNoAnswer.Text

                    ' The stored ring count is the selected index itself; with nothing selected
                    ' the index is -1 and the existing value is kept.
                    If (cboNumRings.SelectedIndex >= 0) Then
                        channelInfo.NumRings() = cboNumRings.SelectedIndex
                    End If
                End If

                If DEVINFO(DevType).ChannelNoFwdTimeout.HasFeature(m_FeatSet, BoxFw) Then
                    ' As with the ring count, the index is stored and -1 leaves the stored value.
                    If (cboNoFwdTimeout.SelectedIndex >= 0) Then
                        channelInfo.NoFwdTimeout() = cboNoFwdTimeout.SelectedIndex
                    End If
                End If

                ' Each volume is assigned only when it differs, so VolChange is True only after a
                ' real change; after a commit it triggers the final volume state update. With the
                ' trackbars hidden, the receive volumes keep their stored values.
                If (m_HideTB = False) AndAlso (DEVINFO(DevType).HasVolume(m_FeatSet, BoxFw, VolumeTypes.RecVol) = True) Then
                    If (channelInfo.RecVol() <> tbRecVol.Value) Then
                        channelInfo.RecVol() = tbRecVol.Value
                        VolChange = True
                    End If
                End If

                ' handle xmt vol
                If (m_HasVPH = True) Then
                    ' For a channel with a VoIP phone, transmit volume is stored on the phone
                    ' record, not on the channel.
                    If (voipPhone.XmtVol() <> tbXmtVol.Value) Then
                        voipPhone.XmtVol() = tbXmtVol.Value
                        VolChange = True
                    End If
                Else
                    If (DEVINFO(DevType).HasVolume(m_FeatSet, BoxFw, VolumeTypes.XmtVol) = True) Then
                        If (channelInfo.XmtVol() <> tbXmtVol.Value) Then
                            channelInfo.XmtVol() = tbXmtVol.Value
                            VolChange = True
                        End If
                    End If
                End If

                ' handle page vol
                If DEVINFO(DevType).HasVolume(m_FeatSet, BoxFw, VolumeTypes.PageVol) Then
                    If (channelInfo.PageVol <> tbPageVol.Value) Then
                        channelInfo.PageVol = tbPageVol.Value
                        VolChange = True
                    End If
                Else
                    ' Without a page volume, PageVol mirrors the channel's XmtVol and does not
                    ' count as a volume change; for example, XmtVol 5 and PageVol 3 store PageVol
                    ' 5.
                    If (channelInfo.PageVol() <> channelInfo.XmtVol()) Then
                        channelInfo.PageVol() = channelInfo.XmtVol()
                    End If
                End If

                ' handle ext rec vol, ext xmt vol
                If (m_HideTB = False) AndAlso (DEVINFO(DevType).HasVolume(m_FeatSet, BoxFw, VolumeTypes.ExtRecVol) = True) Then
                    If (channelInfo.ExtRecVol() <> tbExtRecVol.Value) Then
                        channelInfo.ExtRecVol() = tbExtRecVol.Value
                        VolChange = True
                    End If
                End If
                If (DEVINFO(DevType).HasVolume(m_FeatSet, BoxFw, VolumeTypes.ExtXmtVol) = True) Then
                    If (channelInfo.ExtXmtVol() <> tbExtXmtVol.Value) Then
                        channelInfo.ExtXmtVol() = tbExtXmtVol.Value
                        VolChange = True
                    End If
                End If

                If (DEVINFO(DevType).HasChannelVOX = True) Then
                    ' VOX is written only now, after the checks above have used the stored value.
                    channelInfo.VOX() = chkVOX.Checked
                End If

                If (m_HasPreAnnounce = True) Then
                    channelInfo.PreAnnounce() = chkPreAnnounce.Checked
                End If

                If (m_HideTB = False) And (m_HasPrivacyTone = True) Then
                    ' only update control and vol state if not hidden
                    channelInfo.PrivacyTone() = chkPrivacyTone.Checked
                End If

                ' handle stealth mode flags
                ' channel info
                If (m_AllowStealthMode = True) Then
                    channelInfo.StealthEnable() = chkStealthEnable.Checked
                    channelInfo.StealthPassword() = txtStealthPassword.Text
                    ' A blank stealth password is replaced by a fixed default, so this method does
                    ' not store an enabled stealth setup with an empty password; without stealth
                    ' support both fields are cleared.
                    If (String.IsNullOrWhiteSpace(channelInfo.StealthPassword()) = True) Then
                        channelInfo.StealthPassword() = "lockdown"
                    End If
                Else
                    channelInfo.StealthEnable() = False
                    channelInfo.StealthPassword() = ""
                End If

                If (DEVINFO(DevType).HasChannelDNDOverride() = True) Then
                    channelInfo.DNDOverride = CType(cboDNDOverride.SelectedItem, clsItemForList).ItemVal
                End If

                If (m_HideTB = False) AndAlso (DEVINFO(DevType).RingTones.HasFeature(m_FeatSet, BoxFw) = True) Then
                    If (cboRingTone.SelectedItem IsNot Nothing) Then
                        ' With no ring tone selected the stored tone is kept.
                        channelInfo.RingToneValue() = CType(cboRingTone.SelectedItem, clsItemForList).ItemVal
                    End If
                End If

                If (m_HideTB = False) AndAlso (DEVINFO(DevType).ChannelRingbackTone.HasFeature(BoxFw) = True) Then
                    channelInfo.RingbackTone() = chkRingbackTone.Checked
                End If

                If (m_HideTB = False) AndAlso (DEVINFO(DevType).ChannelIncompleteMsg.HasFeature(BoxFw) = True) Then
                    channelInfo.IncompleteMsg() = chkIncompleteMsg.Checked
                End If

                If (DEVINFO(DevType).ChannelAuxInput.HasFeature(BoxFw) = True) Then
                    channelInfo.AuxInput() = chkAuxInput.Checked
                End If

                If (DEVINFO(DevType).ChannelDisableSpeaker.HasFeature(BoxFw) = True) Then
                    channelInfo.DisableSpeaker() = chkDisableSpeaker.Checked
                End If

                If (m_HasVPH = True) Then
                    ' Val reads the leading number of the combo text, so "30 sec" gives 30, and
                    ' the adjust helpers process it before it is stored. The timers go to the
                    ' phone record for a VoIP phone and otherwise to the channel when the device
                    ' supports them.
                    voipPhone.IdleTimeout() = AdjustIdleTimeout(Val(cboIdleTimeout.Text))
                    voipPhone.CallTimer() = AdjustCallTimer(Val(cboCallTimer.Text))
                Else
                    If (DEVINFO(DevType).ChannelTimers.HasFeature(BoxFw) = True) Then
                        channelInfo.IdleTimeout() = AdjustIdleTimeout(Val(cboIdleTimeout.Text))
                        channelInfo.CallTimer() = AdjustCallTimer(Val(cboCallTimer.Text))
                    End If
                End If

                If DEVINFO(DevType).ChannelAutoDTMF.HasFeature(BoxFw) Then
                    channelInfo.AutoDTMF = txtAutoDTMF.Text
                End If

                If DEVINFO(DevType).AllowSIPAnalogFailover(m_FeatSet, BoxFw) Then
                    channelInfo.AnalogFailover = chkAnalogFailover.Checked
                End If

                If DEVINFO(DevType).ChannelDTMFTone.HasFeature(m_FeatSet, BoxFw) Then
                    channelInfo.DTMFTone = chkDTMFTone.Checked
                End If

                If DEVINFO(DevType).SecondarySpeaker.HasFeature(m_FeatSet, BoxFw) Then
                    channelInfo.SecondarySpeaker = chkSecondarySpeaker.Checked
                End If

                If DEVINFO(DevType).DisableCallQueue.HasFeature(m_FeatSet, BoxFw) Then
                    ' The record keeps a disable flag while the checkbox shows the queue as
                    ' enabled, so the value is inverted.
                    channelInfo.DisableCallQueue = Not chkCallQueue.Checked
                End If

                ' These flags and lists collect results from the database steps and decide, after
                ' a commit, what on the main form gets refreshed.
                SaveOK = True
                SpkCodeChange = False
                ltrStates = False
                ViewCodeChange = False
                UpdateLockdown = False
                CodeSuccessList = New List(Of String)
                LockSuccessList = New List(Of String)

                ' start a transaction
                If (dbAccess.Transaction_Begin(trnID) = False) Then
                    ' Each write below runs only while SaveOK is still True, so the first failure
                    ' skips the remaining writes and the transaction is rolled back at the end.
                    SaveOK = False
                Else
                    ' update the channel item
                    If SaveOK _
                        AndAlso (dbAccess.Channels_AddEdit(channelInfo) = False) Then
                        SaveOK = False
                    End If

                    ' update the input item
                    If SaveOK _
                        AndAlso (m_HasLinkedInput = True) _
                        AndAlso (dbAccess.Inputs_AddEdit(inputInfo) = False) Then
                        SaveOK = False
                    End If

                    ' update the Voip Phone item 
                    If SaveOK _
                        AndAlso (m_HasVPH = True) _
                        AndAlso (dbAccess.VoipPhone_AddEdit(voipPhone) = False) Then
                        SaveOK = False
                    End If

                    ' delete auto hunt groups on this channel before applying other changes
                    If SaveOK _
                        AndAlso (dbAccess.HuntGroups_DeleteItem(m_MacNum, m_ChannelNum, UpdateFlag) = False) Then
                        SaveOK = False
                    End If

                    ' update flag for box requiring update to web pages
                    If SaveOK _
                        AndAlso (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False) Then
                        SaveOK = False
                    End If

                    If SaveOK _
                        AndAlso VoxDisableInp Then
                        ' The answers from the VOX prompts are applied here, inside the same
                        ' transaction as the channel record.
                        If dbAccess.Inputs_DisableStndFunction(m_MacNum, m_ChannelNum, InputFuncsStnd.AudioOnOff, m_ConfigStyle) = False Then
                            SaveOK = False
                        End If
                    End If

                    If SaveOK AndAlso RestoreInputs Then
                        If dbAccess.Inputs_ResetStndVals(m_MacNum, InputFuncsStnd.AudioOnOff, InputFuncsStnd.NotActive, m_ChannelNum, UpdateFlag) = False Then
                            SaveOK = False
                        End If
                    End If

                    ' ----------------------------------------------
                    ' update c/d tables based on changes to broadcast 
                    ' ----------------------------------------------
                    ' only change codes if device supports it
                    If DEVINFO(DevType).ExcludeFromCodeList = False Then
                        ' see if we are adding a new code
                        If (Len(OldCode) = 0) Then
                            ' if we are adding a new code to a known device remove
                            ' this code from the possible broadcast codes
                            If (SaveOK = True) Then
                                ' An empty old code means the channel had no code before, so the
                                ' code list is synchronized for channel items instead of being
                                ' edited entry by entry; the call may report back through
                                ' ViewCodeChange and CodeSuccessList.
                                changeCodeTypes = New HashSet(Of CodeListItemTypes)
                                changeCodeTypes.Add(CodeListItemTypes.Channel)

                                If (dbAccess.CodeList_Synchronize(m_MacNum, changeCodeTypes, CodeSuccessList, ViewCodeChange) = False) Then
                                    SaveOK = False
                                End If
                            End If

                        Else
                            ' change the description in the code list
                            If SaveOK Then
                                ' UpdateFlag is reset before each call, so a True left by an
                                ' earlier step cannot mark a view code change.
                                UpdateFlag = False
                                If dbAccess.CodeList_UpdateDesc(m_MacNum, m_ChannelNum, CodeListItemTypes.Channel, NewDesc, OldDesc, UpdateFlag) = False Then
                                    SaveOK = False

                                ElseIf (UpdateFlag = True) Then
                                    ViewCodeChange = True
                                End If
                            End If

                            ' change the dialcode in the code list
                            If (SaveOK = True) Then
                                UpdateFlag = False
                                If (dbAccess.CodeList_UpdateDialCode(
                                    m_MacNum, m_ChannelNum, CodeListItemTypes.Channel, DevType, NewCode, OldCode, UpdateFlag) = False) Then
                                    SaveOK = False

                                ElseIf (UpdateFlag = True) Then
                                    ViewCodeChange = True
                                End If
                            End If

                            If (SaveOK = True) Then
                                ' When code list entries changed, boxes whose condition depends on
                                ' the code list are flagged for update.
                                If (ViewCodeChange = True) Then
                                    ' flag update required for any boxes with speakers converted to
                                    ' viewers with the changing code
                                    If (dbAccess.Boxes_SetUpdateRequiredForDevCondition(
                                        DevConditionTypes.CodeList, CodeSuccessList) = False) Then
                                        SaveOK = False
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' update lockdown table
                    If (String.IsNullOrWhiteSpace(OldCode)) Then
                        ' Lockdown follows the same split as the code list: no old code
                        ' synchronizes the channel, while an existing code has its dial code
                        ' replaced; UpdateLockdown later drives the stealth list refresh.
                        If (SaveOK = True) Then
                            If (dbAccess.Lockdown_Synchronize(m_MacNum, m_ChannelNum, LockSuccessList, UpdateLockdown) = False) Then
                                SaveOK = False
                            End If
                        End If
                    Else
                        ' update lockdown table
                        If (SaveOK = True) Then
                            If (dbAccess.Lockdown_UpdateDialCode(
                                m_MacNum, m_ChannelNum, NewCode, OldCode, UpdateLockdown) = False) Then
                                SaveOK = False

                            ElseIf (UpdateLockdown = True) Then
                                ' flag update required for any boxes with stealth channels configured using this code
                                If (dbAccess.Boxes_SetUpdateRequiredForDevCondition(
                                    DevConditionTypes.LockdownList, LockSuccessList) = False) Then
                                    SaveOK = False
                                End If

                            End If
                        End If
                    End If

                    ' handle code mapping changes for any other device types
                    If (SaveOK = True) Then
                        ' ClearCodes replaces the old code's mappings with an empty string and
                        ' ModifyCodes with the new code, and any other result leaves them. A
                        ' reported change sets SpkCodeChange, which forces a full refresh and the
                        ' empty relay group check after the commit.
                        If (AddCodeForReference = True) Then
                            UpdateFlag = False
                            ' if a choice was made
                            If Result = frmCodeReferences.ReferenceResult.ClearCodes Then
                                If dbAccess.Channels_SyncAfterCodeChange(True, False, OldCode, "", UpdateFlag) = False Then
                                    SaveOK = False
                                End If

                            ElseIf Result = frmCodeReferences.ReferenceResult.ModifyCodes Then
                                If dbAccess.Channels_SyncAfterCodeChange(True, False, OldCode, NewCode, UpdateFlag) = False Then
                                    SaveOK = False
                                End If

                            End If

                            If (UpdateFlag = True) Then
                                SpkCodeChange = True
                            End If
                        End If
                    End If

                    ' add hunt groups to selected channel 
                    If (SaveOK _
                        AndAlso (m_HasLinkedInput And m_UseHuntGroups) _
                        AndAlso dbAccess.HuntGroups_Add(hunts) = False) Then
                        SaveOK = False
                    End If

                    ' update static cache after updating DB
                    UpdateFlag = False
                    ' The static cache is refreshed before the commit or rollback decision; a
                    ' reported change sets ltrStates, which asks for a full display refresh after
                    ' a commit.
                    UpdateCacheFromChannel(NewCode, OldCode, DevType, m_FeatSet, BoxFw, UpdateFlag)
                    If (UpdateFlag = True) Then
                        ltrStates = True
                    End If

                    ' update static cache with additional info that may have changed
                    UpdateFlag = False
                    CodeLength = GetEnforceCodeLength()
                    ' The cache rebuild receives the code length from GetEnforceCodeLength.
                    dbAccess.StaticCache_Build(UpdateFlag, False, CodeLength)
                    If (UpdateFlag = True) Then
                        ltrStates = True
                    End If

                    ' if anything failed update rec to revert to start
                    If (SaveOK = False) Then
                        ' rollback transaction
                        dbAccess.Transaction_Rollback()

                    Else
                        ' commit transaction
                        SuccessState = dbAccess.Transaction_Commit()

                        ' if transaction was committed, update history and web flags
                        If SuccessState Then
                            ' Only after a successful commit are the last code and description
                            ' recorded and the form marked unchanged.
                            m_LastCode = NewCode
                            m_LastDesc = NewDesc

                            ' flag box as requiring update
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                            ' update changes pending button
                            SetChangedState(False)

                            ' see if hunt group code needs to be checked
                            CheckForHuntWarning()
                            CheckVOXInfoState(DevType)

                            ' if vol changed force update of channel vol values
                            If VolChange Then
                                ' Only a real volume change reaches here, because VolChange is set
                                ' only when a trackbar value differed from the record.
                                VOL_STATES.SetVolState(m_MacNum, m_ChannelNum, clsVolStates.VolStates.FinalCommit)
                            End If

                            ' if statics state, relays or codes  need refreshing, reload entire form
                            If (ltrStates = True) Or (SpkCodeChange = True) Then
                                ' A full reload also covers the targeted list updates in the else
                                ' branch, so those are needed only when no full refresh happens.
                                frmMaine.DefInstance.RefreshDisplay(False, True, True, False, True)

                            Else

                                If (ViewCodeChange = True) Then
                                    frmMaine.DefInstance.SetListUpdateRequired(True, CodeSuccessList)
                                End If

                                ' update stealth list if any code changes occurred
                                If (UpdateLockdown = True) Then
                                    frmMaine.DefInstance.SetListUpdateRequired(True, LockSuccessList)
                                End If

                            End If

                            ' if message activation balanced relay changes then check for an empty group and fix it
                            If SpkCodeChange Then CheckForEmptyRelayGroups()

                            ' force refresh when removing or reassigning codes
                            If (DEVINFO(DevType).AutoDestItem = True) AndAlso (DEVINFO(DevType).AutoDestLookup = True) _
                                            AndAlso ((StrComp(OldCode, NewCode) <> 0) Or (StrComp(OldDesc, NewDesc) <> 0)) Then

                                ' Only devices that use auto destination lookup need their
                                ' destination lists rebuilt, and only when the code or description
                                ' changed; for example, the same code with a new description still
                                ' sets the flag.
                                m_RefreshAutoDest = True
                            End If

                            If (StrComp(OldCode, NewCode) <> 0) Then
                                ADD_SUPER_CODES.Remove(NewCode)
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception is traced and rolls back the transaction by its id; the return value
            ' is whatever SuccessState was before the exception.
            dbAccess.Transaction_Rollback(trnID)

            Trace.WriteLine(ex.ToString())

        Finally
            ' Every exit path, including the early Exit Try cases, restores the entry click state
            ' and the default cursor here; a successful save also clears the pending state.
            If SuccessState Then SetChangedState(False)

            m_IgnoreClicks = oldIgnoreClicks

            ' turn hourglass off
            Me.Cursor = Cursors.Default

        End Try

        Return (SuccessState)

    End Function

#End Region

#Region "Methods - UI Updates"

    ''' <summary>
    ''' Shows a 1-based channel label only for devices with serial cards and a selected channel. For
    ''' example, m_ChannelNum 0 shows "Channel 1", while -1 or a device without serial cards leaves
    ''' the group box text empty. The text is assigned in Finally, so a failure still clears the
    ''' label.
    ''' </summary>
    Private Sub SetAbsoluteChannelLabel()
    ' -----------------------------------------------------------------------------------
    ' sets the channel group box text
    ' -----------------------------------------------------------------------------------
        Dim Temp As String = ""

        Try
            If (m_HasSerialCards) Then
                If (m_ChannelNum >= 0) Then
                    Temp = "Channel " & CStr(m_ChannelNum + 1)
                Else
                    Temp = ""
                End If
            Else
                Temp = ""
            End If

        Catch ex As Exception
            Temp = ""
            Trace.WriteLine(ex.ToString())

        Finally
            GroupBoxChannel.Text = Temp
        End Try

    End Sub

    ''' <summary>
    ''' When auto destinations are shown, only one editor is visible: the hunt group grid with the
    ''' plural label when hunt groups are used, otherwise the lookup combo or the plain text box,
    ''' depending on m_HasAutoDestLookup. The secondary destination is shown only when both flags
    ''' are set and hunt groups are off, and it follows the same lookup choice.
    ''' </summary>
    Private Sub SetAutoDestControls(ByVal HasAuto As Boolean, ByVal HasSecAuto As Boolean)
    ' -----------------------------------------------------------------------------------
    ' handles control visibility status as a function of program state
    ' -----------------------------------------------------------------------------------

        Try
            If (HasAuto = True) Then
                lblAutoDest.Visible = True
                If (m_UseHuntGroups = True) Then
                    lblAutoDest.Text = "Auto Destinations:"
                    dgHuntGroups.Visible = True
                    cboAutoDest.Visible = False
                    txtAutoDest.Visible = False
                Else
                    lblAutoDest.Text = "Auto Destination:"
                    dgHuntGroups.Visible = False

                    If (m_HasAutoDestLookup = True) Then
                        cboAutoDest.Visible = True
                        txtAutoDest.Visible = False
                    Else
                        cboAutoDest.Visible = False
                        txtAutoDest.Visible = True
                    End If
                End If
            Else
                lblAutoDest.Visible = False
                dgHuntGroups.Visible = False
                cboAutoDest.Visible = False
                txtAutoDest.Visible = False
            End If

            If ((HasAuto = True) And (HasSecAuto = True) And (m_UseHuntGroups = False)) Then
                lblSecAutoDest.Visible = True
                If (m_HasAutoDestLookup = True) Then
                    cboSecAutoDest.Visible = True
                    txtSecAutoDest.Visible = False
                Else
                    cboSecAutoDest.Visible = False
                    txtSecAutoDest.Visible = True
                End If
            Else
                lblSecAutoDest.Visible = False
                cboSecAutoDest.Visible = False
                txtSecAutoDest.Visible = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    ''' <summary>
    ''' Keeps the Apply and Cancel buttons, the main form's pending indicator and m_InfoChanged in
    ''' step; SaveData reads m_InfoChanged to decide whether anything needs saving. Returns False
    ''' only if one of the updates throws, and the entry click state is restored either way.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
    ' -----------------------------------------------------------------------------------
    ' sets the enabled state of the apply and cancel buttons
    ' -----------------------------------------------------------------------------------
        Dim oldIgnoreClicks As Boolean

        Try
            ' turn off click processing
            oldIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            ' update changes pending button
            frmMaine.DefInstance.SetChangesPending(ChangedState)

            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState

            ' save info changed state
            m_InfoChanged = ChangedState

            Return (True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return (False)

        Finally
            m_IgnoreClicks = oldIgnoreClicks

        End Try

    End Function

    ''' <summary>
    ''' Moves the panels to follow the form's scroll position. AutoScrollPosition is negative when
    ''' the form is scrolled down, so adding p.Y shifts the panels up; for example, an initial card
    ''' top of 10 and p.Y of -50 give Top -40.
    ''' </summary>
    Private Function SetControlLocations() As Boolean
    ' ------------------------------------------------------------
    ' sets the main controls visible position based on scroll offset
    ' ------------------------------------------------------------
        Dim YAdjust As Integer
        Dim YMain As Integer
        Dim p As System.Drawing.Point

        Try
            If (Me.AutoScroll = True) Then
                p = Me.AutoScrollPosition
            Else
                p = New Point(0, 0)
            End If

            PanelCard.Top = m_InitCardTop + p.Y
            If m_HasSerialCards Then
                PanelMain.Top = m_InitMainTop + p.Y
                PanelButtons.Top = m_InitCmdTop + p.Y
            Else
                ' convert unadjusted main_top to scaled value
                ' if current value is larger subtract the delta
                ' to keep the smart card at the top of the visible area
                YMain = m_Scaler.ScaleHeightByCurrent(MAIN_NORM_TOP)
                ' Without serial cards, the main and button panels are pinned to the scaled normal
                ' main top. With m_InitMainTop 120 and YMain 100, YAdjust is 20 and PanelMain.Top
                ' becomes 100 plus p.Y. When m_InitMainTop is not larger, these two panels are not
                ' moved.
                If m_InitMainTop > YMain Then
                    YAdjust = m_InitMainTop - YMain
                    PanelMain.Top = m_InitMainTop - YAdjust + p.Y
                    PanelButtons.Top = m_InitCmdTop - YAdjust + p.Y
                End If
            End If

            Return (True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return (False)

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the card, port and channel numbers from the card combo and the selected tab. All
    ''' three are reset first, so with no card selected or no selected tab, m_ChannelNum stays -1
    ''' and the label helper shows an empty label.
    ''' </summary>
    Private Function SetCurrentChannel() As Boolean
        ' -----------------------------------------------------------------------------------
        ' updates the 1 relative valid values for card, port
        ' recalculate the 0 relative absolute number of the current port selection
        ' also updates the group box text for the channel settings
        ' -----------------------------------------------------------------------------------

        Try
            ' reset lastportnum and channel for start
            m_LastPortNum = 0
            m_LastCardNum = -1
            m_ChannelNum = -1

            ' cardnum, portnum both 1 relative
            If (cboCardNum.SelectedIndex >= 0) Then
                m_LastCardNum = CType(cboCardNum.SelectedItem, clsItemForList).ItemVal

                If (TabControl1.TabCount > 0) Then
                    If (TabControl1.SelectedTab IsNot Nothing) Then
                        ' get current selected port num
                        m_LastPortNum = TabControl1.SelectedIndex

                        ' m_channelnum is 0 relative, cardnum, portnum 1 relative
                        If (m_HasSerialCards) Then
                            ' With serial cards, the absolute channel comes from the card and
                            ' port; otherwise the selected tab index is the channel, so the second
                            ' tab gives channel 1.
                            m_ChannelNum = VCSDevice.VCSCardInfo.GetAbsPort(m_LastCardNum, m_LastPortNum)
                        Else
                            ' channel is portnum + offset
                            m_ChannelNum = m_LastPortNum
                        End If
                    End If
                End If
            End If

            Return (True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return (False)

        Finally
            ' Runs in Finally, so the label matches m_ChannelNum even when this method fails.
            SetAbsoluteChannelLabel()

        End Try

    End Function

#End Region


End Class
