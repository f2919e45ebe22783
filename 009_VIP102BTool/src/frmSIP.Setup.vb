Option Strict On
Option Explicit On
Option Infer Off

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipShell
Imports Nortavio.Common

Partial Friend Class frmSIP
	Inherits System.Windows.Forms.Form

#Region "Private Functions"

    ''' <summary>
    ''' Prepare UI controls for use
    ''' </summary>
    ''' <returns></returns>
	Private Function SetupControls() As Boolean
        ' Returns True only when every lookup and sub-setup succeeded. ValidRow starts True and
        ' each failure clears it, while an exception returns False at once. In every case the
        ' Finally block repositions controls and restores the click flag.
        Dim Ix As Integer
        Dim FeatList As List(Of DeviceEnums.FeatureTypes)
        Dim DevItem As dbBox = Nothing
        Dim PropItem As dbUPIProps = Nothing
        Dim ICMainItem As dbICMain = Nothing
        Dim IFMode As UPIPageModes = Nothing
        Dim StoreFwd As StoreFwdTypes = Nothing
        Dim CanForward As Boolean
        Dim OldClick As Boolean
        Dim ToolTipStr As String
        Dim OldProxyWidth As Integer
        Dim OldBusyMsgWid As Integer
        Dim Wid As Integer
        Dim ValidRow As Boolean
        Dim IsSampleDevice As Boolean
        Dim HasVerified As Boolean
        Dim UseSecurity As Boolean

        Try
            ValidRow = True

            ' The caller's m_IgnoreClicks value is saved and the flag is held True while controls
            ' are changed here. Finally puts back the saved value rather than False, so a caller
            ' that already had it set keeps it set.
            OldClick = m_IgnoreClicks
            m_IgnoreClicks = True

            ' Both widths are captured before anything is resized. Later steps give txtFwdBusy and
            ' cboMaxCalls one of these two original widths, so repeated setups do not drift.
            OldProxyWidth = Me.txtOutboundProxy.Width
            OldBusyMsgWid = Me.cboBusyMessage.Width

            'set location defaults for the controls that aren't always displayed
            m_DevType = 0
            ' Every capability field is reset before the lookups, so a device that fails to load
            ' or has no SIP channels cannot inherit flags left over from the previously shown
            ' device.
            m_VersObj = VersFuncs.DefaultVersion()
            m_FeatSet = Nothing
            m_MaxStorePlay = 0
            m_NumSIPChannels = 0
            m_NumAudioChannels = 0
            m_HasSRTP = False
            m_HasAdvanced = False
            m_HasControl = False
            m_HasAskGroup = False
            m_HasBusyVals = False
            m_HasRegVals = False
            m_HasRegStatus = False
            m_HasVideo = False
            m_HasRingTimeout = False
            m_HasRecVol = False
            m_HasXmtVol = False
            m_HasOptTimers = False
            m_HasCtrlTimers = False
            m_HasRelayTone = False
            m_ShowRelayTone = False
            m_HasBackups = False
            m_HasAutoDest = False
            m_HasCallerID = False
            m_HasPreAnnBasic = False
            m_HasSecAutoDest = False
            m_TrunkMultiDest = False
            m_HasScope = False
            m_HasStrobeVals = False
            m_HasSIPTrunk = False
            m_UseSIPTrunk = False
            m_HasTransport = False
            m_HasVIPChannels = False
            m_HasTrunkDialCode = False
            m_HasNightRingBasic = False
            m_HasNightRingGroup = False
            m_HasNightRingForce = False
            m_HasNightRingTone = False
            m_HasNightRingOffset = False
            m_HasCallPriority = False
            m_HasMaxCalls = False
            m_SecureSourceActive = False
            ' -1 is not one of the listed transports and marks "none selected" until
            ' SetupTransport stores the real value.
            m_CurrTransport = CType(-1, SIPTransports)

            ' Cleared here and set again only when the InformaCast warning applies near the end.
            Me.GroupBoxSIP.Text = ""

            ' Sample devices never show the Status button, whatever the registration-status
            ' feature says.
            IsSampleDevice = DeviceInfo.IsSampleDevice(m_MacNum)

            FeatList = DeviceInfo.GetFeatureTypesForGroups(New List(Of DeviceEnums.FeatureGroups) From
                                                    {FeatureGroups.SIPStandard,
                                                     FeatureGroups.SIPEnhanced,
                                                     FeatureGroups.Security,
                                                     FeatureGroups.ValGateway,
                                                     FeatureGroups.InformaCast})
            ' A failed feature lookup only clears ValidRow; setup carries on with m_FeatSet
            ' possibly Nothing, which the InformaCast check below guards against.
            If (Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, FeatList, False)) Then
                ValidRow = False
            End If

            ' When the device record cannot be read, m_DevType and m_NumSIPChannels both stay 0,
            ' so the later branch hides every SIP panel.
            If (Not dbAccess.Boxes_GetItem(DevItem, m_MacNum)) Then
                ValidRow = False
            Else
                m_DevType = DevItem.DevType
                m_VersObj = DevItem.GetVersion()
                m_NumAudioChannels = DevItem.Channels

                'HasVerified determines whether or not the user has clicked the Verify button
                '(for PPM devices, only valid if logged onto that particular device, not viewing an archive)
                HasVerified = DevItem.WasVerified
                'Unless we're logged onto the VIP units (not allowed right now), we'll never know if they've done a Verify first

                m_MaxStorePlay = DEVINFO(m_DevType).MaxStorePlay
                m_HasScope = DEVINFO(m_DevType).ScopeDefs.HasFeature(m_VersObj)

                'Need more info for UPI:
                If DEVINFO(m_DevType).PropType = PropTypes.UPI Then
                    ' IFMode and StoreFwd stay at their zero default for non-UPI devices or when
                    ' the UPI properties are missing. Both feed GetNumSIPActive, and IFMode also
                    ' feeds the auto-destination and night-ring group checks.
                    If dbAccess.UPIProps_GetItem(m_MacNum, PropItem) Then
                        IFMode = CType(PropItem.IFMode, DeviceEnums.UPIPageModes)
                        StoreFwd = CType(PropItem.StoreForward, DeviceEnums.StoreFwdTypes)
                    End If
                End If

                'Are any channels enabled?
                m_NumSIPChannels = DEVINFO.GetNumSIPActive(m_DevType, m_FeatSet, m_VersObj,
                                                           m_NumAudioChannels, IFMode, StoreFwd)

                ' The remaining capability flags are derived only when at least one SIP channel is
                ' active; with zero channels they keep the False values set above.
                If (m_NumSIPChannels > 0) Then
                    m_HasVideo = DEVINFO(m_DevType).HasVideo
                    m_HasBusyVals = DEVINFO(m_DevType).SIPBusyVals.HasFeature(m_VersObj)
                    m_HasRegVals = DEVINFO(m_DevType).SIPRegVals.HasFeature(m_VersObj)
                    m_HasOptTimers = DEVINFO(m_DevType).SIPOptTimers.HasFeature(m_VersObj)
                    m_HasCtrlTimers = DEVINFO(m_DevType).SIPCtrlTimers.HasFeature(m_VersObj)
                    m_HasBackups = DEVINFO(m_DevType).SIPBackups.HasFeature(m_VersObj)
                    ' The advanced or basic SIP level decides which of the two branches below
                    ' fills the mode-specific flags. The flags belonging to the other branch stay
                    ' False.
                    m_HasAdvanced = (DEVINFO(m_DevType).SIPLevel = SIPLevels.Advanced)
                    m_HasSIPTrunk = DEVINFO(m_DevType).SIPModeTrunk.HasFeature(m_FeatSet, m_VersObj)
                    m_HasControl = DEVINFO(m_DevType).SIPControl.HasFeature(m_VersObj)

                    'make sure the SIP Trunk item is initialized for all devices(SIP Trunkin System -> SIP)
                    'for devices where it isn't available this will initialize it to false
                    If (m_HasSIPTrunk) Then
                        ' The stored trunk state is read only when the device can run as a SIP
                        ' trunk, so m_UseSIPTrunk is False for every other device.
                        m_UseSIPTrunk = dbAccess.Properties_GetSIPTrunkState(m_MacNum)
                    End If

                    ' The system-wide security setting matters only for devices with the
                    ' secure-source feature. If it cannot be read, ValidRow is cleared and
                    ' m_SecureSourceActive stays False.
                    If (DEVINFO(m_DevType).SecureSource.HasFeature(m_FeatSet, m_VersObj)) Then
                        If (Not dbAccess.SecureSystem_GetUseSecurity(UseSecurity)) Then
                            ValidRow = False
                        Else
                            m_SecureSourceActive = UseSecurity
                        End If
                    End If

                    m_HasSRTP = DEVINFO(m_DevType).SIP_SRTP.HasFeature(m_FeatSet, m_VersObj)
                    m_HasTransport = DEVINFO(m_DevType).SIPTransportAllowed(m_FeatSet, m_VersObj)
                    m_HasRegStatus = DEVINFO(m_DevType).SIPRegStatus.HasFeature(m_FeatSet, m_VersObj)
                    m_HasRingTimeout = DEVINFO(m_DevType).SIPRingTimeout.HasFeature(m_FeatSet, m_VersObj)
                    m_HasMaxCalls = DEVINFO(m_DevType).SIPMultiCall.HasFeature(m_FeatSet, m_VersObj)

                    ' Transmit volume comes with the volume feature; receive volume is added only
                    ' for devices not limited to output.
                    If (DEVINFO(m_DevType).SIPVolumes.HasFeature(m_FeatSet, m_VersObj)) Then
                        m_HasXmtVol = True
                        If (Not DEVINFO(m_DevType).SIPOutputOnly) Then
                            m_HasRecVol = True
                        End If
                    End If

                    If (m_HasAdvanced) Then
                        m_HasAskGroup = DEVINFO(m_DevType).SIPAskGroup.HasFeature(m_VersObj)
                    Else
                        m_HasCallerID = DEVINFO(m_DevType).SIPCallerID.HasFeature(m_VersObj)
                        m_HasPreAnnBasic = DEVINFO(m_DevType).SIPPreAnnBasic.HasFeature(m_VersObj)
                        m_HasRelayTone = DEVINFO(m_DevType).SIPRelayTone.HasFeature(m_VersObj)
                        m_HasAutoDest = DEVINFO(m_DevType).UseSIPAutoDest(m_FeatSet, m_VersObj, IFMode)
                        m_HasCallPriority = DEVINFO(m_DevType).SIPCallPriority.HasFeature(m_FeatSet, m_VersObj)
                        m_HasTrunkDialCode = DEVINFO(m_DevType).SIPTrunkDialCode.HasFeature(m_FeatSet, m_VersObj)

                        ' The relay tone control needs both the feature and a split door unlock,
                        ' so m_HasRelayTone can be True while m_ShowRelayTone stays False.
                        If (m_HasRelayTone) Then
                            m_ShowRelayTone = DEVINFO(m_DevType).SplitDoorUnlock
                        End If

                        ' Secondary and multi-destination options are checked only on top of the
                        ' auto-destination feature and stay False without it.
                        If (m_HasAutoDest) Then
                            m_HasSecAutoDest = DEVINFO(m_DevType).SIPSecAutoDest.HasFeature(m_VersObj)
                            m_TrunkMultiDest = DEVINFO(m_DevType).SIPTrunkMultiDest.HasFeature(m_FeatSet, m_VersObj)
                        End If

                        m_HasStrobeVals = DEVINFO(m_DevType).StrobeAdvanced.HasFeature(m_VersObj)

                        m_HasNightRingBasic = DEVINFO(m_DevType).HasSIPNightRing(m_FeatSet, m_VersObj)
                        ' Group, tone and offset night-ring options are checked only when basic
                        ' night ring exists; forced night ring is checked on its own.
                        If (m_HasNightRingBasic) Then
                            m_HasNightRingGroup = DEVINFO(m_DevType).HasSIPNightRingGroup(m_FeatSet, m_VersObj, IFMode)
                            m_HasNightRingTone = DEVINFO(m_DevType).HasSIPNightRingTone(m_FeatSet, m_VersObj)
                            m_HasNightRingOffset = DEVINFO(m_DevType).HasSIPNightRingOffset(m_FeatSet, m_VersObj)
                        End If

                        m_HasNightRingForce = DEVINFO(m_DevType).HasSIPNightRingForced(m_FeatSet, m_VersObj)

                        If (m_NumAudioChannels > 0) Then
                            m_HasVIPChannels = DEVINFO(m_DevType).SIPChannelMapping.HasFeature(m_FeatSet, m_VersObj)

                            ' The list is rebuilt only when its item count differs from the
                            ' channel count, so an unchanged device keeps its existing items. For
                            ' example, 2 channels give the items "1" and "2".
                            If (m_HasVIPChannels AndAlso (lstVIPChannels.Items.Count <> m_NumAudioChannels)) Then
                                Try
                                    lstVIPChannels.BeginUpdate()
                                    lstVIPChannels.Items.Clear()

                                    lstVIPChannels.Columns.Clear()
                                    lstVIPChannels.Columns.Add(New ColumnHeader())
                                    lstVIPChannels.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.None)

                                    For Ix = 1 To m_NumAudioChannels
                                        lstVIPChannels.Items.Add(CStr(Ix))
                                    Next

                                    ' The column width is one third of the list width minus 4; a
                                    ' 150-pixel list gives 50 - 4 = 46. A result of 0 or less
                                    ' leaves the width as it was.
                                    Wid = CInt(CDec(lstVIPChannels.Width / 3)) - 4
                                    If (Wid > 0) Then
                                        lstVIPChannels.Columns(0).Width = Wid
                                    End If

                                    lstVIPChannels.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

                                Catch ex As Exception
                                    ' A failure while filling the list clears ValidRow, and
                                    ' EndUpdate in Finally still runs so the list resumes drawing.
                                    ValidRow = False
                                    Trace.WriteLine(ex.ToString)

                                Finally
                                    lstVIPChannels.EndUpdate()
                                End Try
                            End If
                        End If
                    End If
                End If
            End If

            ' The tooltip is emptied when there is no Store and Play limit, so an earlier device's
            ' text does not linger.
            If (m_MaxStorePlay > 0) Then
                ToolTipStr = "A max of " & CStr(m_MaxStorePlay) & " identities on a single device can use Store and Play."
                ToolTip1.SetToolTip(pbStorePlay, ToolTipStr)
            Else
                ToolTip1.SetToolTip(pbStorePlay, "")
            End If

            ' With no SIP channels the whole page is hidden, the tabs are reduced to none and both
            ' channel indexes are reset to 0.
            If (m_NumSIPChannels = 0) Then
                PanelTransport.Visible = False
                PanelMode.Visible = False
                PanelMain.Visible = False
                PanelButtons.Visible = False
                GroupBoxSIP.Visible = False
                GroupBoxAlt.Visible = False
                TabControl1.Visible = False
                If (Not SetNumTabs(0)) Then ValidRow = False
                m_ChannelNum = 0
                m_LastChannel = 0
            Else
                'set as visible just in case we set them invisible above
                PanelMain.Visible = True
                PanelButtons.Visible = True
                GroupBoxSIP.Visible = True

                'is Status button is visible?
                If ((m_HasRegStatus) And (Not m_UseSIPTrunk) And (Not IsSampleDevice)) Then
                    cmdStatus.Enabled = HasVerified
                    cmdStatus.Visible = True
                    cmdSIPForward.Left = m_InitCallFwdLeft
                Else
                    cmdStatus.Visible = False
                    cmdSIPForward.Left = cmdStatus.Left
                End If

                SetupSIPForwardState(m_FeatSet, m_VersObj)

                ' After the tab count is set, the previously selected tab is restored only when
                ' the same device is shown again and that index is still in range; otherwise the
                ' first tab is selected.
                If (Not SetNumTabs(m_NumSIPChannels)) Then
                    ValidRow = False
                ElseIf (TabControl1.TabCount > 0) Then
                    If (m_MacNum = m_LastMacNum) Then
                        If ((m_LastChannel >= 0) And (m_LastChannel < TabControl1.TabCount)) Then
                            TabControl1.SelectedIndex = m_LastChannel
                        Else
                            TabControl1.SelectedIndex = 0
                        End If
                    Else
                        TabControl1.SelectedIndex = 0
                    End If
                End If

                ' Each of these three only clears ValidRow on failure. SetupTransport also sets
                ' m_CurrTransport, which the TLS checks depend on.
                If (Not FillNightRingTone(m_FeatSet)) Then ValidRow = False

                If (Not InitNightRingOffset(m_FeatSet)) Then ValidRow = False

                If (Not SetupTransport(m_FeatSet, m_VersObj)) Then ValidRow = False

                If (PanelMode.Visible <> m_HasSIPTrunk) Then
                    'only if the SIP Trunk panel has changed visibility do we need to reset the scroll bars
                    PanelMode.Visible = m_HasSIPTrunk
                    Me.AutoScrollPosition = New System.Drawing.Point(0, 0)
                End If

                ' Advanced devices show the station panel or the trunk panel depending on trunk
                ' mode. Basic devices show the basic panel plus either the control panel or the
                ' general panel.
                If (m_HasAdvanced) Then
                    PanelBasic.Visible = False
                    PanelGeneral.Visible = False
                    PanelControl.Visible = False

                    If (m_UseSIPTrunk) Then
                        PanelStation.Visible = False
                        PanelTrunk.Visible = True
                    Else
                        PanelStation.Visible = True
                        PanelTrunk.Visible = False
                    End If
                Else
                    PanelBasic.Visible = True
                    PanelStation.Visible = False
                    PanelTrunk.Visible = False

                    If (m_HasControl) Then
                        PanelGeneral.Visible = False

                        ' The control lists are filled only while m_ControlListsFilled is False,
                        ' and a failed fill clears ValidRow while the panel is still shown.
                        If Not m_ControlListsFilled Then
                            If Not FillListsForControl() Then
                                ValidRow = False
                            End If
                        End If

                        PanelControl.Visible = True
                    Else
                        PanelControl.Visible = False
                        PanelGeneral.Visible = True
                    End If
                End If


                ' Trunk mode works on the single SIP_TRUNK_CHANNEL, selects the second mode entry
                ' and hides the per-channel tabs and the phone and description fields. Otherwise
                ' the selected tab gives the channel number, defaulting to 0 when no tab is
                ' selected.
                If (m_UseSIPTrunk) Then
                    lblPhoneNumber.Visible = False
                    txtPhoneNumber.Visible = False
                    lblDesc.Visible = False
                    txtDesc.Visible = False

                    cboSIPMode.SelectedIndex = 1

                    m_ChannelNum = SIP_TRUNK_CHANNEL
                    m_LastChannel = m_ChannelNum

                    TabControl1.Visible = False

                    If (TabControl1.TabCount > 0) Then
                        TabControl1.SelectedIndex = 0
                    End If
                Else
                    lblPhoneNumber.Visible = True
                    txtPhoneNumber.Visible = True
                    lblDesc.Visible = True
                    txtDesc.Visible = True

                    cboSIPMode.SelectedIndex = 0

                    If (TabControl1.SelectedTab Is Nothing) Then
                        m_ChannelNum = 0
                    Else
                        m_ChannelNum = TabControl1.SelectedIndex
                    End If

                    m_LastChannel = m_ChannelNum

                    TabControl1.Visible = True
                End If

                ' The port label names the start of a range only for advanced trunks, and it names
                ' audio separately when the device also has video.
                If ((m_UseSIPTrunk) And (m_HasAdvanced)) Then
                    lblRTPAudioPort.Text = "Beginning RTP Port:"
                Else
                    If (m_HasVideo) Then
                        lblRTPAudioPort.Text = "RTP Audio Port:"
                    Else
                        lblRTPAudioPort.Text = "RTP Port:"
                    End If
                End If

                'CtrlTimers is valid for basic and advanced modes
                CanForward = AllowCtrlTimers()
                lblIdleTimeout.Visible = CanForward
                cboIdleTimeout.Visible = CanForward
                lblCallTimer.Visible = CanForward
                cboCallTimer.Visible = CanForward

                ' Tooltips get text only for control-capable devices and are emptied otherwise, so
                ' text from an earlier device is removed.
                If (m_HasControl) Then
                    ToolTipStr = "If SIP Phone communications stop for this duration, the session will end."
                Else
                    ToolTipStr = String.Empty
                End If
                ToolTip1.SetToolTip(lblIdleTimeout, ToolTipStr)
                ToolTip1.SetToolTip(cboIdleTimeout, ToolTipStr)

                If (m_HasControl) Then
                    ToolTipStr = "If SIP Phone session remains active for this duration, the session will end."
                Else
                    ToolTipStr = String.Empty
                End If
                ToolTip1.SetToolTip(lblCallTimer, ToolTipStr)
                ToolTip1.SetToolTip(cboCallTimer, ToolTipStr)

                'FwdBusy only applies to Basic Mode
                CanForward = AllowFwdBusy()
                lblFwdBusy.Visible = CanForward
                txtFwdBusy.Visible = CanForward

                lblRingTimeout.Visible = m_HasRingTimeout
                cboRingTimeout.Visible = m_HasRingTimeout

                ' The forward-busy box takes the original proxy width when the ring-timeout
                ' control shares its row, and the original busy-message width otherwise.
                If (m_HasRingTimeout) Then
                    txtFwdBusy.Width = OldProxyWidth
                Else
                    txtFwdBusy.Width = OldBusyMsgWid
                End If

                lblSIPRecVol.Visible = m_HasRecVol
                lblSIPRecValue.Visible = m_HasRecVol
                tbSIPRecVol.Visible = m_HasRecVol

                lblSIPXmtVol.Visible = m_HasXmtVol
                lblSIPXmtValue.Visible = m_HasXmtVol
                tbSIPXmtVol.Visible = m_HasXmtVol
                If m_HasControl Then
                    ToolTipStr = "Volume of audio sent to SIP Phone."
                Else
                    ToolTipStr = String.Empty
                End If
                ToolTip1.SetToolTip(lblSIPXmtVol, ToolTipStr)
                ToolTip1.SetToolTip(tbSIPXmtVol, ToolTipStr)

                CanForward = AllowCallerID()
                lblCIDName.Visible = CanForward
                txtCIDName.Visible = CanForward
                lblCIDNumber.Visible = CanForward
                txtCIDNumber.Visible = CanForward

                CanForward = AllowVIPChannels()
                lblVIPChannels.Visible = CanForward
                lstVIPChannels.Visible = CanForward
                ' Clearing the list when the feature is absent makes its count 0, so the next
                ' device with VIP channels forces the rebuild above.
                If Not m_HasVIPChannels Then
                    lstVIPChannels.Items.Clear()
                End If

                chkReqDialCode.Visible = AllowTrunkDialCode()
                chkNightRingBasic.Visible = AllowNightRingBasic()

                CanForward = AllowNightRingGroup()
                lblNightRingGroup.Visible = CanForward
                cboNightRingGroup.Visible = CanForward

                CanForward = AllowNightRingTone()
                lblNightRingTone.Visible = CanForward
                cboNightRingTone.Visible = CanForward

                CanForward = AllowNightRingOffset()
                lblNightRingOffset.Visible = CanForward
                lblNightRingOffsetValue.Visible = CanForward
                tbNightRingOffset.Visible = CanForward

                CanForward = AllowCallPriority()
                If (m_UseSIPTrunk) Then
                    lblCallPriority.Text = "Call Priority:"
                Else
                    lblCallPriority.Text = "Channel Priority"
                End If

                lblCallPriority.Visible = CanForward
                cboCallPriority.Visible = CanForward

                chkPreAnnBasic.Visible = m_HasPreAnnBasic

                lblAutoDest.Visible = m_HasAutoDest
                txtAutoDest.Visible = m_HasAutoDest

                CanForward = UseSecAutoDest()
                lblSecAutoDest.Visible = CanForward
                txtSecAutoDest.Visible = CanForward

                ' The channel 1 and channel 2 labels apply only when the secondary destination is
                ' shown and trunk multi-destination is active. Every other case restores the
                ' standard labels, so switching devices never leaves the trunk wording behind.
                If (CanForward) AndAlso (UseTrunkMultiDest()) Then
                    'Trunk Dual Dest changes the way these labels act to the following:
                    '   Only when Trunk Dual Dest is enabled
                    '       - label2 should become: "VIP Channel 1 Auto Dest"
                    '       - label4 should become: "VIP Channel 2 Auto Dest"
                    lblAutoDest.Text = "VIP Channel 1 Auto Dest:"
                    lblSecAutoDest.Text = "VIP Channel 2 Auto Dest:"
                Else
                    lblAutoDest.Text = "Auto Destination:"
                    lblSecAutoDest.Text = "Sec Auto Destination:"
                End If

                lblRelayTone.Visible = m_ShowRelayTone
                cboRelayTone.Visible = m_ShowRelayTone

                'video
                lblRTPVideoPort.Visible = m_HasVideo
                txtRTPVideoPort.Visible = m_HasVideo
                lblRTPVideoPayload.Visible = m_HasVideo
                cboRTPVideoPayload.Visible = m_HasVideo

                lblStrobeGroup.Visible = m_HasStrobeVals
                cboStrobeGroup.Visible = m_HasStrobeVals
                chkSendAudio.Visible = m_HasStrobeVals

                lblBusyMessage.Visible = m_HasBusyVals
                cboBusyMessage.Visible = m_HasBusyVals

                lblRealm.Visible = m_HasRegVals
                txtRealm.Visible = m_HasRegVals
                lblOutboundProxy.Visible = m_HasRegVals
                txtOutboundProxy.Visible = m_HasRegVals
                lblOutboundPort.Visible = m_HasRegVals
                txtOutboundPort.Visible = m_HasRegVals

                lblOptionsTimer.Visible = m_HasOptTimers
                txtOptionsTimer.Visible = m_HasOptTimers
                lblKeepAlive.Visible = m_HasOptTimers
                txtKeepAlive.Visible = m_HasOptTimers

                chkSRTP.Visible = m_HasSRTP
                cboEncryptMedia.Visible = m_HasSRTP

                ' The max-calls combo swaps between the same two original widths as txtFwdBusy,
                ' this time keyed on SRTP.
                If (m_HasSRTP) Then
                    cboMaxCalls.Width = OldProxyWidth
                Else
                    cboMaxCalls.Width = OldBusyMsgWid
                End If

                ' SetupForAskGroup also checks m_HasAdvanced, so the ask-group box can appear only
                ' on advanced devices.
                If Not SetupForAskGroup(m_HasAskGroup) Then
                    ValidRow = False
                End If

                chkDNSSrv.Visible = m_HasBackups
                chkVOXSilence.Visible = DEVINFO(m_DevType).SIPVOXSilence.HasFeature(m_VersObj)

                ' since some of these settings may be provided by informacast on the back end, set a warning is InformaCast is on
                If (m_FeatSet IsNot Nothing) AndAlso (DEVINFO(m_DevType).IC_Main.HasFeature(m_FeatSet, m_VersObj) AndAlso DEVINFO(m_DevType).IC_SIPSupport.HasFeature(m_FeatSet, m_VersObj) AndAlso dbAccess.ICMain_GetItem(m_MacNum, ICMainItem) AndAlso (ICMainItem.ICEnabled And ICMainItem.ConfigSIP)) Then
                    GroupBoxSIP.Text = "Some settings might be provided by the InformaCast Server"
                End If
            End If

            Return ValidRow

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Runs on success, failure and exception alike, so control positions always match
            ' whatever visibility was chosen before the exit.
            SetControlLocations()
            m_IgnoreClicks = OldClick
        End Try
    End Function

    ''' <summary>
    ''' The checkbox and the "Static" label need both the advanced level and the ask-group flag. Any
    ''' other combination hides the box and uses the plain label.
    ''' </summary>
    Private Function SetupForAskGroup(AllowAskGroup As Boolean) As Boolean
        Try

            If m_HasAdvanced And AllowAskGroup Then
                chkAskGroup.Visible = True
                lblGroups.Text = "Static Audio Groups:"
            Else
                chkAskGroup.Visible = False
                lblGroups.Text = "Audio Groups:"
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetupForTransport() As Boolean

        Try

            ' Reads m_CurrTransport, so it must run after SetupTransport has set it. With TLS,
            ' certificate validation is shown and txtRealm gets its initial width; otherwise
            ' txtRealm matches txtSecret's width.
            If TlsTransportActive() Then
                chkValidateCert.Visible = True
                txtRealm.Width = m_InitRealmWidth
            Else
                chkValidateCert.Visible = False
                txtRealm.Width = txtSecret.Width
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Offers 1 through NumValues calls, where NumValues is the active SIP channel count minus the
    ''' current channel index and is never below 1. With 4 channels on channel 1 the list holds 1, 2
    ''' and 3. On the trunk channel, or without the feature, it holds just 1 and stays hidden.
    ''' </summary>
    Private Function SetupMaxCallsCombo() As Boolean
        Dim CanForward As Boolean
        Dim Ix As Integer
        Dim NumValues As Integer = 1

        Try
            If Not (m_ChannelNum = SIP_TRUNK_CHANNEL) Then
                If AllowMaxCalls() Then
                    CanForward = True

                    NumValues = m_NumSIPChannels - m_ChannelNum

                    If NumValues <= 0 Then
                        NumValues = 1
                    End If
                End If
            End If

            ' The items are rebuilt only when the count changes, but the first entry is selected
            ' every time.
            If cboMaxCalls.Items.Count <> NumValues Then
                cboMaxCalls.BeginUpdate()
                cboMaxCalls.Items.Clear()

                For Ix = 1 To NumValues
                    cboMaxCalls.Items.Add(Ix)
                Next
            End If

            cboMaxCalls.SelectedIndex = 0

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            cboMaxCalls.EndUpdate()
            ' Visibility is set in Finally, so the combo and its label are hidden even when
            ' filling fails.
            cboMaxCalls.Visible = CanForward
            lblMaxCalls.Visible = CanForward

        End Try
    End Function

    ''' <summary>
    ''' The forward button is shown only with the intercom-forward feature. It is drawn in
    ''' USED_COLOR when the device already has forward entries and in the system text colour
    ''' otherwise; a hidden button is also reset to the default colour.
    ''' </summary>
    Private Sub SetupSIPForwardState(ByVal FeatSet As FeatureSet, ByVal VersObj As Version)
        Dim Count As Integer

        Try
            If (DEVINFO(m_DevType).SIPIntercomFwd.HasFeature(FeatSet, VersObj)) Then
                cmdSIPForward.Visible = True
                '#2092 verify if a legacy forward has been made and if so highlight button text
                Count = dbAccess.SIPIntercom_GetNumEntries(m_MacNum)
                If (Count > 0) Then
                    cmdSIPForward.ForeColor = USED_COLOR 'active
                Else
                    cmdSIPForward.ForeColor = System.Drawing.SystemColors.ControlText
                End If
            Else
                cmdSIPForward.Visible = False
                cmdSIPForward.ForeColor = System.Drawing.SystemColors.ControlText
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

#End Region

#Region "Transport Defaults"

    ''' <summary>
    ''' Fills the Transports list if it's not loaded and
    ''' selects the correct transport for the current box.
    ''' </summary>
    ''' <param name="FeatSet"></param>
    ''' <param name="VersObj"></param>
    ''' <returns>False if fails</returns>
    Private Function SetupTransport(ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean
        Dim RetVal As Boolean
        Dim TransportCnt As Integer
        Dim HasTLS As Boolean
        Dim DoFill As Boolean
        Dim PropItem As dbProperties = Nothing

        Try
            ' Three transports are always offered, and TLS is added as a fourth when the device
            ' supports it. The combo is refilled only when its count differs from the expected 3
            ' or 4, which keeps an unchanged list and its items.
            RetVal = True

            TransportCnt = 3

            If (DEVINFO.IsValidDevice(m_DevType)) AndAlso (DEVINFO(m_DevType).SIP_TLSTransport.HasFeature(FeatSet, VersObj)) Then
                HasTLS = True
                TransportCnt += 1
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)

        Finally
            If (cboTransport.Items.Count <> TransportCnt) Then
                DoFill = True
            End If
        End Try

        If (DoFill) Then
            Try
                cboTransport.BeginUpdate()
                cboTransport.Items.Clear()

                cboTransport.Items.Add(New clsItemForList(SIPTransports.TcpUdpInUdpOut, "Accept: TCP + UDP, Originate: UDP"))
                cboTransport.Items.Add(New clsItemForList(SIPTransports.UdpInUdpOut, "Accept: UDP, Originate: UDP"))
                cboTransport.Items.Add(New clsItemForList(SIPTransports.TcpUdpInTcpOut, "Accept: TCP + UDP, Originate: TCP"))

                If (HasTLS) Then
                    cboTransport.Items.Add(New clsItemForList(SIPTransports.TlsInTlsOut, "Accept: TLS, Originate: TLS"))
                End If

            Catch ex As Exception
                RetVal = False
                Trace.WriteLine(ex.ToString)

            Finally
                cboTransport.EndUpdate()

            End Try

        End If

        Try
            ' The selection falls back to the first entry when transport choice is unavailable or
            ' the properties cannot be read, and those fallbacks keep RetVal True. A stored value
            ' that is not in the list, such as TLS on a device without it, clears RetVal, leaves
            ' no selection and sets m_CurrTransport to -1.
            m_CurrTransport = SIPTransports.TcpUdpInUdpOut

            If (Not m_HasTransport) Then
                If (Not SelectComboByValue(cboTransport, SIPTransports.TcpUdpInUdpOut)) Then
                    'leave the RetVal as True
                End If
            ElseIf (Not dbAccess.Properties_GetItem(PropItem, m_MacNum)) Then
                If (Not SelectComboByValue(cboTransport, SIPTransports.TcpUdpInUdpOut)) Then
                    'leave the RetVal as True
                End If
            Else
                If (SelectComboByValue(cboTransport, PropItem.SIPTransport)) Then
                    m_CurrTransport = CType(PropItem.SIPTransport, SIPTransports)
                Else
                    RetVal = False
                    m_CurrTransport = CType(-1, SIPTransports)
                    cboTransport.SelectedIndex = -1
                End If
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)

        Finally
            ' SetupForTransport runs only after m_CurrTransport is final, so the TLS-dependent
            ' controls follow the selection even after an exception. Scrolling resets to the top
            ' only when the panel's visibility actually changes.
            SetupForTransport()

            If (PanelTransport.Visible <> m_HasTransport) Then
                'only if the transport panel has changed visibility do we need to reset the scroll bars
                PanelTransport.Visible = m_HasTransport
                Me.AutoScrollPosition = New System.Drawing.Point(0, 0)
            End If
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Display a trackbar value on its associated UI label
    ''' </summary>
    ''' <param name="tBar"></param>
    ''' <param name="lblValue"></param>
    Private Sub SetVolumeLabel(ByVal tBar As TrackBar, ByVal lblValue As Label)
        Dim Value As Integer

        Try
            ' Positive values get a leading plus while zero and negatives print as they are: 5
            ' gives "+5", 0 gives "0" and -3 gives "-3".
            Value = tBar.Value
            If (Value <= 0) Then
                lblValue.Text = CStr(Value)
            Else
                lblValue.Text = "+" & CStr(Value)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Determine if the transport is TLS
    ''' </summary>
    ''' <returns></returns>
    Private Function TlsTransportActive() As Boolean
        Dim RetVal As Boolean

        ' Requires transport selection to be allowed as well as TLS. When m_CurrTransport is -1
        ' after a failed selection, the result is False.
        If (m_HasTransport) And (m_CurrTransport = SIPTransports.TlsInTlsOut) Then
            RetVal = True
        Else
            RetVal = False
        End If

        Return RetVal
    End Function

    Private Function UseSecAutoDest() As Boolean
        Dim RetVal As Boolean

        ' Only basic-level devices qualify. The secondary destination is used when it has its own
        ' feature, or when trunk multi-destination is active.
        If Not m_HasAdvanced Then

            If (m_HasSecAutoDest = True) Then
                RetVal = True
            ElseIf (UseTrunkMultiDest() = True) Then
                RetVal = True
            End If
        End If
        Return RetVal
    End Function

    Private Function UseTrunkMultiDest() As Boolean
        Dim RetVal As Boolean

        If Not m_HasAdvanced Then

            ' Requires the basic level, the multi-destination feature and trunk mode in use.
            ' m_TrunkMultiDest itself is set only when the auto-destination feature exists.
            If (m_TrunkMultiDest = True) And (m_UseSIPTrunk = True) Then
                RetVal = True
            End If
        End If

        Return RetVal
    End Function

#End Region

End Class
