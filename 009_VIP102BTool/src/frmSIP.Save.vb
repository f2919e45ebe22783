' Saves the SIP channel settings edited on this form and fills the group lists the form uses.
' SaveMain checks the entries, then copies the control values into channel, backup server, strobe,
' control, extension and audio group objects, and writes them all inside one database transaction
' that is committed only if every write succeeds. The m_Has and Allow checks decide which controls
' are read and which fields fall back to defaults. SetAvailableGroups must fill lvGroups and the
' strobe and night ring combos before a save, because SaveMain reads each group ID back from the
' item Name or the combo ItemVal. The remaining helpers load single values into controls and
' bulk-check the group list.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmSIP
    Inherits Form

    ''' <summary>
    ''' Returns True when nothing has changed or when everything was committed, and False when
    ''' verification or any write fails; MsgShown is reset here and passed on to VerifyMain.
    ''' </summary>
    Private Function SaveMain(ByVal FromApplyButton As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim tmpSaveMain As Boolean
        Dim TransOK As Boolean
        Dim Transact As String = ""
        Dim UpdateFlag As Boolean
        Dim HostType As IPHOST_TYPE
        Try
            Dim ControlValid As Boolean
            Dim ServerVals As ServerVals
            Dim AudioGroups As List(Of dbSIPAudioGroup) = Nothing
            Dim NetServers As List(Of dbSIPServer) = Nothing
            Dim GroupID As String
            Dim ServerRow As DataGridViewRow = Nothing
            Dim ServerInfo As dbSIPServer = Nothing
            Dim VIPChannel As dbSIPChannel = Nothing
            Dim SIPExtension As dbSIPExtension = Nothing
            Dim SIPControl As dbSIPControl = Nothing
            Dim NewVIPChnl As dbSIPChannel = Nothing
            Dim StrobeInfo As dbStrobe = Nothing
            Dim GroupInfo As dbSIPAudioGroup = Nothing
            Dim PhoneList As List(Of String) = Nothing
            Dim GroupsSaved As HashSet(Of String) = Nothing
            Dim ServersSaved As HashSet(Of String) = Nothing
            Dim ServerNum As Integer
            Dim Listitem As ListViewItem
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim ServerKey As String = ""
            Dim ServerAddress As String = ""
            ' These defaults are used only when there are no backups, or for building the primary
            ' key when the proxy address is undefined.
            Dim ServerPort As Integer = 5060
            Dim ServerPort2 As Integer = 5061

            TransOK = True
            MsgShown = False
            ' Commits any cell still being edited in the server grid, so GetServerRowValues reads
            ' the typed value and not the old one.
            dgServers.EndEdit()
            If m_InfoChanged Then
                ' Runs the same handlers that fire when these boxes lose focus, so their
                ' processing is applied even if the user clicks Save while the focus is still in a
                ' box.
                Call txtDesc_LostFocus(Me, New EventArgs)
                Call txtPhoneNumber_LostFocus(Me, New EventArgs)

                ' SIPControl is passed to VerifyMain, which is the only place here that can give
                ' it a value; it is needed later when m_HasControl is set.
                ControlValid = VerifyMain(FromApplyButton, MsgShown, SIPControl)
                If Not ControlValid Then
                    TransOK = False
                Else
                    ' The primary server values give the proxy address and both transport ports;
                    ' Nothing aborts the save before any object is built or the cursor changes.
                    ServerVals = GetPrimaryServerVals()
                    If ServerVals Is Nothing Then
                        TransOK = False
                    Else
                        Cursor = Cursors.WaitCursor

                        ' Create hash set and lists.
                        GroupsSaved = New HashSet(Of String)
                        AudioGroups = New List(Of dbSIPAudioGroup)
                        NetServers = New List(Of dbSIPServer)

                        ' Create data access object classes and initialize with defaults.
                        VIPChannel = New dbSIPChannel
                        ' Loads device defaults first, so any field not set below (an invalid Tag
                        ' port, caller ID in advanced mode, and so on) keeps its default value.
                        Call InitDefaults(VIPChannel, m_DevType, m_ChannelNum)
                        VIPChannel.MacNum = m_MacNum
                        VIPChannel.Channel = m_ChannelNum

                        ' Load class with user entered values.
                        VIPChannel.UserName = FixStringForTool(txtUserName.Text)
                        VIPChannel.Secret = txtSecret.Text
                        VIPChannel.RTPPort = CInt(Val(txtRTPAudioPort.Text))
                        ' The SIP port box shows the port for the active transport, and its Tag
                        ' holds the port for the other one. With TLS, the box value goes to
                        ' SIPPortTLS and a valid Tag goes to SIPPort; without TLS it is the other
                        ' way round. An invalid Tag leaves the default in place.
                        If TlsTransportActive() Then
                            VIPChannel.SIPPortTLS = CInt(Val(txtSIPPort.Text))
                            If ValidPort(CStr(txtSIPPort.Tag)) Then VIPChannel.SIPPort = CInt(Val(txtSIPPort.Tag))
                        Else
                            VIPChannel.SIPPort = CInt(Val(txtSIPPort.Text))
                            If ValidPort(CStr(txtSIPPort.Tag)) Then VIPChannel.SIPPortTLS = CInt(Val(txtSIPPort.Tag))
                        End If
                        If m_UseSIPTrunk Then
                            ' In trunk mode the channel carries no phone number or description, so
                            ' both are stored blank.
                            VIPChannel.PhoneNumber = ""
                            VIPChannel.Description = ""
                        Else
                            VIPChannel.PhoneNumber = txtPhoneNumber.Text
                            VIPChannel.Description = FixStringForTool(txtDesc.Text)
                        End If
                        If m_HasVideo Then
                            VIPChannel.RTPVideoPort = CInt(Val(txtRTPVideoPort.Text))
                            VIPChannel.RTPVideoPayload = AdjustRTPVideoPayload(CInt(Val(cboRTPVideoPayload.Text)))
                        Else
                            ' Without video the stored video port is the per-channel device value,
                            ' so the record is still complete.
                            VIPChannel.RTPVideoPort = DeviceInfo.GetRTPVideoPort(m_ChannelNum)
                            VIPChannel.RTPVideoPayload = DEF_RTP_VIDEO_PAYLOAD
                        End If
                        If DeviceSupport.IsDefinedAddress(ServerVals.ServerAddress) Then
                            VIPChannel.ProxyAddress = ServerVals.ServerAddress
                            If TlsTransportActive() Then
                                VIPChannel.ProxyPort = ServerVals.AltPort
                                VIPChannel.ProxyPortTLS = ServerVals.ServerPort
                            Else
                                VIPChannel.ProxyPort = ServerVals.ServerPort
                                VIPChannel.ProxyPortTLS = ServerVals.AltPort
                            End If
                            VIPChannel.RegisterProxy = chkRegister.Checked
                            If m_HasBackups Then
                                VIPChannel.DNSSrv = chkDNSSrv.Checked
                            Else
                                VIPChannel.DNSSrv = False
                            End If
                        Else
                            VIPChannel.ProxyAddress = "0.0.0.0"
                            VIPChannel.ProxyPort = 5060
                            VIPChannel.ProxyPortTLS = 5061
                            VIPChannel.RegisterProxy = False
                            VIPChannel.DNSSrv = False
                        End If
                        ' Without registration values, realm and outbound proxy are blank and the
                        ' outbound ports go back to 5060 and 5061. Otherwise the box and Tag split
                        ' follows the same scheme as the SIP port.
                        If m_HasRegVals Then
                            VIPChannel.Realm = txtRealm.Text
                            VIPChannel.OutboundProxy = txtOutboundProxy.Text
                            If TlsTransportActive() Then
                                VIPChannel.OutboundPortTLS = CInt(Val(txtOutboundPort.Text))
                                If ValidPort(CStr(txtOutboundPort.Tag)) Then VIPChannel.OutboundPort = CInt(Val(txtOutboundPort.Tag))
                            Else
                                VIPChannel.OutboundPort = CInt(Val(txtOutboundPort.Text))
                                If ValidPort(CStr(txtOutboundPort.Tag)) Then VIPChannel.OutboundPortTLS = CInt(Val(txtOutboundPort.Tag))
                            End If
                        Else
                            VIPChannel.Realm = ""
                            VIPChannel.OutboundProxy = ""
                            VIPChannel.OutboundPort = 5060
                            VIPChannel.OutboundPortTLS = 5061
                        End If
                        ' When the timers are not user-settable, the device type's default idle
                        ' timeout and call timer are stored.
                        If AllowCtrlTimers() Then
                            VIPChannel.IdleTimeout = AdjustIdleTimeout(CInt(Val(cboIdleTimeout.Text)))
                            VIPChannel.CallTimer = AdjustCallTimer(CInt(Val(cboCallTimer.Text)))
                        Else
                            VIPChannel.IdleTimeout = DEVINFO(m_DevType).DefaultIdleTimeout
                            VIPChannel.CallTimer = DEVINFO(m_DevType).DefaultCallTimer
                        End If
                        If Not m_HasRingTimeout Then
                            VIPChannel.RingTimeout = 0
                        Else
                            ' The first ring timeout entry stands for 0, which matches
                            ' SelectRingTimeout; any other entry is passed through
                            ' AdjustRingTimeout.
                            If cboRingTimeout.SelectedIndex = 0 Then VIPChannel.RingTimeout = 0 Else VIPChannel.RingTimeout = AdjustRingTimeout(CInt(Val(cboRingTimeout.Text)))
                        End If
                        If m_HasRecVol Then VIPChannel.SIPRecVol = tbSIPRecVol.Value Else VIPChannel.SIPRecVol = 0
                        If m_HasXmtVol Then VIPChannel.SIPXmtVol = tbSIPXmtVol.Value Else VIPChannel.SIPXmtVol = 0
                        If TlsTransportActive() Then VIPChannel.ValidateCert = chkValidateCert.Checked Else VIPChannel.ValidateCert = False
                        ' EncryptMedia can only be True when SRTP is supported and checked and the
                        ' selected item has ItemVal 1, which is the same mapping
                        ' SelectEncryptMediaValue uses.
                        If Not m_HasSRTP Then
                            VIPChannel.SRTP = False
                            VIPChannel.EncryptMedia = False
                        Else
                            VIPChannel.SRTP = chkSRTP.Checked
                            VIPChannel.EncryptMedia = False
                            If VIPChannel.SRTP Then
                                If cboEncryptMedia.SelectedItem IsNot Nothing Then
                                    If CType(cboEncryptMedia.SelectedItem, clsItemForList).ItemVal = 1 Then VIPChannel.EncryptMedia = True
                                End If
                            End If
                        End If
                        ' Starts blank, so an unsupported feature or an empty selection both store
                        ' an empty busy message.
                        VIPChannel.BusyMessage = ""
                        If m_HasBusyVals Then
                            If cboBusyMessage.SelectedItem IsNot Nothing Then
                                VIPChannel.BusyMessage = CType(cboBusyMessage.SelectedItem, clsItemForStrList).ItemVal
                            End If
                        End If
                        ' Without options timers the options timer is stored as 0 and the
                        ' keep-alive timer as its default constant.
                        If m_HasOptTimers Then
                            VIPChannel.OptionsTimer = AdjustOptionsTimer(CInt(Val(txtOptionsTimer.Text)))
                            VIPChannel.KeepAliveTimer = AdjustKeepAliveTimer(CInt(Val(txtKeepAlive.Text)))
                        Else
                            VIPChannel.OptionsTimer = 0
                            VIPChannel.KeepAliveTimer = DEF_SIP_KEEP_ALIVE_TIMER
                        End If
                        ' These basic-mode fields are set only when advanced settings are not in
                        ' use; otherwise the defaults from InitDefaults are kept.
                        If Not m_HasAdvanced Then
                            VIPChannel.VOXSilence = chkVOXSilence.Checked
                            If AllowCallerID() Then
                                VIPChannel.CIDName = txtCIDName.Text
                                VIPChannel.CIDNumber = txtCIDNumber.Text
                            End If
                            If m_HasAutoDest Then VIPChannel.AutoDestination = txtAutoDest.Text
                            If UseSecAutoDest() Then VIPChannel.SecAutoDestination = txtSecAutoDest.Text
                            If AllowTrunkDialCode() Then VIPChannel.ReqDialCode = chkReqDialCode.Checked
                            If m_HasRelayTone Then
                                If m_ShowRelayTone Then
                                    If cboRelayTone.SelectedItem IsNot Nothing Then VIPChannel.RelayTone = CType(cboRelayTone.SelectedItem, clsItemForStrList).ItemVal
                                Else
                                    ' When the relay tone is hidden, the value already stored for
                                    ' this channel is read and kept, so saving does not reset it.
                                    ' Either way, a blank result becomes "#".
                                    If dbAccess.SIPChannels_GetItem(NewVIPChnl, m_MacNum, m_ChannelNum) Then VIPChannel.RelayTone = NewVIPChnl.RelayTone
                                End If
                                If String.IsNullOrWhiteSpace(VIPChannel.RelayTone) Then VIPChannel.RelayTone = "#"
                            End If

                            ' If VIP channels are enabled, create channel list.
                            If AllowVIPChannels() Then
                                ' Each unchecked channel item sets bit k-1 of the VIPChannels
                                ' mask; for example, item "3" adds 2^2 = 4, and items 1 and 3
                                ' unchecked give 5. Only 1 to 31 are accepted, so the bit always
                                ' fits in an Integer, and the inner Try logs and skips any item
                                ' whose text is not a number.
                                For Each Listitem In lstVIPChannels.Items
                                    Try
                                        If Listitem.Checked = False Then
                                            k = CInt(Listitem.Text)
                                            If k > 0 And k < 32 Then
                                                j = CInt(2 ^ (k - 1))
                                                VIPChannel.VIPChannels = VIPChannel.VIPChannels Or j
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Trace.WriteLine(ex.ToString())
                                    End Try
                                Next Listitem
                            End If
                        End If
                        If m_HasStrobeVals Then
                            ' Reuses the stored strobe record for this MAC if one exists, and
                            ' otherwise makes a new one keyed by m_MacNum.
                            If Not dbAccess.Strobe_GetItem(m_MacNum, StrobeInfo) Then
                                StrobeInfo = New dbStrobe
                                StrobeInfo.MacNum = m_MacNum
                            End If
                            ' SyncMaster is always cleared by this save, and SendAudio is kept
                            ' only when a group is selected; the blank first entry from
                            ' SetAvailableGroups means no group.
                            StrobeInfo.SyncMaster = False
                            If cboStrobeGroup.SelectedItem Is Nothing Then StrobeInfo.StrobeGroup = "" Else StrobeInfo.StrobeGroup = CType(cboStrobeGroup.SelectedItem, clsItemForStrList).ItemVal
                            If String.IsNullOrWhiteSpace(StrobeInfo.StrobeGroup) Then StrobeInfo.SendAudio = False Else StrobeInfo.SendAudio = chkSendAudio.Checked
                        End If
                        If m_HasBackups Then
                            ServerNum = 1
                            ServerAddress = VIPChannel.ProxyAddress
                            ' The primary key uses the port of the active transport, the same kind
                            ' of port GetServerRowValues returns as ServerPort, so primary and
                            ' backup keys can be compared.
                            If TlsTransportActive() Then ServerPort = VIPChannel.ProxyPortTLS Else ServerPort = VIPChannel.ProxyPort
                            ServersSaved = New HashSet(Of String)
                            If DeviceSupport.IsDefinedAddress(ServerAddress) Then
                                ' Keys are the address and port joined by ";" and upper-cased, so
                                ' "host1" on 5060 and "HOST1" on 5060 both give "HOST1;5060". The
                                ' primary key is added first, so a backup row that repeats the
                                ' primary server is dropped.
                                ServerKey = UCase(ServerAddress & ";" & CStr(ServerPort))
                                Call ServersSaved.Add(ServerKey)
                                For Each ServerRow In dgServers.Rows
                                    ' The row Tag is treated as a Boolean, and rows whose Tag is
                                    ' True are skipped. Backups are collected only when the
                                    ' primary address is defined; otherwise NetServers stays
                                    ' empty.
                                    If Not ServerRow.Tag Then
                                        ServerVals = GetServerRowValues(ServerRow)
                                        If ServerVals IsNot Nothing Then
                                            ServerAddress = ServerVals.ServerAddress
                                            ServerPort = ServerVals.ServerPort
                                            ServerPort2 = ServerVals.AltPort
                                            ' A backup must be defined, a valid network address
                                            ' and on a valid port; duplicates are skipped, and
                                            ' ServerID counts up from 1 only for rows that are
                                            ' kept.
                                            If DeviceSupport.IsDefinedAddress(ServerAddress) AndAlso ValidNetAddress(ServerAddress, AddrStyles.Unlimited, True, HostType) AndAlso ValidPort(CStr(ServerPort)) Then
                                                ServerKey = UCase(ServerAddress & ";" & CStr(ServerPort))
                                                If Not ServersSaved.Contains(ServerKey) Then
                                                    ServerInfo = New dbSIPServer
                                                    ServerInfo.MacNum = m_MacNum
                                                    ServerInfo.Channel = m_ChannelNum
                                                    ServerInfo.ServerID = ServerNum
                                                    ServerInfo.ServerAddress = ServerAddress
                                                    If TlsTransportActive() Then
                                                        ServerInfo.ServerPort = ServerPort2
                                                        ServerInfo.ServerPortTLS = ServerPort
                                                    Else
                                                        ServerInfo.ServerPort = ServerPort
                                                        ServerInfo.ServerPortTLS = ServerPort2
                                                    End If
                                                    NetServers.Add(ServerInfo)
                                                    ServerNum = ServerNum + 1
                                                    ServersSaved.Add(ServerKey)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' Extension data is built unless trunk mode and advanced mode are both on;
                        ' the same test guards the extension writes later.
                        If Not m_UseSIPTrunk Or Not m_HasAdvanced Then
                            SIPExtension = New dbSIPExtension
                            Call InitDefaults(SIPExtension, m_DevType, m_VersObj)
                            SIPExtension.MacNum = m_MacNum
                            SIPExtension.Channel = m_ChannelNum
                            ' Extension number 1 is the only one written, and the audio groups and
                            ' their delete below use it too.
                            SIPExtension.ExtensionNum = 1
                            SIPExtension.ExtensionID = ""
                            SIPExtension.Description = ""

                            ' Load SIP extension fields.
                            If AllowFwdBusy() Then SIPExtension.FwdBusy = txtFwdBusy.Text Else SIPExtension.FwdBusy = ""
                            ' Forces night ring on for devices that need it; the basic and
                            ' advanced branches below may then replace the value.
                            If m_HasNightRingForce Then SIPExtension.NightRing = True
                            If AllowMaxCalls() Then
                                If cboMaxCalls.SelectedItem IsNot Nothing Then SIPExtension.MaxCalls = CInt(cboMaxCalls.SelectedItem.ToString())
                            End If
                            If Not m_HasAdvanced Then
                                If m_HasPreAnnBasic Then SIPExtension.PreAnnounce = chkPreAnnBasic.Checked
                                If AllowCallPriority() Then
                                    If cboCallPriority.SelectedItem IsNot Nothing Then SIPExtension.CallPriority = CType(cboCallPriority.SelectedItem, clsItemForList).ItemVal
                                End If
                                If AllowNightRingBasic() Then
                                    SIPExtension.NightRing = chkNightRingBasic.Checked
                                    If AllowNightRingGroup() Then
                                        If cboNightRingGroup.SelectedItem IsNot Nothing Then SIPExtension.NightRingGroup = CType(cboNightRingGroup.SelectedItem, clsItemForStrList).ItemVal
                                    End If
                                End If
                                If AllowNightRingTone() Then
                                    If cboNightRingTone.SelectedItem IsNot Nothing Then SIPExtension.NightRingTone = CType(cboNightRingTone.SelectedItem, clsItemForList).ItemVal
                                End If
                                If AllowNightRingOffset() Then SIPExtension.NightRingOffset = tbNightRingOffset.Value
                            Else
                                ' A night ring station turns off pre-announce and store-and-play
                                ' and resets the play count to 1; otherwise the play count is read
                                ' from the combo only when store-and-play is checked.
                                If chkNightRingStation.Checked Then
                                    SIPExtension.NightRing = True
                                    SIPExtension.PreAnnounce = False
                                    SIPExtension.StorePlay = False
                                    SIPExtension.PlayCount = 1
                                Else
                                    SIPExtension.NightRing = False
                                    SIPExtension.PreAnnounce = chkPreAnnAdv.Checked
                                    If chkStorePlay.Checked Then
                                        SIPExtension.StorePlay = True
                                        SIPExtension.PlayCount = CInt(cboPlayCount.SelectedItem.ToString())
                                    Else
                                        SIPExtension.StorePlay = False
                                        SIPExtension.PlayCount = 1
                                    End If
                                End If
                                ' Set announce value.
                                k = 0
                                Call SIPExtension.SetAnnounceValue(k)
                                ' Set Ask Group value
                                If m_HasAskGroup Or chkAskGroup.Checked Then SIPExtension.AskGroup = chkAskGroup.Checked Else SIPExtension.AskGroup = False
                                ' Checked group items become audio group rows, keyed by the item
                                ' Name that SetAvailableGroups sets to the GroupID. GroupsSaved
                                ' keeps each GroupID to one row.
                                For Each Listitem In lvGroups.Items
                                    If Listitem.Checked Then
                                        GroupID = Listitem.Name
                                        ' Don't save duplicate GroupID's
                                        If Not GroupsSaved.Contains(GroupID) Then
                                            GroupsSaved.Add(GroupID)
                                            GroupInfo = New dbSIPAudioGroup
                                            GroupInfo.MacNum = m_MacNum
                                            GroupInfo.Channel = m_ChannelNum
                                            GroupInfo.ExtensionNum = 1
                                            GroupInfo.GroupID = GroupID
                                            AudioGroups.Add(GroupInfo)
                                        End If
                                    End If
                                Next Listitem
                            End If
                        End If
                        ' Every write below runs only while TransOK is still True, so the first
                        ' failure skips the rest and leads to a rollback.
                        If Not dbAccess.Transaction_Begin(Transact) Then
                            TransOK = False
                        Else
                            ' Update SIP channel properties. The SIP channel must be updated before anything else
                            If TransOK Then
                                If Not dbAccess.SIPChannels_AddEdit(VIPChannel) Then TransOK = False
                            End If
                            If m_HasBackups Then
                                If TransOK Then
                                    ' Backup servers are replaced, not merged: all rows for this
                                    ' channel are deleted, then NetServers is added, so an empty
                                    ' list leaves the channel with no backups.
                                    If Not dbAccess.SIPServers_DeleteChnl(m_MacNum, m_ChannelNum, UpdateFlag) Then TransOK = False
                                End If
                                If TransOK Then
                                    If Not dbAccess.SIPServers_Add(NetServers) Then TransOK = False
                                End If
                            End If
                            If m_HasStrobeVals Then
                                If TransOK Then
                                    If Not dbAccess.Strobe_AddEdit(StrobeInfo) Then TransOK = False
                                End If
                            End If
                            If m_HasControl Then
                                If TransOK Then
                                    ' When the device has control settings but VerifyMain gave no
                                    ' SIPControl, the whole save fails. The control is checked
                                    ' against the channel's ReqDialCode when trunk dial codes are
                                    ' allowed, and against False otherwise.
                                    If SIPControl Is Nothing Then
                                        TransOK = False
                                    Else
                                        If AllowTrunkDialCode() Then SIPControl.Validate(VIPChannel.ReqDialCode) Else SIPControl.Validate(False)
                                        If Not dbAccess.SIPControl_AddEdit(SIPControl) Then TransOK = False
                                    End If
                                End If
                            End If
                            ' If SIP trunking is not enabled or the advanced settings are not used, save extension info.
                            If Not m_UseSIPTrunk Or Not m_HasAdvanced Then

                                ' Save SIP extension properties.
                                If TransOK Then
                                    If Not dbAccess.SIPExtensions_AddEdit(SIPExtension, False) Then TransOK = False
                                End If
                                If TransOK Then
                                    ' When the extension takes several calls, the channels after
                                    ' it are set through SIPExtensions_SetMaxCalls; for example,
                                    ' channel 3 with MaxCalls 3 updates channels 4 and 5. The loop
                                    ' stops at the first failure.
                                    If SIPExtension.MaxCalls > 1 Then
                                        If AllowMaxCalls() Then
                                            For i = m_ChannelNum + 1 To m_ChannelNum + SIPExtension.MaxCalls - 1
                                                If TransOK Then
                                                    If Not dbAccess.SIPExtensions_SetMaxCalls(m_MacNum, i, 1, 1) Then
                                                        TransOK = False
                                                        Exit For
                                                    End If
                                                End If
                                            Next i
                                        End If
                                    End If
                                End If
                                If m_HasAdvanced Then
                                    If TransOK Then
                                        ' As with the servers, the extension's audio groups are
                                        ' deleted and then rewritten from AudioGroups.
                                        If Not dbAccess.SIPAudioGroups_DeleteExt(m_MacNum, m_ChannelNum, 1, UpdateFlag) Then TransOK = False
                                    End If
                                    If TransOK Then
                                        If Not dbAccess.SIPAudioGroups_Add(AudioGroups) Then TransOK = False
                                    End If
                                End If
                            End If
                            If TransOK Then
                                ' Marks the box as needing an update inside the same transaction,
                                ' so the flag is rolled back with the rest.
                                If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then TransOK = False
                            End If

                            ' Change phone number and or IP address
                            If TransOK Then
                                If DEVINFO(m_DevType).SIPAddressItem Then
                                    ' The address list is synchronised only when the phone number,
                                    ' proxy address or description differs from the values
                                    ' recorded after the last load or save. PhoneList is passed to
                                    ' the sync and later to the main form; if no sync runs it
                                    ' stays Nothing.
                                    If StrComp(m_CurrPhoneNum, VIPChannel.PhoneNumber) <> 0 Or
                                       StrComp(m_CurrProxyAddr, VIPChannel.ProxyAddress) <> 0 Or
                                       StrComp(m_CurrDescription, VIPChannel.Description) <> 0 Then
                                        If Not dbAccess.SIPAddressList_Synchronize(m_MacNum, PhoneList) Then TransOK = False
                                    End If
                                End If
                            End If

                            ' If saving was successful, set the changed state indicator.
                            If Not TransOK Then
                                Call dbAccess.Transaction_Rollback()
                            Else
                                ' Success now depends on the commit. Only after a commit are the
                                ' main form notified, the changed state cleared and the m_Curr
                                ' values reset, so the next save compares against what was just
                                ' stored.
                                TransOK = dbAccess.Transaction_Commit()
                                If TransOK Then
                                    Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                    Call frmMaine.DefInstance.SetListUpdateRequired(True, PhoneList)
                                    Call SetChangedState(False)

                                    m_LastPhoneNum = VIPChannel.PhoneNumber
                                    m_LastDesc = VIPChannel.Description
                                    m_CurrPhoneNum = VIPChannel.PhoneNumber
                                    m_CurrProxyAddr = VIPChannel.ProxyAddress
                                    m_CurrDescription = VIPChannel.Description
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' If m_InfoChanged is False, TransOK is still True here, and the function reports
            ' success without writing anything.
            tmpSaveMain = TransOK
        Catch ex As Exception
            TransOK = False
            ' Any exception rolls back the transaction named by Transact and returns False.
            Call dbAccess.Transaction_Rollback(Transact)
            Trace.WriteLine(ex.ToString())
            tmpSaveMain = False
        Finally
            ' Restores the cursor on every exit path, including early validation failures that
            ' never set the wait cursor.
            Cursor = Cursors.Default
        End Try
        Return tmpSaveMain
    End Function

    '*******************************************************************************************
    'Purpose:   This function selects the specified encrypt media value.
    '
    'Parameters:    EncryptMedia - Encrypt media value.
    '
    'Returns:   True if the value was selected, false if not.
    '*******************************************************************************************
    Private Function SelectEncryptMediaValue(ByVal EncryptMedia As Boolean) As Boolean
        Dim tmpSelectEncryptMediaValue As Boolean

        Try

            ' Maps True to the item with value 1 and False to value 0, the same mapping SaveMain
            ' uses to read EncryptMedia. The result is whatever SelectComboByValue returns, or
            ' False if it throws.
            If EncryptMedia Then
                tmpSelectEncryptMediaValue = SelectComboByValue(cboEncryptMedia, 1)
            Else
                tmpSelectEncryptMediaValue = SelectComboByValue(cboEncryptMedia, 0)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return tmpSelectEncryptMediaValue
    End Function

    '*******************************************************************************************
    'Purpose:   This function selects the specified ring timeout value.
    '
    'Parameters:    RingTimeout - Ring timeout value.
    '
    'Returns:   True if successful, false if not.
    '
    'Assumptions:   None.
    '
    'Effects:   None.
    '
    'Anomalies: None.
    '*******************************************************************************************
    Private Function SelectRingTimeout(ByVal RingTimeout As Integer) As Boolean
        Dim tmpSelectRingTimeout As Boolean = True

        Try

            ' A timeout of 0 selects the first entry, which SaveMain reads back as 0. Any other
            ' value is written as text, so 30 sets Text to "30". If the combo is empty, 0 also
            ' falls through to setting Text to "0".
            If RingTimeout = 0 And cboRingTimeout.Items.Count > 0 Then
                cboRingTimeout.SelectedIndex = 0
            Else
                cboRingTimeout.Text = CStr(RingTimeout)
            End If

        Catch ex As Exception
            tmpSelectRingTimeout = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return tmpSelectRingTimeout
    End Function

    '*******************************************************************************************
    'Purpose: This sub sets the checked state of all items in the group list.
    '
    'Parameters: CheckedState - The checked state to set.
    '
    'Returns: None.
    '
    'Assumptions:   None.
    '
    'Effects:   None.
    '
    'Anomalies: None.
    '*******************************************************************************************
    Private Sub SetAllGroups(ByVal CheckedState As Boolean)

        Dim item As ListViewItem
        Dim BaseClickFlag As Boolean
        Dim ItemChecked As Boolean

        Try

            ' Saves the current ignore flag and sets it, so item check events raised by this loop
            ' are ignored. Finally restores the saved value rather than False, which keeps an
            ' outer caller's setting.
            BaseClickFlag = m_IgnoreClicks
            m_IgnoreClicks = True

            For Each item In lvGroups.Items
                ' Only items whose state really changes set ItemChecked, so calling this again
                ' with the same state triggers no follow-up updates.
                If item.Checked <> CheckedState Then
                    item.Checked = CheckedState
                    ItemChecked = True
                End If
            Next item

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The changed state and the group list and warning states are refreshed only when at
            ' least one item changed, even if an exception stopped the loop partway.
            If ItemChecked Then
                Call SetChangedState(True)
                Call SetGroupListState()
                Call SetGroupWarnState()
            End If
            m_IgnoreClicks = BaseClickFlag
        End Try
    End Sub

    '*******************************************************************************************
    'Purpose: This function populates the available group list with all the groups defined for
    '   the current box.
    '
    'Parameters:    None.
    '
    'Returns: True if successful, false if not.
    '
    'Assumptions:   None.
    '
    'Effects:   None.
    '
    'Anomalies: None.
    '*******************************************************************************************
    Private Function SetAvailableGroups() As Boolean
        Dim Groups As List(Of dbGroup) = Nothing
        Dim Listitem As ListViewItem
        Dim Groupitem As dbGroup
        Dim GroupDesc As String
        Dim tmpSetAvailableGroups As Boolean

        Try
            tmpSetAvailableGroups = True
            ' Sorting is turned off and the list is cleared through m_GroupsTracker, and
            ' m_GroupsChecked is emptied, so the list is rebuilt in the order the database
            ' returns.
            lvGroups.BeginUpdate()
            lvGroups.Sorting = SortOrder.None
            lvGroups.ListViewItemSorter = Nothing

            m_GroupsTracker.ClearList()
            m_GroupsChecked.Clear()

            ' Add default Strobe group entry.
            cboStrobeGroup.BeginUpdate()
            cboStrobeGroup.Items.Clear()
            ' Each combo gets a blank entry at index 0 and selects it, so "no group" is always
            ' available and reads as "" in SaveMain, even when loading fails or the MAC is blank.
            cboStrobeGroup.Items.Add(New clsItemForStrList("", ""))
            cboStrobeGroup.SelectedIndex = 0

            ' Add default Night Ring group entry.
            cboNightRingGroup.BeginUpdate()
            cboNightRingGroup.Items.Clear()
            cboNightRingGroup.Items.Add(New clsItemForStrList("", ""))
            cboNightRingGroup.SelectedIndex = 0
            ' A blank MAC returns False but leaves the cleared lists and blank entries in place.
            If String.IsNullOrWhiteSpace(m_MacNum) Then
                tmpSetAvailableGroups = False

            ' Only need to load list if working with multicast information.
            ElseIf m_HasAdvanced Or m_HasStrobeVals Or m_HasNightRingGroup Then
                ' Get list of groups for current box.
                If Not dbAccess.Groups_GetByBox(m_MacNum, Groups) Then
                    tmpSetAvailableGroups = False
                Else
                    ' Add items to list box.
                    For Each Groupitem In Groups

                        ' If scope matches the allowed scope for current location
                        If m_HasScope Or (Not m_HasScope And Groupitem.ScopeID = 0) Then

                            ' Get description and add item to list box.
                            GroupDesc = Groupitem.ToString
                            If m_HasAdvanced Then
                                Listitem = New ListViewItem(GroupDesc)
                                ' The item Name holds the GroupID, which SaveMain stores for
                                ' checked items.
                                Listitem.Name = Groupitem.GroupID
                                Listitem.Checked = False
                                ' A False from m_GroupsTracker.AddItem marks the result as failed,
                                ' but the loop goes on adding the remaining groups.
                                If Not m_GroupsTracker.AddItem(Listitem) Then tmpSetAvailableGroups = False
                            End If
                            If m_HasStrobeVals Then cboStrobeGroup.Items.Add(New clsItemForStrList(Groupitem.GroupID, GroupDesc))
                            If m_HasNightRingGroup Then cboNightRingGroup.Items.Add(New clsItemForStrList(Groupitem.GroupID, GroupDesc))
                        End If
                    Next Groupitem
                End If
            End If

        Catch ex As Exception
            tmpSetAvailableGroups = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' These EndUpdate calls sit in Finally, so the three controls resume drawing even when
            ' loading fails.
            lvGroups.EndUpdate()
            cboStrobeGroup.EndUpdate()
            cboNightRingGroup.EndUpdate()
        End Try
        Return tmpSetAvailableGroups
    End Function

End Class
