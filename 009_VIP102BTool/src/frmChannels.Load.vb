' Loads a device channel's stored settings into the channels form, and switches a channel between
' one-way and line-level modes. LoadData looks up the box for m_MacNum and, when asked, rebuilds
' the device-wide lists and the feature set. It then selects the current channel, fetches its
' records and hands them to LoadChannelValues, which calls LoadVPHFields for the VPH fields. Every
' feature check reads m_FeatSet, so LoadData must have loaded the feature set before any channel
' values are shown. PerformModeSwitch writes the mode flags in one database transaction and then
' refreshes the main form, and SaveData forwards to its two-argument overload.
Option Strict Off
Option Explicit On

Imports VoipDataAccess.DataItems
Imports System.Collections.Generic
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo
Imports VoipDataAccess
Imports VoipShell

Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the input, channel, VoIP phone and hunt-group records into the form's controls. It
    ''' returns False when a stored value could not be shown as it is, or when an exception occurs.
    ''' A record that is Nothing falls back to fixed default values instead of failing. When
    ''' ForDefaults is True the dial code typed on the form is left in place and may become the
    ''' caller ID number, and the status button is not touched.
    ''' </summary>
    Private Function LoadChannelValues(ByVal ForDefaults As Boolean,
                                       ByVal BoxRec As dbBox,
                                       ByVal ChannelRec As dbChannel,
                                       ByVal InputRec As dbInput,
                                       ByVal VoipPhoneRec As dbVoipPhone,
                                       ByVal HuntRecs As List(Of dbHuntGroup)) As Boolean

        ' BoxType is declared outside the Try so that the Finally block can still pass it to
        ' CheckVOXInfoState after an exception; it stays 0 if reading BoxRec fails first.
        Dim BoxType As Int32

        Try

            Dim RetVal As Boolean = True

            ' R and X are the next free rows of the day and night hunt columns. They advance
            ' independently, so each list packs from the top of the grid.
            Dim R As Int32
            Dim X As Int32

            R = 0
            X = 0


            Dim BoxVersion As Version
            Dim DialCode As String
            Dim GenerateCallerID As Boolean

            BoxType = BoxRec.DevType
            BoxVersion = BoxRec.GetVersion()
            ' The dial code is read from the text box, not from ChannelRec, because in defaults
            ' mode the typed code is kept.
            DialCode = txtDialCode.Text

            ' GenerateCallerID is set only in defaults mode, and only for a non-blank all-digit
            ' code whose length equals CURRENT_CODE_LENGTH and is at most 10. For example, with a
            ' code length of 4, "1234" qualifies while "12a4" and "123" do not.
            If (ForDefaults) Then
                If (Not String.IsNullOrWhiteSpace(DialCode)) Then

                    If (IsDigitString(DialCode) AndAlso
                        DialCode.Length = CURRENT_CODE_LENGTH AndAlso
                        DialCode.Length <= 10) Then

                        GenerateCallerID = True

                    End If
                End If
            End If

            ' With a linked input, the access levels, auto answer, voice announce and auto
            ' destinations come from the input record; the channel branch below skips those fields
            ' in that case.
            If (m_HasLinkedInput) Then

                ' With no input record, the day and night access levels fall back to value 2, auto
                ' answer is turned on and voice announce is turned off.
                If (InputRec Is Nothing) Then

                    SelectComboByValue(cboAccessLevel, 2)
                    SelectComboByValue(cboAccessNight, 2)
                    chkAutoAnswer.Checked = True
                    chkVoiceAnnounce.Checked = False

                Else

                    ' Auto destinations are taken from the input record only when hunt groups are
                    ' not used; with hunt groups the destinations are the grid rows filled below.
                    If (Not m_UseHuntGroups) Then

                        txtAutoDest.Text = InputRec.ValAuto
                        txtSecAutoDest.Text = InputRec.ValSec

                        cboAutoDest.SelectItemValue(InputRec.ValAuto)
                        cboSecAutoDest.SelectItemValue(InputRec.ValSec)

                    End If

                    chkAutoAnswer.Checked = InputRec.AutoAnswer
                    chkVoiceAnnounce.Checked = InputRec.VoiceAnnounce

                    If (m_HasSupervise) Then
                        chkSuperInput.Checked = InputRec.Supervised
                    End If

                    ' A stored access level that is not among the combo values does not stop the
                    ' load. Value 2 is selected instead, and the method reports False so the
                    ' caller knows the display differs from the record.
                    If (Not SelectComboByValue(cboAccessLevel, InputRec.AccessLevel)) Then
                        RetVal = False
                        SelectComboByValue(cboAccessLevel, 2)
                    End If

                    If (Not SelectComboByValue(cboAccessNight, InputRec.AccessNight)) Then
                        RetVal = False
                        SelectComboByValue(cboAccessNight, 2)
                    End If

                End If

                If (m_UseHuntGroups) Then

                    ' Using And rather than AndAlso means ClearHuntRows always runs. Its result
                    ' marks the form as changed only in defaults mode.
                    If (ClearHuntRows() And ForDefaults) Then
                        SetChangedState(True)
                    End If

                    If (Not HuntRecs Is Nothing AndAlso HuntRecs.Count > 0) Then
                        ' Each hunt record with a non-blank dial code goes to the day column when
                        ' ItemMode is 1 and to the night column when it is 2. Other modes are
                        ' skipped, and records beyond the last grid row are dropped. Example: with
                        ' modes 1, 2, 1, 3 and three grid rows, the day column fills rows 0 and 1,
                        ' the night column fills row 0, and the mode 3 record is ignored.
                        For Each HuntRec As dbHuntGroup In HuntRecs

                            If (Not String.IsNullOrWhiteSpace(HuntRec.DialCode)) Then

                                Select Case (HuntRec.ItemMode)
                                    Case 1

                                        If (R < dgHuntGroups.Rows.Count) Then
                                            dgHuntGroups.Rows(R).Cells(colDay.Index).Value = HuntRec.DialCode
                                            R = R + 1
                                        End If
                                        Continue For
                                    Case 2
                                        ' Exit Select falls through to the night-column code after
                                        ' the Select block, while Case 1 and Case Else use
                                        ' Continue For to skip it.
                                        Exit Select
                                    Case Else
                                        Continue For
                                End Select

                                If (X < dgHuntGroups.Rows.Count) Then
                                    dgHuntGroups.Rows(X).Cells(colNight.Index).Value = HuntRec.DialCode
                                    X = X + 1
                                End If

                            End If
                        Next
                    End If
                End If
            End If

            ' With no channel record, the volumes are reset to 0 and the combos get fixed default
            ' values. Codec and ring tone fall back to their first item only when their lists are
            ' not empty, and the timers come from the device type's defaults.
            If (ChannelRec Is Nothing) Then

                tbRecVol.Value = 0
                tbXmtVol.Value = 0
                tbPageVol.Value = 0
                tbExtRecVol.Value = 0
                tbExtXmtVol.Value = 0

                SelectComboByValue(cboDNDOverride, 40)

                If (Not SelectComboByValue(cboCodecType, 0) AndAlso
                    cboCodecType.Items.Count > 0) Then
                    cboCodecType.SelectedIndex = 0
                End If

                If (Not SelectComboByValue(cboRingTone, 0) AndAlso
                    cboRingTone.Items.Count > 0) Then
                    cboRingTone.SelectedIndex = 0
                End If

                If (Not SelectComboByValue(cboNumRings, 4)) Then
                    cboNumRings.SelectedIndex = 0
                End If

                If (Not SelectComboByValue(cboNoFwdTimeout, 5)) Then
                    cboNoFwdTimeout.SelectedIndex = 0
                End If

                cboIdleTimeout.Text = DEVINFO(BoxType).DefaultIdleTimeout
                cboCallTimer.Text = DEVINFO(BoxType).DefaultCallTimer

            Else

                ' In defaults mode the dial code and m_LastCode keep their current values.
                ' m_LastCode and m_LastDesc hold the values as loaded from the record.
                If (Not (ForDefaults)) Then
                    m_LastCode = ChannelRec.DialCode
                    txtDialCode.Text = ChannelRec.DialCode
                End If

                m_LastDesc = ChannelRec.Description
                txtDesc.Text = ChannelRec.Description

                If (m_HasSupervise) Then
                    chkSuperSpeaker.Checked = ChannelRec.Supervised
                End If

                ' Channel-level auto destinations are shown only when there is no linked input,
                ' hunt groups are not used and m_UseAutoDestValues is set. The secondary
                ' destination also needs its feature for this device version and feature set.
                If (Not m_HasLinkedInput And Not m_UseHuntGroups AndAlso m_UseAutoDestValues) Then

                    txtAutoDest.Text = ChannelRec.AutoDestination
                    cboAutoDest.SelectItemValue(ChannelRec.AutoDestination)

                    If (DEVINFO(BoxType).ChannelSecAutoDest.HasFeature(m_FeatSet, BoxVersion)) Then
                        txtSecAutoDest.Text = ChannelRec.SecAutoDestination
                        cboSecAutoDest.SelectItemValue(ChannelRec.SecAutoDestination)
                    End If

                End If

                ' Auto answer is read from the channel only when there is no linked input, because
                ' otherwise the input record already set it above.
                If (Not m_HasLinkedInput AndAlso DEVINFO(BoxType).ChannelAutoAnswer.HasFeature(BoxVersion)) Then
                    chkAutoAnswer.Checked = ChannelRec.AutoAnswer
                End If

                ' The caller ID name always comes from the record. The number is replaced by the
                ' typed dial code only when defaults mode and GenerateCallerID are both true.
                If (m_HasCallerID) Then

                    'Name
                    txtCIDName.Text = ChannelRec.CIDName

                    'Number
                    If (ForDefaults And GenerateCallerID) Then
                        txtCIDNumber.Text = DialCode 'The number will be the same as the dialing code
                    Else
                        txtCIDNumber.Text = ChannelRec.CIDNumber 'Just use what the card has stored away
                    End If
                End If

                If (DEVINFO(BoxType).HasChannelCodec) Then
                    ' An unknown stored codec falls back to value 0 without making the result
                    ' False, unlike the access levels.
                    If (Not SelectComboByValue(cboCodecType, ChannelRec.CodecType)) Then
                        SelectComboByValue(cboCodecType, 0)
                    End If
                End If

                If (DEVINFO(BoxType).HasChannelFwdBusy) Then
                    txtFwdBusy.Text = ChannelRec.FwdBusy
                End If

                If (DEVINFO(BoxType).ChannelFwdNoAnswer.HasFeature(m_FeatSet, BoxVersion)) Then

                    txtFwdNoAnswer.Text = ChannelRec.FwdNoAnswer

                    ' NumRings is used directly as a list position in the combo. A stored 7 with
                    ' five items is out of range and leaves nothing selected.
                    If (ChannelRec.NumRings >= 0 And
                        ChannelRec.NumRings < cboNumRings.Items.Count) Then
                        cboNumRings.SelectedIndex = ChannelRec.NumRings
                    Else
                        cboNumRings.SelectedIndex = -1
                    End If

                End If

                If (DEVINFO(BoxType).ChannelNoFwdTimeout.HasFeature(m_FeatSet, BoxVersion)) Then

                    ' NoFwdTimeout is also a list position; a value outside 0 to Items.Count - 1
                    ' clears the selection.
                    If (ChannelRec.NoFwdTimeout >= 0 And
                        ChannelRec.NoFwdTimeout < cboNoFwdTimeout.Items.Count) Then
                        cboNoFwdTimeout.SelectedIndex = ChannelRec.NoFwdTimeout
                    Else
                        cboNoFwdTimeout.SelectedIndex = -1
                    End If
                End If

                ' Each volume is copied only when the device supports that volume type and the
                ' value lies within the trackbar's Minimum to Maximum range. Assigning an
                ' out-of-range Value would throw and end the load in the Catch, so such a value
                ' leaves the trackbar unchanged.
                Dim TempVol As Int32 = 0

                If (DEVINFO(BoxType).HasVolume(m_FeatSet, BoxVersion, VolumeTypes.RecVol)) Then

                    TempVol = ChannelRec.RecVol

                    If (TempVol >= tbRecVol.Minimum And _
                        TempVol <= tbRecVol.Maximum) Then
                        tbRecVol.Value = TempVol
                    End If

                End If

                ' With a VPH the transmit volume comes from the phone record further down, so the
                ' channel's value is skipped here.
                If (Not m_HasVPH) Then

                    If (DEVINFO(BoxType).HasVolume(m_FeatSet, BoxVersion, VolumeTypes.XmtVol)) Then

                        TempVol = ChannelRec.XmtVol

                        If (TempVol >= tbXmtVol.Minimum And _
                            TempVol <= tbXmtVol.Maximum) Then
                            tbXmtVol.Value = TempVol
                        End If

                    End If

                End If

                If (DEVINFO(BoxType).HasVolume(m_FeatSet, BoxVersion, VolumeTypes.PageVol)) Then

                    TempVol = ChannelRec.PageVol

                    If (TempVol >= tbPageVol.Minimum And _
                        TempVol <= tbPageVol.Maximum) Then
                        tbPageVol.Value = TempVol
                    End If

                End If

                If (DEVINFO(BoxType).HasVolume(m_FeatSet, BoxVersion, VolumeTypes.ExtRecVol)) Then

                    TempVol = ChannelRec.ExtRecVol

                    If (TempVol >= tbExtRecVol.Minimum And _
                        TempVol <= tbExtRecVol.Maximum) Then
                        tbExtRecVol.Value = TempVol
                    End If

                End If

                If (DEVINFO(BoxType).HasVolume(m_FeatSet, BoxVersion, VolumeTypes.ExtXmtVol)) Then

                    TempVol = ChannelRec.ExtXmtVol

                    If (TempVol >= tbExtXmtVol.Minimum And _
                        TempVol <= tbExtXmtVol.Maximum) Then
                        tbExtXmtVol.Value = TempVol
                    End If

                End If

                If (DEVINFO(BoxType).HasChannelVOX) Then
                    chkVOX.Checked = ChannelRec.VOX
                End If

                If (m_HasPreAnnounce) Then
                    chkPreAnnounce.Checked = ChannelRec.PreAnnounce
                End If

                If (m_HasPrivacyTone) Then
                    chkPrivacyTone.Checked = ChannelRec.PrivacyTone
                End If

                ' When the stored stealth password is blank, a fixed default text is shown, so the
                ' field is not left empty while stealth mode is allowed.
                If (m_AllowStealthMode) Then

                    chkStealthEnable.Checked = ChannelRec.StealthEnable

                    If (String.IsNullOrWhiteSpace(ChannelRec.StealthPassword)) Then
                        txtStealthPassword.Text = "lockdown"
                    Else
                        txtStealthPassword.Text = ChannelRec.StealthPassword
                    End If

                End If

                If (DEVINFO(BoxType).HasChannelDNDOverride) Then

                    ' An unknown DND override value falls back to 40, the same value used when
                    ' there is no channel record.
                    If (Not SelectComboByValue(cboDNDOverride, ChannelRec.DNDOverride)) Then
                        SelectComboByValue(cboDNDOverride, 40)
                    End If

                End If

                If (DEVINFO(BoxType).RingTones.HasFeature(m_FeatSet, BoxVersion)) Then

                    ' An unknown ring tone value leaves nothing selected, whereas the codec falls
                    ' back to value 0.
                    If (Not SelectComboByValue(cboRingTone, ChannelRec.RingToneValue)) Then
                        cboRingTone.SelectedIndex = -1
                    End If

                End If

                If (DEVINFO(BoxType).ChannelRingbackTone.HasFeature(BoxVersion)) Then
                    chkRingbackTone.Checked = ChannelRec.RingbackTone
                End If

                If (DEVINFO(BoxType).ChannelIncompleteMsg.HasFeature(BoxVersion)) Then
                    chkIncompleteMsg.Checked = ChannelRec.IncompleteMsg
                End If

                If (DEVINFO(BoxType).ChannelAuxInput.HasFeature(BoxVersion)) Then
                    chkAuxInput.Checked = ChannelRec.AuxInput
                End If

                If (DEVINFO(BoxType).ChannelDisableSpeaker.HasFeature(BoxVersion)) Then
                    chkDisableSpeaker.Checked = ChannelRec.DisableSpeaker
                End If

                ' The idle and call timers come from the channel record only without a VPH; with a
                ' VPH they are loaded from the phone record below.
                If (Not m_HasVPH) Then
                    If (DEVINFO(BoxType).ChannelTimers.HasFeature(BoxVersion)) Then
                        cboIdleTimeout.Text = ChannelRec.IdleTimeout
                        cboCallTimer.Text = ChannelRec.CallTimer
                    End If
                End If

                If DEVINFO(BoxType).ChannelAutoDTMF.HasFeature(BoxVersion) Then
                    txtAutoDTMF.Text = ChannelRec.AutoDTMF
                End If

                If (DEVINFO(BoxType).AllowSIPAnalogFailover(m_FeatSet, BoxVersion)) Then
                    chkAnalogFailover.Checked = ChannelRec.AnalogFailover
                End If

                If (DEVINFO(BoxType).ChannelDTMFTone.HasFeature(m_FeatSet, BoxVersion)) Then
                    chkDTMFTone.Checked = ChannelRec.DTMFTone
                End If

                If (DEVINFO(BoxType).SecondarySpeaker.HasFeature(m_FeatSet, BoxVersion)) Then
                    chkSecondarySpeaker.Checked = ChannelRec.SecondarySpeaker
                End If

                If (DEVINFO(BoxType).DisableCallQueue.HasFeature(m_FeatSet, BoxVersion)) Then
                    ' The check box shows the inverse of the stored DisableCallQueue flag, so
                    ' checked means the call queue is enabled.
                    chkCallQueue.Checked = (Not ChannelRec.DisableCallQueue)
                End If

            End If

            If (m_HasVPH) Then

                ' A missing phone record is replaced with defaults for this box type and MAC
                ' number, so the transmit volume, timers and VPH fields still get values.
                If (VoipPhoneRec Is Nothing) Then

                    VoipPhoneRec = New dbVoipPhone
                    InitDefaults(VoipPhoneRec, BoxType)
                    VoipPhoneRec.MacNum = m_MacNum

                End If

                Dim TempVol As Int32
                TempVol = VoipPhoneRec.XmtVol
                If (TempVol >= tbXmtVol.Minimum And _
                    TempVol <= tbXmtVol.Maximum) Then
                    tbXmtVol.Value = TempVol
                End If

                cboIdleTimeout.Text = VoipPhoneRec.IdleTimeout
                cboCallTimer.Text = VoipPhoneRec.CallTimer

                ' A failure in LoadVPHFields only makes the result False; the values already
                ' loaded stay on the form.
                If (Not LoadVPHFields(VoipPhoneRec, BoxType)) Then
                    RetVal = False
                End If
            End If


            ' RetVal reports recoverable mismatches only; any exception returns False through the
            ' Catch.
            LoadChannelValues = RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString())
            LoadChannelValues = False

        Finally

            ' The Finally block runs after success or failure, so the volume labels, dependent
            ' control states and warnings match whatever the controls now hold, even when loading
            ' stopped part way.
            SetVolumeLabel(tbRecVol, lblRecValue)
            SetVolumeLabel(tbXmtVol, lblXmtValue)
            SetVolumeLabel(tbPageVol, lblPageValue)
            SetVolumeLabel(tbExtRecVol, lblExtRecValue)
            SetVolumeLabel(tbExtXmtVol, lblExtXmtValue)

            SetupStealthModeState()

            SetupSuperButton()

            SetupForAuxInputLimits()

            CheckForHuntWarning()

            CheckVOXInfoState(BoxType)

            ' The status button is refreshed from the channel record only on a normal load, not in
            ' defaults mode.
            If (Not ForDefaults) Then
                SetupStatusButton(ChannelRec)
            End If

            ' Clearing the grid selection leaves no hunt row highlighted after the rows are
            ' filled.
            dgHuntGroups.ClearSelection()

        End Try

    End Function

    ''' <summary>
    ''' Loads the form for the box in m_MacNum. InitDevice rebuilds the feature set and the
    ''' device-wide lists, InitDevice or InitCard rebuilds the card tabs and control states, and the
    ''' current channel is reloaded on every call. A failed step sets OK to False, but the later
    ''' steps still run so the form shows as much as it can.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean, ByVal InitCard As Boolean) As Boolean

        Dim SaveIgnore As Boolean

        Dim OK As Boolean

        Dim D As dbBox = Nothing
        Dim I As dbInput = Nothing
        Dim C As dbChannel = Nothing
        Dim P As dbVoipPhone = Nothing
        Dim H As List(Of dbHuntGroup) = Nothing

        Try

            OK = True

            ' m_IgnoreClicks is raised while controls are set in code and is restored to its saved
            ' value in Finally, so a caller that was already ignoring clicks keeps doing so.
            SaveIgnore = m_IgnoreClicks

            m_IgnoreClicks = True

            Me.Cursor = Cursors.WaitCursor

            If (Not InitForLoadData()) Then
                OK = False
            End If

            ' If no box record is found for m_MacNum, all controls are hidden and the method
            ' returns False.
            If (dbAccess.Boxes_GetItem(D, m_MacNum)) Then

                m_DevType = D.DevType

                m_UseHuntGroups = DEVINFO(m_DevType).UseHuntGroups

                Dim BoxVersion As Version = D.GetVersion()

                ' m_AuxInputLimits is assigned only when aux input is supported; otherwise it
                ' keeps its earlier value.
                If (DEVINFO(m_DevType).ChannelAuxInput.HasFeature(BoxVersion)) Then
                    m_AuxInputLimits = DEVINFO(m_DevType).ChannelAuxLimits
                End If

                ' Only a device init reloads m_FeatSet; other loads reuse the previous set. The
                ' codec list, the volume labels and every feature check in LoadChannelValues read
                ' it, so it must be filled before they run.
                If (InitDevice) Then

                    Dim TypeList As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroups( _
                        New List(Of FeatureGroups) From {
                            FeatureGroups.GlobalVals,
                            FeatureGroups.Codecs,
                            FeatureGroups.LineSupervision,
                            FeatureGroups.Security,
                            FeatureGroups.HuntGroups,
                            FeatureGroups.CallStatus,
                            FeatureGroups.SIPStandard,
                            FeatureGroups.VPH,
                            FeatureGroups.VolumeOffset})

                    If (Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, TypeList, False)) Then
                        OK = False
                    End If

                    If (Not SetupCardList(D)) Then
                        OK = False
                    End If

                    Dim CodecList As List(Of Codecs) = DEVINFO(m_DevType).GetSupportedCodecs(m_FeatSet, BoxVersion)

                    If (Not FillCodecList(CodecList)) Then
                        OK = False
                    End If

                    txtDesc.MaxLength = DEVINFO(m_DevType).ChannelDescLen

                    If (Not FillNumRings()) Then
                        OK = False
                    End If

                    If (Not FillRingTone()) Then
                        OK = False
                    End If

                    If (Not InitVolumeLabels(m_DevType, m_FeatSet, BoxVersion)) Then
                        OK = False
                    End If

                End If

                ' m_RefreshAutoDest lets a load rebuild the auto destination lookup without a full
                ' device init.
                If (InitDevice Or m_RefreshAutoDest) Then

                    'This call initializes the auto destination lookup list which can change with the expanders.
                    If (Not SetupAutoDestLookup(D.DevType)) Then
                        OK = False
                    End If

                End If

                ' The tabs, main control states and navigation buttons depend on the active card,
                ' so they are rebuilt on either a device init or a card init.
                If (InitDevice Or InitCard) Then

                    If (Not SetupTabsForActiveCard()) Then
                        OK = False
                    End If

                    If (Not SetMainControlStates(D, m_FeatSet)) Then
                        OK = False
                    End If

                    If (Not SetNavButtonStates()) Then
                        OK = False
                    End If

                End If


                ' SetCurrentChannel runs before InitForChannel, and InitForChannel before
                ' LoadChannelValues. LoadChannelValues receives C, I, P and H as InitForChannel
                ' leaves them, and False makes the dial code come from the record.
                If (Not SetCurrentChannel()) Then
                    OK = False
                End If

                If (Not InitForChannel(D, C, I, P, H)) Then
                    OK = False
                End If

                If (Not SetupModeControls(D, m_FeatSet)) Then
                    OK = False
                End If

                If (Not LoadChannelValues(False, D, C, I, P, H)) Then
                    OK = False
                End If


            Else
                OK = False
                HideAllControls()
            End If


            LoadData = OK

        Catch ex As Exception

            Trace.WriteLine(ex.ToString())
            LoadData = False

        Finally

            ' Records the MAC number just loaded and clears the pending card and port selection to
            ' -1 and 0. The form is then marked unchanged, because loading is not an edit.
            m_LastMacNum = m_MacNum

            m_InitCardNum = -1
            m_InitPortNum = 0
            SetChangedState(False)

            m_IgnoreClicks = SaveIgnore
            Me.Cursor = Cursors.Default

        End Try

    End Function

    ''' <summary>
    ''' Fills the VPH pass code and the key and timeout combos from a phone record, using a default
    ''' record when Rec is Nothing. A value not found in its combo leaves nothing selected; the
    ''' start key first tries the blank entry. The method returns False only on an exception.
    ''' </summary>
    Private Function LoadVPHFields(ByVal Rec As dbVoipPhone, ByVal DevType As Int32) As Boolean

        Try

            LoadVPHFields = True

            If Rec Is Nothing Then
                Rec = New dbVoipPhone
                InitDefaults(Rec, DevType)
                Rec.MacNum = m_MacNum
            End If

            txtPassCode.Text = Rec.PassCode

            If (Not SelectStrComboByValue(cboStartKey, Rec.StartKey)) Then
                If (Not SelectStrComboByValue(cboStartKey, "")) Then
                    cboStartKey.SelectedIndex = -1
                End If
            End If

            If (Not SelectComboValue(cboFirstKeyTimeout, Rec.FirstKeyTimeout)) Then
                cboFirstKeyTimeout.SelectedIndex = -1
            End If

            If (Not SelectComboValue(cboInterKeyTimeout, Rec.InterKeyTimeout)) Then
                cboInterKeyTimeout.SelectedIndex = -1
            End If

            If (Not SelectStrComboByValue(cboRelayKey, Rec.RelayKey)) Then
                cboRelayKey.SelectedIndex = -1
            End If

            If (Not SelectStrComboByValue(cboRelayActivate, Rec.RelayActivate)) Then
                cboRelayActivate.SelectedIndex = -1
            End If

            If (Not SelectStrComboByValue(cboRelayDeactivate, Rec.RelayDeactivate)) Then
                cboRelayDeactivate.SelectedIndex = -1
            End If

            If (Not SelectStrComboByValue(cboSwitchKey, Rec.SwitchKey)) Then
                cboSwitchKey.SelectedIndex = -1
            End If

            If (Not SelectStrComboByValue(cboSwitchActivate, Rec.SwitchActivate)) Then
                cboSwitchActivate.SelectedIndex = -1
            End If

            If (Not SelectStrComboByValue(cboSwitchDeactivate, Rec.SwitchDeactivate)) Then
                cboSwitchDeactivate.SelectedIndex = -1
            End If

        Catch ex As Exception

            LoadVPHFields = False
            Trace.WriteLine(ex.ToString())

        End Try


    End Function

    ''' <summary>
    ''' Switches the current channel between one-way and line-level modes by writing flags in one
    ''' database transaction, then refreshes the main form. It returns False when nothing can be
    ''' switched, the user cancels the warning, or any write fails. MsgShown is set True only when
    ''' the user cancelled the warning.
    ''' </summary>
    Private Function PerformModeSwitch(ByVal ChannelMode As ChannelModes, ByRef MsgShown As Boolean) As Boolean

        Dim TransName As String = ""

        Dim ModeIsBest As Boolean
        Dim ModeIsSend As Boolean
        Dim OneWayGlobally As Boolean
        Dim OneWayToggle As Boolean
        Dim LineOutToggle As Boolean

        Dim BoxDevType As Int32
        Dim BoxVsn As Version

        Dim D As dbBox = Nothing

        Dim ShowedMsg As Boolean = False

        Try

            PerformModeSwitch = True

            MsgShown = False

            Me.Cursor = Cursors.WaitCursor

            ' Other ChannelModes values make both flags False, so the writes below store "not
            ' one-way" and "not line level".
            ModeIsBest = (ChannelMode = ChannelModes.OneWay)
            ModeIsSend = (ChannelMode = ChannelModes.LineLevel)

            ' No switch is attempted without a valid selected channel or for a page-only channel.
            If ((Not HaveValidChannel()) Or m_PageOnlyChannel) Then
                PerformModeSwitch = False
            Else

                If (Not dbAccess.Boxes_GetItem(D, m_MacNum)) Then
                    PerformModeSwitch = False
                Else

                    'We know we have a channel selected if we get here!
                    BoxDevType = D.DevType
                    BoxVsn = D.GetVersion()

                    OneWayGlobally = DEVINFO(BoxDevType).OneWayGlobal
                    OneWayToggle = DEVINFO(BoxDevType).AllowOneWayToggle(BoxVsn)
                    LineOutToggle = DEVINFO(BoxDevType).AllowLineOutToggle(m_FeatSet, BoxVsn)

                    'If nothing can be switched!
                    If ((Not OneWayToggle) And (Not LineOutToggle)) Then
                        PerformModeSwitch = False
                    Else

                        ' The warning appears only when going from one-way to line level on a
                        ' device that allows the line-out toggle. The wait cursor is cleared
                        ' before the dialog is shown. Confirming sets ShowedMsg, which later
                        ' lowers the stored volumes.
                        If (LineOutToggle) Then

                            If (ChannelMode = ChannelModes.LineLevel) Then
                                If (m_ChannelMode = ChannelModes.OneWay) Then

                                    Me.Cursor = Cursors.Default

                                    'If we are going from transmit to line out then inform user of possible equipment damage!
                                    If (MsgBox("Warning!  Equipment damage may result from modifying this setting!  Please verify connected equipment type before continuing!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "Warning") = MsgBoxResult.Ok) Then
                                        ShowedMsg = True
                                    Else
                                        PerformModeSwitch = False
                                        MsgShown = True
                                    End If

                                End If
                            End If

                        End If

                        If (PerformModeSwitch) Then

                            Dim AnythingChanged As Boolean
                            Dim OneChanged As Boolean

                            Me.Cursor = Cursors.WaitCursor

                            ' Every write below shares this transaction, so a failure part way
                            ' through rolls back all the flags together.
                            If (Not dbAccess.Transaction_Begin(TransName)) Then
                                PerformModeSwitch = False
                            Else

                                AnythingChanged = False

                                ' The one-way flag is written when the device allows the toggle,
                                ' or when the target mode is not one-way.
                                If (OneWayToggle Or Not ModeIsBest) Then

                                    If (PerformModeSwitch) Then

                                        ' On a globally one-way device the flag is written through
                                        ' the overload without a channel number, and the box-level
                                        ' one-way setting is written too. Otherwise only
                                        ' m_ChannelNum is written.
                                        If (OneWayGlobally) Then

                                            If (Not dbAccess.Channels_SetOneWayFlag(m_MacNum, ModeIsBest, OneChanged)) Then
                                                PerformModeSwitch = False
                                            ElseIf (OneChanged) Then
                                                AnythingChanged = True
                                            End If

                                        Else

                                            If (Not dbAccess.Channels_SetOneWayFlag(m_MacNum, m_ChannelNum, ModeIsBest, OneChanged)) Then
                                                PerformModeSwitch = False
                                            ElseIf (OneChanged) Then
                                                AnythingChanged = True
                                            End If

                                        End If

                                    End If

                                    If (PerformModeSwitch) Then

                                        If (OneWayGlobally) Then

                                            If (Not dbAccess.Boxes_SetOneWayGlobal(m_MacNum, ModeIsBest, OneChanged)) Then
                                                PerformModeSwitch = False
                                            ElseIf (OneChanged) Then
                                                AnythingChanged = True
                                            End If

                                        End If

                                    End If

                                End If

                                If (LineOutToggle) Then

                                    If (PerformModeSwitch) Then

                                        If (Not dbAccess.Channels_SetLineOutFlag(m_MacNum, m_ChannelNum, ModeIsSend, OneChanged)) Then
                                            PerformModeSwitch = False
                                        ElseIf (OneChanged) Then
                                            AnythingChanged = True
                                        End If

                                    End If

                                    If (PerformModeSwitch) Then

                                        ' After a confirmed switch from one-way to line level, the
                                        ' transmit and page volumes are stored as
                                        ' REDUCED_TB_VOLUME. This always counts as a change.
                                        If (ShowedMsg) Then

                                            Dim TempVolList As New Dictionary(Of VolumeTypes, Int32)

                                            TempVolList.Add(VolumeTypes.XmtVol, REDUCED_TB_VOLUME)
                                            TempVolList.Add(VolumeTypes.PageVol, REDUCED_TB_VOLUME)

                                            If (Not dbAccess.Channels_SetVolumes(MacNum, m_ChannelNum, TempVolList)) Then
                                                PerformModeSwitch = False
                                            Else
                                                AnythingChanged = True
                                            End If

                                        End If

                                    End If

                                End If

                                ' The box is marked as needing an update only when some write
                                ' reported a change.
                                If (PerformModeSwitch) Then
                                    If (AnythingChanged) Then

                                        If (Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
                                            PerformModeSwitch = False
                                        End If
                                    End If
                                End If

                                ' m_ChannelMode is updated only after the commit succeeds, so the
                                ' form's mode follows the database.
                                If (Not PerformModeSwitch) Then
                                    dbAccess.Transaction_Rollback()
                                Else

                                    'Let's save the changes now!
                                    PerformModeSwitch = dbAccess.Transaction_Commit()

                                    If (PerformModeSwitch) Then

                                        m_ChannelMode = ChannelMode

                                        ' A globally one-way change affects the whole box and gets
                                        ' the full refresh. A per-channel change marks the box for
                                        ' update on the main form when something changed, then
                                        ' does the lighter refresh.
                                        If (OneWayGlobally) Then

                                            'Do a full refresh and also zones for this mode switch!
                                            frmMaine.DefInstance.RefreshDisplay(False, True, True, True)

                                        Else

                                            If (AnythingChanged) Then
                                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                            End If

                                            frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
            End If


        Catch ex As Exception

            ' An exception rolls back the named transaction and returns False; the Finally block
            ' restores the cursor in every case.
            PerformModeSwitch = False
            dbAccess.Transaction_Rollback(TransName)
            Trace.WriteLine(ex.ToString())

        Finally

            Me.Cursor = Cursors.Default

        End Try

    End Function

    ''' <summary>
    ''' Forwards to the two-argument overload with False, passing MsgShown through, and returns
    ''' False if that call throws.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Try

            SaveData = SaveData(False, MsgShown)

        Catch ex As Exception

            Trace.WriteLine(ex.ToString())
            SaveData = False

        End Try

    End Function

End Class
