' Loads one SIP channel's stored settings into this form and saves edits back through dbAccess.
' LoadData first resets every field to a default, then reads the channel, backup server, strobe,
' control and extension records in turn; its Finally block sets any combo not matched from stored
' data and refreshes dependent control states. m_IgnoreClicks is raised before the first control
' changes and lowered only at the very end, so it covers every change LoadData makes. SaveData
' picks its save path from m_LimitByMaxCall, which LoadData sets, so a load must come before a
' save.
#Const TRACE = True
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Nortavio.LogWriters
Imports Nortavio.Common

Partial Friend Class frmSIP
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when every read and selection succeeded; a failed step sets Ret to False
    ''' but loading goes on, so the form still shows whatever could be read. An exception in the
    ''' main body returns False, yet the Finally block still applies defaults and clears
    ''' m_IgnoreClicks.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        Dim Ret As Boolean
        Dim BusyMsgName As String
        Dim BusyIndex As Integer
        Dim ItemData As dbSIPChannel = Nothing
        Dim ExtData As dbSIPExtension = Nothing
        Dim ControlData As dbSIPControl = Nothing
        Dim StrobeData As dbStrobe = Nothing
        Dim GroupList As List(Of String) = Nothing
        Dim ServerList As List(Of dbSIPServer) = Nothing
        Dim Item As ListViewItem
        Dim PrimaryRow As DataGridViewRow = Nothing
        Dim Volume As Integer
        Dim CurGroup As String
        Dim CurGroupInt As Integer
        Dim ListInt As Integer
        Dim AnnounceVal As Integer
        ' Each of these flags stays True unless its combo was selected from stored data; the
        ' Finally block then selects a default for it, e.g. "#" for the relay tone or 1 for the
        ' play count.
        Dim RelayToneInit As Boolean
        Dim PlayCountInit As Boolean
        Dim StrobeGroupInit As Boolean
        Dim NightRingToneInit As Boolean
        Dim NightRingGroupInit As Boolean

        Try
            Ret = True
            m_IgnoreClicks = True

            ' combo boxes not selected from the stored data get their default values
            RelayToneInit = True
            PlayCountInit = True
            StrobeGroupInit = True
            NightRingToneInit = True
            NightRingGroupInit = True

            ' SetupControls runs only when the device itself is being initialized; reloading the
            ' same device keeps the control setup it already has.
            If InitDevice Then
                'load available enables and/or values for controls from the product information
                If Not SetupControls() Then Ret = False
            End If

            'clear order dependent fields
            ClearServerRows(False)
            txtPhoneNumber.Text = ""

            'clear the rest of the field without side effcts
            txtDesc.Text = ""
            txtAutoDest.Text = ""
            txtSecAutoDest.Text = ""
            txtUserName.Text = ""
            txtSecret.Text = ""
            txtRealm.Text = ""
            txtCIDName.Text = ""
            txtCIDNumber.Text = ""
            txtSIPPort.Text = ""
            ' Tag holds the port for the transport not shown in Text, so it is cleared too, or a
            ' value from the previously loaded channel could remain.
            txtSIPPort.Tag = ""
            txtRTPAltPort.Text = ""
            txtRTPAudioPort.Text = ""
            txtRTPVideoPort.Text = ""
            txtOutboundProxy.Text = ""
            txtOutboundPort.Text = ""
            txtOutboundPort.Tag = ""
            txtFwdBusy.Text = ""
            txtKeepAlive.Text = ""
            txtOptionsTimer.Text = ""
            txtPassCode.Text = ""

            chkAskGroup.Checked = False
            chkDNSSrv.Checked = False
            chkRegister.Checked = False
            chkVOXSilence.Checked = False
            chkStorePlay.Checked = False
            chkSendAudio.Checked = False

            cboAnnounce.SelectedIndex = 0

            chkNightRingBasic.Checked = False
            chkNightRingStation.Checked = False
            chkReqDialCode.Checked = False
            chkSRTP.Checked = False
            chkValidateCert.Checked = False
            ' Both pre-announce boxes default to checked, unlike the other check boxes, so a
            ' channel without stored extension data shows pre-announce on.
            chkPreAnnAdv.Checked = True
            chkPreAnnBasic.Checked = True

            cboIdleTimeout.Text = CStr(DEF_IDLE_TIMEOUT_NORM)
            cboCallTimer.Text = CStr(DEF_CALL_TIMER_NORM)

            cboRTPVideoPayload.Text = CStr(DEF_RTP_VIDEO_PAYLOAD)
            ' The call priority combo is selected by item value, not by index.
            modUtility.SelectComboByValue(cboCallPriority, 35)

            SelectEncryptMediaValue(False)

            SelectRingTimeout(0)

            If cboMaxCalls.Items.Count > 0 Then cboMaxCalls.SelectedIndex = 0
            If cboBusyMessage.Items.Count > 0 Then cboBusyMessage.SelectedIndex = 0

            ' Every VIP channel starts checked; loading later unchecks those whose bit is set in
            ' VIPChannels, so a checked item means its bit is clear.
            For Each Item In lstVIPChannels.Items
                If Not Item.Checked Then Item.Checked = True
            Next Item

            ' The last and current values stay empty unless the channel record is read
            ' successfully below.
            m_LastPhoneNum = ""
            m_LastDesc = ""
            m_CurrPhoneNum = ""
            m_CurrProxyAddr = ""
            m_CurrDescription = ""

            SetupMaxCallsCombo()

            If AllowMaxCalls() Then
                ' A nonzero stored max call limit puts the form in limited mode: only the
                ' alternate group box shows, copying is disabled, and SaveData later takes the
                ' SaveLimited path.
                m_LimitByMaxCall = (dbAccess.SIPExtensions_MaxCallLimits(m_MacNum, m_ChannelNum) <> 0)
            Else
                m_LimitByMaxCall = False
            End If

            GroupBoxAlt.Visible = m_LimitByMaxCall
            GroupBoxSIP.Visible = Not m_LimitByMaxCall

            cmdCopy.Enabled = Not m_LimitByMaxCall

            ' On a plain reload all groups are cleared; on device init the set of available groups
            ' is rebuilt instead.
            If Not InitDevice Then
                SetAllGroups(False)
            Else
                If Not SetAvailableGroups() Then Ret = False
            End If

            ' load main extension
            If Not dbAccess.SIPChannels_GetItem(ItemData, m_MacNum, m_ChannelNum) Then
                ' Without a channel record, the volumes are zeroed and the timeouts fall back to
                ' the device type's defaults when the type is known, otherwise to the constants
                ' set above.
                Ret = False

                Me.tbSIPRecVol.Value = 0
                Me.tbSIPXmtVol.Value = 0

                If DEVINFO.IsValidDevice(m_DevType) Then
                    cboIdleTimeout.Text = CStr(DEVINFO(m_DevType).DefaultIdleTimeout)
                    cboCallTimer.Text = CStr(DEVINFO(m_DevType).DefaultCallTimer)
                End If
            Else
                Me.txtPhoneNumber.Text = ItemData.PhoneNumber
                Me.txtDesc.Text = ItemData.Description

                Me.txtUserName.Text = ItemData.UserName
                Me.txtSecret.Text = ItemData.Secret

                Me.txtRealm.Text = ItemData.Realm
                Me.chkRegister.Checked = ItemData.RegisterProxy

                ' Text shows the port for the active transport and Tag keeps the other one, so
                ' both stored ports survive a transport switch; with TLS active, OutboundPortTLS
                ' is shown and OutboundPort is kept in Tag.
                If TlsTransportActive() Then
                    Me.txtOutboundPort.Text = CStr(ItemData.OutboundPortTLS)
                    Me.txtOutboundPort.Tag = ItemData.OutboundPort
                    Me.txtSIPPort.Text = CStr(ItemData.SIPPortTLS)
                    Me.txtSIPPort.Tag = ItemData.SIPPort
                Else
                    Me.txtOutboundPort.Text = CStr(ItemData.OutboundPort)
                    Me.txtOutboundPort.Tag = ItemData.OutboundPortTLS
                    Me.txtSIPPort.Text = CStr(ItemData.SIPPort)
                    Me.txtSIPPort.Tag = ItemData.SIPPortTLS
                End If

                ' The same RTP port fills both the alternate and the audio field, so it is correct
                ' whichever group box limited mode shows; SaveLimited reads only the alternate
                ' field.
                Me.txtRTPAltPort.Text = CStr(ItemData.RTPPort)
                Me.txtRTPAudioPort.Text = CStr(ItemData.RTPPort)
                Me.txtRTPVideoPort.Text = CStr(ItemData.RTPVideoPort)
                Me.cboIdleTimeout.Text = CStr(ItemData.IdleTimeout)
                Me.cboCallTimer.Text = CStr(ItemData.CallTimer)
                Me.cboRTPVideoPayload.Text = CStr(ItemData.RTPVideoPayload)
                Me.txtKeepAlive.Text = CStr(ItemData.KeepAliveTimer)
                Me.txtOptionsTimer.Text = CStr(ItemData.OptionsTimer)

                Me.chkValidateCert.Checked = ItemData.ValidateCert

                ' An address that IsDefinedAddress rejects leaves the field empty instead of
                ' showing the stored value.
                If DeviceSupport.IsDefinedAddress(ItemData.OutboundProxy) Then Me.txtOutboundProxy.Text = ItemData.OutboundProxy

                If m_HasBackups Then Me.chkDNSSrv.Checked = ItemData.DNSSrv
                If m_HasSRTP Then
                    Me.chkSRTP.Checked = ItemData.SRTP
                    ' Encrypt media is selected only when the device has SRTP; otherwise the False
                    ' default chosen above stays.
                    If Not SelectEncryptMediaValue(ItemData.EncryptMedia) Then Ret = False
                End If

                ' AndAlso means SelectRingTimeout runs only when the device supports a ring
                ' timeout.
                If m_HasRingTimeout AndAlso Not SelectRingTimeout(ItemData.RingTimeout) Then Ret = False

                If Not m_HasRecVol Then
                    Me.tbSIPRecVol.Value = 0
                Else
                    Volume = ItemData.SIPRecVol
                    ' Setting a TrackBar value outside Minimum..Maximum would throw, so an
                    ' out-of-range stored volume shows as 0; with a range of -10..10, a stored 15
                    ' shows 0.
                    If (Volume >= Me.tbSIPRecVol.Minimum) And (Volume <= Me.tbSIPRecVol.Maximum) Then
                        Me.tbSIPRecVol.Value = Volume
                    Else
                        Me.tbSIPRecVol.Value = 0
                    End If
                End If

                If Not m_HasXmtVol Then
                    Me.tbSIPXmtVol.Value = 0
                Else
                    Volume = ItemData.SIPXmtVol
                    If (Volume >= Me.tbSIPXmtVol.Minimum) And (Volume <= Me.tbSIPXmtVol.Maximum) Then
                        Me.tbSIPXmtVol.Value = Volume
                    Else
                        Me.tbSIPXmtVol.Value = 0
                    End If
                End If

                ' A stored busy message that matches no item is added as a "value - ( Unknown )"
                ' entry and selected, and its index is kept in m_MissingBusyIndex; a previous
                ' placeholder is removed first, except when the match is that placeholder itself.
                ' For example, a stored "Msg9" with no matching item adds and selects "Msg9 - (
                ' Unknown )".
                If Not m_HasBusyVals Then
                    RemoveMissingBusyMessage()
                Else
                    If modUtility.SelectStrComboByValue(Me.cboBusyMessage, ItemData.BusyMessage, BusyIndex) Then
                        If (BusyIndex >= 0) AndAlso (BusyIndex <> m_MissingBusyIndex) Then
                            RemoveMissingBusyMessage()
                        End If
                    Else
                        RemoveMissingBusyMessage()
                        BusyMsgName = String.Format("{0} - ( Unknown )", ItemData.BusyMessage)
                        m_MissingBusyIndex = Me.cboBusyMessage.Items.Add(New clsItemForStrList(ItemData.BusyMessage, BusyMsgName))
                        Me.cboBusyMessage.SelectedIndex = m_MissingBusyIndex
                    End If
                End If

                ' use first row in server table for main connection details
                PrimaryRow = GetPrimaryServerRow()
                ' The primary server row gets the same port swap as the outbound port: the active
                ' transport's port in colPort and the other in colAlt.
                If PrimaryRow IsNot Nothing Then
                    If TlsTransportActive() Then
                        PrimaryRow.Cells(colPort.Index).Value = ItemData.ProxyPortTLS
                        PrimaryRow.Cells(colAlt.Index).Value = ItemData.ProxyPort
                    Else
                        PrimaryRow.Cells(colPort.Index).Value = ItemData.ProxyPort
                        PrimaryRow.Cells(colAlt.Index).Value = ItemData.ProxyPortTLS
                    End If

                    If DeviceSupport.IsDefinedAddress(ItemData.ProxyAddress) Then
                        PrimaryRow.Cells(colServer.Index).Value = ItemData.ProxyAddress
                    End If
                End If

                ' Caller ID, auto destinations, relay tone, dial code and VIP channels are loaded
                ' only in basic (non-advanced) mode.
                If Not m_HasAdvanced Then
                    Me.chkVOXSilence.Checked = ItemData.VOXSilence

                    If AllowCallerID() Then
                        Me.txtCIDName.Text = ItemData.CIDName
                        Me.txtCIDNumber.Text = ItemData.CIDNumber
                    End If

                    If m_HasAutoDest Then
                        Me.txtAutoDest.Text = ItemData.AutoDestination
                    End If

                    If UseSecAutoDest() Then
                        Me.txtSecAutoDest.Text = ItemData.SecAutoDestination
                    End If

                    If m_HasRelayTone Then
                        If modUtility.SelectStrComboByValue(Me.cboRelayTone, ItemData.RelayTone) Then RelayToneInit = False
                    End If

                    If AllowTrunkDialCode() Then
                        Me.chkReqDialCode.Checked = ItemData.ReqDialCode
                    End If

                    If AllowVIPChannels() Then
                        ' mark all channel items for those in the data
                        For Each Item In Me.lstVIPChannels.Items
                            Try
                                ' A non-numeric item text makes CInt throw; the inner Catch marks
                                ' the load as failed and moves on to the next item.
                                CurGroupInt = CInt(Item.Text)
                                ' Channel n maps to bit n-1 of VIPChannels, for n from 1 to 31;
                                ' item "3" gives ListInt 4, and if that bit is set the item is
                                ' unchecked.
                                If (CurGroupInt > 0) And (CurGroupInt < 32) Then
                                    ListInt = CInt(2 ^ (CurGroupInt - 1))
                                    If (ItemData.VIPChannels And ListInt) > 0 Then
                                        Item.Checked = False
                                    End If
                                End If
                            Catch ex As Exception
                                Ret = False
                                Trace.WriteLine(ex.ToString)
                            End Try
                        Next Item
                    End If
                End If

                ' The last and current values are recorded only after a successful read, giving
                ' later code stored values to compare edits against.
                m_LastPhoneNum = ItemData.PhoneNumber

                m_LastDesc = ItemData.Description

                m_CurrPhoneNum = ItemData.PhoneNumber
                m_CurrProxyAddr = ItemData.ProxyAddress
                m_CurrDescription = ItemData.Description
            End If

            ' load other servers
            If m_HasBackups Then
                ' A failed read fails the load, while an empty or missing list simply leaves the
                ' server rows as cleared.
                If Not dbAccess.SIPServers_GetServers(m_MacNum, m_ChannelNum, ServerList) Then
                    Ret = False
                ElseIf (ServerList IsNot Nothing) AndAlso (ServerList.Count > 0) Then
                    ListInt = 0
                    For Each Row As DataGridViewRow In dgServers.Rows
                        ' Only rows whose Tag does not mark them as set up are filled, in grid
                        ' order from consecutive list entries; extra rows are left alone and extra
                        ' list entries are ignored.
                        If CBool(Not Row.Tag) Then
                            ' when row has not been initialzed
                            If ListInt < ServerList.Count Then
                                Row.Cells(colServer.Index).Value = ServerList(ListInt).ServerAddress
                                If TlsTransportActive() Then
                                    Row.Cells(colPort.Index).Value = ServerList(ListInt).ServerPortTLS
                                    Row.Cells(colAlt.Index).Value = ServerList(ListInt).ServerPort
                                Else
                                    Row.Cells(colPort.Index).Value = ServerList(ListInt).ServerPort
                                    Row.Cells(colAlt.Index).Value = ServerList(ListInt).ServerPortTLS
                                End If
                                ListInt += 1
                            End If
                        End If
                    Next Row
                End If
            End If

            If m_HasStrobeVals Then
                ' Strobe data is read per device (MAC only), not per channel.
                If Not dbAccess.Strobe_GetItem(m_MacNum, StrobeData) Then
                    Ret = False
                Else
                    chkSendAudio.Checked = StrobeData.SendAudio
                    If modUtility.SelectStrComboByValue(cboStrobeGroup, StrobeData.StrobeGroup) Then StrobeGroupInit = False
                End If
            End If

            ' load control fields when needed
            If m_HasControl Then
                If Not dbAccess.SIPControl_GetItem(ControlData, m_MacNum, m_ChannelNum) Then
                    Ret = False
                    ' ControlData is reset to Nothing on a failed read, so LoadControlFields still
                    ' runs, receiving Nothing.
                    ControlData = Nothing
                End If

                If Not LoadControlFields(ControlData) Then
                    Ret = False
                End If
            End If

            ' load extension information
            If m_UseSIPTrunk And m_HasAdvanced Then
                ' works with a trunk and allows multiple extensions
                If Not FillExtensions() Then Ret = False
            Else
                ' In this path only extension 1 is read; a trunk channel in advanced mode loads
                ' all its extensions through FillExtensions instead.
                If Not dbAccess.SIPExtensions_GetItem(ExtData, m_MacNum, m_ChannelNum, 1) Then
                    Ret = False
                    ' The night ring offset is zeroed here because the Finally block refreshes its
                    ' label from the TrackBar value.
                    Me.tbNightRingOffset.Value = 0
                Else
                    Me.txtFwdBusy.Text = ExtData.FwdBusy

                    If AllowMaxCalls() Then
                        modUtility.SelectComboValue(Me.cboMaxCalls, ExtData.MaxCalls)
                    End If

                    If Not m_HasAdvanced Then
                        If m_HasPreAnnBasic Then
                            Me.chkPreAnnBasic.Checked = ExtData.PreAnnounce
                        End If

                        If AllowCallPriority() Then
                            modUtility.SelectComboByValue(Me.cboCallPriority, ExtData.CallPriority)
                        End If

                        If AllowNightRingBasic() Then
                            Me.chkNightRingBasic.Checked = ExtData.NightRing

                            If AllowNightRingGroup() Then
                                If modUtility.SelectStrComboByValue(Me.cboNightRingGroup, ExtData.NightRingGroup) Then
                                    NightRingGroupInit = False
                                End If
                            End If
                        End If

                        If AllowNightRingTone() Then
                            If modUtility.SelectComboByValue(Me.cboNightRingTone, ExtData.NightRingTone) Then
                                NightRingToneInit = False
                            End If
                        End If

                        ' Same range guard as the volumes: a stored offset outside the TrackBar
                        ' range shows as 0.
                        If Not AllowNightRingOffset() Then
                            Me.tbNightRingOffset.Value = 0
                        Else
                            Volume = ExtData.NightRingOffset
                            If (Volume >= Me.tbNightRingOffset.Minimum) And (Volume <= Me.tbNightRingOffset.Maximum) Then
                                Me.tbNightRingOffset.Value = Volume
                            Else
                                Me.tbNightRingOffset.Value = 0
                            End If
                        End If
                    Else
                        ' The stored AskGroup value is shown when the device supports it, or when
                        ' it is True, so an enabled stored setting is never hidden as unchecked.
                        If (m_HasAskGroup) Or (ExtData.AskGroup) Then
                            Me.chkAskGroup.Checked = ExtData.AskGroup
                        End If

                        ' With night ring on, pre-announce is forced checked and store/play and
                        ' play count are not read, so the play count falls back to 1 in the
                        ' Finally block.
                        If ExtData.NightRing Then
                            Me.chkNightRingStation.Checked = True
                            Me.chkPreAnnAdv.Checked = True
                        Else
                            Me.chkNightRingStation.Checked = False
                            Me.chkPreAnnAdv.Checked = ExtData.PreAnnounce
                            Me.chkStorePlay.Checked = ExtData.StorePlay
                            If modUtility.SelectComboValue(Me.cboPlayCount, ExtData.PlayCount) Then
                                PlayCountInit = False
                            End If
                        End If

                        AnnounceVal = ExtData.AnnounceValue(False)
                        modUtility.SelectComboByValue(Me.cboAnnounce, AnnounceVal)
                    End If
                End If

                ' Being inside the non-trunk branch, audio groups load only for advanced mode
                ' without a trunk, and only when the group list has items; group names the tracker
                ' does not know are skipped.
                If m_HasAdvanced Then
                    ' auido groups are only loaded and tracked in the advanced mode
                    If lvGroups.Items.Count > 0 Then
                        If Not dbAccess.SIPAudioGroups_GetGroups(m_MacNum, m_ChannelNum, 1, GroupList) _
                                        Then
                            Ret = False
                        ElseIf (GroupList IsNot Nothing) AndAlso (GroupList.Count > 0) Then
                            For Each CurGroup In GroupList
                                Item = m_GroupsTracker.GetItem(CurGroup)
                                If Item IsNot Nothing Then Item.Checked = True
                            Next CurGroup
                        End If
                    End If
                End If
            End If

            LoadData = Ret
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False
        Finally
            Try
                ' Everything below runs even after an exception, so labels, defaults and dependent
                ' control states always match what was loaded.
                m_LastMacNum = m_MacNum

                SetVolumeLabel(Me.tbSIPRecVol, Me.lblSIPRecValue)
                SetVolumeLabel(Me.tbSIPXmtVol, Me.lblSIPXmtValue)
                SetVolumeLabel(Me.tbNightRingOffset, Me.lblNightRingOffsetValue)

                ' Play count defaults to 1, relay tone to "#", strobe and night ring groups to the
                ' "" item and night ring tone to the item with value 0.
                If PlayCountInit Then
                    modUtility.SelectComboValue(Me.cboPlayCount, 1)
                End If

                If RelayToneInit Then modUtility.SelectStrComboByValue(Me.cboRelayTone, "#")
                If StrobeGroupInit Then modUtility.SelectStrComboByValue(Me.cboStrobeGroup, "")
                If NightRingGroupInit Then modUtility.SelectStrComboByValue(Me.cboNightRingGroup, "")
                If NightRingToneInit Then modUtility.SelectComboByValue(Me.cboNightRingTone, 0)

                ' update enable status for the ask group options
                If m_HasAskGroup Or chkAskGroup.Checked = True Then
                    SetupForAskGroup(True)
                Else
                    SetupForAskGroup(False)
                End If

                Call SetupForTransport()

                SetGroupListState()
                SetNightRingBasicState()
                SetNightRingStationState()
                SetStorePlayState()
                SetAvailableServerOptions()
                SetEncryptMediaState()

                ' The form is marked unchanged only after all fields are set, so the values filled
                ' in by the load do not count as edits.
                SetChangedState(False)

                dgServers.ClearSelection()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                ' Lowered in an inner Finally, so the flag is cleared even if refreshing the
                ' states throws.
                m_IgnoreClicks = False
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Removes the "( Unknown )" busy message entry added by LoadData, if any, and resets
    ''' m_MissingBusyIndex to -1; the bounds check makes a second call, or an index no longer in
    ''' range, do nothing.
    ''' </summary>
    Private Function RemoveMissingBusyMessage() As Boolean
        Try
            RemoveMissingBusyMessage = True

            If (m_MissingBusyIndex >= 0) AndAlso (m_MissingBusyIndex < cboBusyMessage.Items.Count) Then
                cboBusyMessage.Items.RemoveAt(m_MissingBusyIndex)
                m_MissingBusyIndex = -1
            End If
        Catch ex As Exception
            RemoveMissingBusyMessage = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Calls SaveData with parameters to check form changes for validity in any mode.
    ''' </summary>
    ''' <returns>true when no errors occur </returns>
    ''' <remarks></remarks>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Try
            ' Passes False for FromApplyButton, so the save is checked as if it did not come from
            ' the apply button.
            SaveData = SaveData(False, MsgShown)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SaveData = False
        End Try
    End Function

    ''' <summary>
    ''' Saves the form changes, using the limited field set when the channel is limited by max calls
    ''' and the main field set otherwise.
    ''' </summary>
    ''' <param name="FromApplyButton">True when the apply button click blocke any form movement</param>
    ''' <returns>true when no errors occur </returns>
    Public Function SaveData(ByVal FromApplyButton As Boolean, ByRef MsgShown As Boolean) As Boolean
        Try
            SaveData = True
            MsgShown = False

            ' m_LimitByMaxCall comes from the last LoadData, so the save path matches the group
            ' box the user was shown.
            If m_LimitByMaxCall Then
                If Not SaveLimited(FromApplyButton, MsgShown) Then SaveData = False
            Else
                If Not SaveMain(FromApplyButton, MsgShown) Then SaveData = False
            End If
        Catch ex As Exception
            SaveData = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing and returns True when no change is recorded; otherwise it checks the fields,
    ''' then writes only the alternate RTP port and the device update flag in one transaction.
    ''' </summary>
    Private Function SaveLimited(ByVal FromApplyButton As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim Ret As Boolean
        Dim AltPort As Integer
        Dim TranCount As String = ""

        Try
            Ret = True
            MsgShown = False

            If m_InfoChanged Then
                ' A failed check skips all writes; MsgShown comes back from VerifyLimited so
                ' callers can tell whether the user already saw a message.
                If Not VerifyLimited(FromApplyButton, MsgShown) Then
                    Ret = False
                Else
                    Me.Cursor = Cursors.WaitCursor

                    ' Val reads leading digits and ignores the rest, so "5004x" gives 5004 and ""
                    ' gives 0.
                    AltPort = CInt(Val(txtRTPAltPort.Text))

                    ' TranCount is filled by Transaction_Begin and passed back when rolling back
                    ' after an exception.
                    If Not dbAccess.Transaction_Begin(TranCount) Then
                        Ret = False
                    Else
                        If Ret AndAlso Not dbAccess.SIPChannels_SetRTPPort(m_MacNum, m_ChannelNum, AltPort) Then Ret = False
                        ' only if database updated without errors, do the slower frmMain device updates 
                        If Ret AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Ret = False

                        If Not Ret Then
                            dbAccess.Transaction_Rollback()
                        Else
                            ' The commit result becomes the return value; the main form is told
                            ' about the update, and the form marked unchanged, only after the
                            ' commit succeeds.
                            Ret = dbAccess.Transaction_Commit()
                            If Ret Then
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                SetChangedState(False)
                            End If
                        End If
                    End If
                End If
            End If

            SaveLimited = Ret
        Catch ex As Exception
            SaveLimited = False
            ' Any exception after Transaction_Begin rolls back the open transaction so that no
            ' partial write is kept.
            dbAccess.Transaction_Rollback(TranCount)
            Trace.WriteLine(ex.ToString)
        Finally
            ' The cursor is restored on every path, including early failures and exceptions.
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
