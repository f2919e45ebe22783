' Builds the per-channel settings screen of the form. It blanks the screen before loading, then
' decides which controls a chosen channel shows and where they sit, and finally words the volume
' labels. InitForLoadData clears the shared m_ flags and the field contents. InitForChannel
' recomputes those flags from the device type, firmware version and feature set, and fetches the
' channel, input, VIP phone and hunt-group records through its ByRef parameters. It reads them
' again as it toggles visibility, positions and tooltips. InitForChannel relies on m_MacNum,
' m_ChannelNum, m_FeatSet, m_HasSerialCards, m_LastCardNum and m_LastPortNum already being set.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VCSDevice

Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False if the channel record is missing, the VPH lists fail to fill, the VIP phone
    ''' record is missing, the serial-card path finds no card item, or an exception is thrown. In
    ''' all other cases it returns True. Every failing lookup still lets the layout run to the end,
    ''' so the screen is laid out even when data is absent. The ByRef records are cleared first, so
    ''' the caller never sees records left over from an earlier channel.
    ''' </summary>
    Private Function InitForChannel(ByVal BoxRec As dbBox, ByRef ChannelRec As dbChannel, _
                                    ByRef InputRec As dbInput, ByRef VoipPhoneRec As dbVoipPhone, _
                                    ByRef HuntRecs As List(Of dbHuntGroup)) As Boolean

        ' HideCheck is never reassigned, so chkVoiceAnnounce always stays hidden and
        ' chkDisableSpeaker always takes the m_CheckLeft2 position.
        Dim HideCheck As Boolean = False

        Dim b As Boolean
        Dim e As Boolean
        Dim s As Boolean
        Dim AutoDest As Boolean
        Dim SecAutoDest As Boolean
        ' Any shown copyable feature sets CanCopy to True, and nothing sets it back to False. The
        ' Finally block applies it to cmdCopy even after an exception, so the button reflects the
        ' features found before the failure.
        Dim CanCopy As Boolean
        ' ShortVols becomes True when either external volume row is shown. The receive, transmit
        ' and page volume bars then use the short width and the shifted value-label position.
        Dim ShortVols As Boolean

        Dim DispPage As Integer
        Dim NextLeft As Integer
        Dim HVer As System.Version
        Dim CurCard As VCSDevice.CardItem
        Dim NewErrMsg As String

        Try

            ' ---------------------------------------
            ' Initializes the screen display for a single channel.
            ' Can be called from multiple places.
            '
            '----------------------------------------/

            b = True
            CanCopy = False

            ' Every capability flag is reset, so a flag set for the previous channel cannot carry
            ' over when this method runs again for another channel.
            m_HasVPH = False
            m_HideTB = False
            m_PageOnlyChannel = False
            m_AllowStealthMode = False
            m_HasCallerID = False
            m_HasLinkedInput = False
            m_HasSupervise = False
            m_HasPrivacyTone = False
            m_HasPreAnnounce = False
            m_UseAutoDestValues = False
            ChannelRec = Nothing
            InputRec = Nothing
            VoipPhoneRec = Nothing
            HuntRecs = Nothing
            rbTalkback.Enabled = True

            ' A mode of 0 means the mode is not decided yet. Each later stage runs only while it
            ' is still 0, which gives this priority: page-only channel, then the line-out flag,
            ' then the one-way rules. If nothing sets it, talkback is used.
            Dim NewMode As DeviceEnums.ChannelModes = 0
            m_ChannelMode = 0
            m_ConfigStyle = 0

            ' BoxRec is dereferenced here, so a Nothing box throws and ends in the Catch with a
            ' False result. DispPage indexes DEVINFO for every capability query below.
            DispPage = BoxRec.DevType
            HVer = BoxRec.GetVersion()

            ' A missing channel record marks failure, but the method carries on. Each later use of
            ' ChannelRec checks for Nothing first.
            If Not dbAccess.Channels_GetItem(ChannelRec, m_MacNum, m_ChannelNum) Then
                b = False
                ChannelRec = Nothing
            End If

            m_ConfigStyle = DEVINFO(DispPage).GetInputConfigStyle(m_FeatSet, HVer)
            m_AllowStealthMode = DEVINFO(DispPage).AllowStealthMode(m_FeatSet, HVer)
            m_HasVPH = DEVINFO(DispPage).AllowVPH(m_FeatSet, HVer)

            ' When VPH is not allowed the panel is hidden and sent behind the other controls.
            ' Otherwise it is brought to the front, and copying is enabled.
            If Not m_HasVPH Then
                PanelVPH.Visible = False
                PanelVPH.SendToBack()
            Else
                CanCopy = True

                ' The VPH lists are filled only while m_VPHListsFilled is False, and a failed fill
                ' makes the whole result False.
                If Not m_VPHListsFilled Then
                    If Not FillListsForVPH() Then
                        b = False
                    End If
                End If

                PanelVPH.Visible = True
                PanelVPH.BringToFront()

                ' The VIP phone record is looked up by MAC number only, not by channel.
                If Not dbAccess.VoipPhone_GetItem(m_MacNum, VoipPhoneRec) Then
                    b = False
                    VoipPhoneRec = Nothing
                End If


            End If

            ' A page-only channel is one whose number appears in the GB_PageOnlyChans values. For
            ' example, with values {3, 4}, channel 3 hides the talkback controls, loses stealth
            ' mode and gets LineLevel mode when line-out toggling is allowed, or OneWay mode when
            ' it is not.
            If Not (m_FeatSet Is Nothing) Then
                If DEVINFO(DispPage).PageOnlyChans.HasFeature(m_FeatSet, HVer) Then
                    Dim PageChans As HashSet(Of Integer) = m_FeatSet.GetFeatStringValues(FeatureTypes.GB_PageOnlyChans)
                    If PageChans.Contains(m_ChannelNum) Then
                        m_HideTB = True
                        m_PageOnlyChannel = True
                        m_AllowStealthMode = False
                        If DEVINFO(DispPage).AllowLineOutToggle(m_FeatSet, HVer) Then
                            NewMode = ChannelModes.LineLevel
                        Else
                            NewMode = ChannelModes.OneWay
                        End If
                    End If
                End If
            End If

            ' The line-out flag is read only when the device allows toggling line-out and a
            ' channel record exists. It also hides the talkback controls.
            If NewMode = 0 Then
                If DEVINFO(DispPage).AllowLineOutToggle(m_FeatSet, HVer) Then
                    If Not (ChannelRec Is Nothing) Then
                        If ChannelRec.LineOutFlag Then
                            m_HideTB = True
                            NewMode = ChannelModes.LineLevel
                        End If
                    End If
                End If
            End If

            If NewMode = 0 Then
                ' In Dual mode the one-way flag comes from the box when OneWayGlobal is set, and
                ' from the channel record when it is not. If the needed record is Nothing, s keeps
                ' its default of False and talkback stays.
                Select Case DEVINFO(DispPage).OneWayMode
                    Case OneWayModes.Dual
                        If DEVINFO(DispPage).AllowOneWayToggle(HVer) Then

                            If DEVINFO(DispPage).OneWayGlobal Then
                                If Not (BoxRec Is Nothing) Then
                                    s = BoxRec.OneWayFlag
                                End If
                            Else
                                If Not (ChannelRec Is Nothing) Then
                                    s = ChannelRec.OneWayFlag
                                End If
                            End If

                            If s Then
                                m_HideTB = True
                                NewMode = ChannelModes.OneWay
                            End If
                        End If

                    ' FixedOW always forces one-way, whatever the flags say. m_HideTB is not set
                    ' here, so controls gated on it stay visible.
                    Case OneWayModes.FixedOW
                        s = True
                        NewMode = ChannelModes.OneWay
                End Select

            End If

            ' The Case Else also covers mode 0, so an undecided mode selects talkback.
            Select Case NewMode
                Case ChannelModes.OneWay
                    rbTalkback.Checked = False
                    rbLineOut.Checked = False
                    rbOneWay.Checked = True

                Case ChannelModes.LineLevel
                    rbTalkback.Checked = False
                    rbOneWay.Checked = False
                    rbLineOut.Checked = True

                Case Else
                    rbOneWay.Checked = False
                    rbLineOut.Checked = False
                    rbTalkback.Checked = True

            End Select

            m_ChannelMode = NewMode
            ' The talkback button is disabled only for page-only channels, so the user cannot
            ' switch them back to talkback.
            rbTalkback.Enabled = CBool(IIf(m_PageOnlyChannel, False, True))

            ' Without serial cards every feature comes from the device description. With serial
            ' cards the supervision, input and group-member features come from the card item at
            ' m_LastCardNum and m_LastPortNum.
            If Not (m_HasSerialCards) Then
                m_HasPrivacyTone = DEVINFO(DispPage).HasChannelPrivacyTone
                m_HasPreAnnounce = DEVINFO(DispPage).ChannelPreAnnounce.HasFeature(HVer)
                m_HasCallerID = DEVINFO(DispPage).AllowChannelCID(m_FeatSet, HVer)

                If DEVINFO(DispPage).HasSpkrSupervision(m_FeatSet, HVer) Then
                    m_HasSupervise = True
                End If

                If DEVINFO(DispPage).GroupMembers.HasFeature(HVer) Then
                    CanCopy = True
                End If

            ElseIf HaveValidChannel() Then
                CurCard = GetCardItem(m_LastCardNum)

                If Not CurCard Is Nothing Then
                    m_HasSupervise = CurCard.IsSupervised

                    If CurCard.HasInput(m_LastPortNum) Then
                        m_HasPrivacyTone = DEVINFO(DispPage).HasChannelPrivacyTone
                        m_HasPreAnnounce = DEVINFO(DispPage).ChannelPreAnnounce.HasFeature(HVer)
                        m_HasCallerID = DEVINFO(DispPage).AllowChannelCID(m_FeatSet, HVer)

                        ' The input is looked up with 0 as its second key. When no input record
                        ' exists, the input still counts as linked. When a record exists, it
                        ' counts as linked if the device cannot detach inputs; otherwise the
                        ' record's IsAutoLinked decides.
                        If Not dbAccess.Inputs_GetItem(InputRec, m_MacNum, 0, m_ChannelNum) Then
                            m_HasLinkedInput = True
                            InputRec = Nothing
                        Else
                            If Not DEVINFO(DispPage).CanDetachInputs.HasFeature(HVer) Then
                                m_HasLinkedInput = True
                            Else
                                m_HasLinkedInput = InputRec.IsAutoLinked()
                            End If
                        End If
                    End If

                    If DEVINFO(DispPage).GroupMembers.HasFeature(HVer) Then
                        If CurCard.HasGroupMems(m_LastPortNum) Then
                            CanCopy = True
                        End If
                    End If

                    ' Hunt groups are loaded only for a linked input while m_UseHuntGroups is set.
                    ' A failed lookup leaves HuntRecs as Nothing without making the result False.
                    If m_HasLinkedInput And m_UseHuntGroups Then
                        If Not dbAccess.HuntGroups_GetItems(m_MacNum, m_ChannelNum, HuntRecs) Then
                            HuntRecs = Nothing
                        End If
                    End If
                Else
                    ' A valid channel whose card item cannot be found makes the result False.
                    b = False
                End If
            End If

            ' With serial cards, the primary and the secondary auto-destination controls both
            ' follow the linked-input flag.
            If m_HasSerialCards Then
                ' Only display linked input settings for now...
                AutoDest = m_HasLinkedInput
                SecAutoDest = AutoDest

                If m_HasLinkedInput Then
                    CanCopy = True
                End If

                SetAutoDestControls(AutoDest, SecAutoDest)
            Else
                ' Without serial cards, auto-destination depends on the device and the channel
                ' number. The secondary control is checked only when the primary one is allowed,
                ' so it is never shown alone.
                m_UseAutoDestValues = DEVINFO(DispPage).ChannelHasAutoDest(m_ChannelNum, m_FeatSet, HVer)
                AutoDest = m_UseAutoDestValues

                If AutoDest Then
                    CanCopy = True

                    SecAutoDest = DEVINFO(DispPage).ChannelSecAutoDest.HasFeature(m_FeatSet, HVer)
                    If SecAutoDest Then
                        CanCopy = True
                    End If

                End If

                SetAutoDestControls(AutoDest, SecAutoDest)
            End If

            ' From here on, e is reused as the visibility flag of one control group after another.
            ' Each shown group also enables copying.
            e = m_HasLinkedInput
            lblAccessLevel.Visible = e
            cboAccessLevel.Visible = e
            lblAccessNight.Visible = e
            cboAccessNight.Visible = e
            If e Then
                CanCopy = True
            End If

            e = (m_HasLinkedInput And HideCheck)
            chkVoiceAnnounce.Visible = e
            If e Then
                CanCopy = True
            End If

            ' chkDisableSpeaker moves to the third column only when the voice-announce box is
            ' shown. Because HideCheck is False, it stays in the second column.
            chkDisableSpeaker.Left = CInt(IIf(e, m_CheckLeft3, m_CheckLeft2))
            e = DEVINFO(DispPage).ChannelDisableSpeaker.HasFeature(HVer)
            If e Then
                CanCopy = True
            End If
            chkDisableSpeaker.Visible = e

            ' Auto-answer is hidden for a linked input, and is shown for an unlinked one only when
            ' the device supports it.
            If m_HasLinkedInput Then
                e = False
            Else
                ' We'd use the linked input setting normally...
                e = DEVINFO(DispPage).ChannelAutoAnswer.HasFeature(HVer)
            End If
            chkAutoAnswer.Visible = e
            If e Then
                CanCopy = True
            End If

            e = m_HasSupervise
            chkSuperSpeaker.Visible = e
            If e Then
                CanCopy = True
            End If

            e = (m_HasSupervise And m_HasLinkedInput)
            chkSuperInput.Visible = e
            If e Then
                CanCopy = True
            End If

            ' Both feature branches give the same third-column position. Only devices with neither
            ' ringback nor incomplete-message support keep the supervision boxes in the second
            ' column.
            If DEVINFO(DispPage).ChannelRingbackTone.HasFeature(HVer) Then
                chkSuperInput.Left = m_CheckLeft3
                chkSuperSpeaker.Left = m_CheckLeft3
            ElseIf DEVINFO(DispPage).ChannelIncompleteMsg.HasFeature(HVer) Then
                chkSuperInput.Left = m_CheckLeft3
                chkSuperSpeaker.Left = m_CheckLeft3
            Else
                chkSuperInput.Left = m_CheckLeft2
                chkSuperSpeaker.Left = m_CheckLeft2
            End If

            e = False
            If m_HasSupervise Then
                If DEVINFO(DispPage).LineSuper_Main.HasFeature(m_FeatSet, HVer) Then
                    e = True
                End If
            End If
            cmdSuperSettings.Visible = e
            ' The supervision settings button sits 5 pixels right of chkSuperSpeaker, so this line
            ' must follow the positioning above.
            cmdSuperSettings.Left = chkSuperSpeaker.Left + chkSuperSpeaker.Width + 5

            e = m_HasCallerID
            lblCIDName.Visible = e
            txtCIDName.Visible = e
            lblCIDNumber.Visible = e
            txtCIDNumber.Visible = e

            e = DEVINFO(DispPage).HasChannelFwdBusy
            If e Then
                CanCopy = True
            End If
            lblFwdBusy.Visible = e
            txtFwdBusy.Visible = e

            e = DEVINFO(DispPage).ChannelFwdNoAnswer.HasFeature(m_FeatSet, HVer)
            If e Then
                CanCopy = True
            End If
            lblFwdNoAnswer.Visible = e
            txtFwdNoAnswer.Visible = e
            cboNumRings.Visible = e

            e = DEVINFO(DispPage).ChannelNoFwdTimeout.HasFeature(m_FeatSet, HVer)
            If e Then
                CanCopy = True
            End If
            lblNoFwdTimeout.TextAlign = ContentAlignment.MiddleRight
            lblNoFwdTimeout.Visible = e
            cboNoFwdTimeout.Visible = e

            ' When the no-forward timeout is shown, the ring-count combo and the no-answer field
            ' get their initial geometry back. Otherwise the combo moves into the timeout combo's
            ' place and the field shrinks to fit. For example, a busy-field width of 200 and a
            ' combo width of 50, with 5 scaling to 5, give 200 - 50 - 5 = 145.
            If e Then
                cboNumRings.Left = m_InitRingsLeft
                txtFwdNoAnswer.Width = m_InitFwdWidth
            Else
                cboNumRings.Left = cboNoFwdTimeout.Left
                txtFwdNoAnswer.Width = txtFwdBusy.Width - cboNumRings.Width - m_Scaler.ScaleWidthByCurrent(5)
            End If

            e = DEVINFO(DispPage).HasVolume(m_FeatSet, HVer, VolumeTypes.ExtRecVol)
            ' External receive volume is hidden on channels with hidden talkback controls, but
            ' external transmit volume is not.
            e = e And (Not (m_HideTB))
            If e Then
                CanCopy = True
            End If
            ShortVols = e Or ShortVols
            lblExtRecVol.Visible = e
            tbExtRecVol.Visible = e
            lblExtRecValue.Visible = e

            e = DEVINFO(DispPage).HasVolume(m_FeatSet, HVer, VolumeTypes.ExtXmtVol)
            If e Then
                CanCopy = True
            End If
            ShortVols = e Or ShortVols
            lblExtXmtVol.Visible = e
            tbExtXmtVol.Visible = e
            lblExtXmtValue.Visible = e

            e = DEVINFO(DispPage).HasVolume(m_FeatSet, HVer, VolumeTypes.RecVol)
            e = e And (Not (m_HideTB))
            If e Then
                CanCopy = True
            End If
            lblRecVol.Visible = e
            tbRecVol.Visible = e
            lblRecValue.Visible = e

            ' The bar widths must be set after both external volume checks, because they decide
            ' ShortVols.
            tbRecVol.Width = CInt(IIf(ShortVols, m_ShortVolWidth, m_LongVolWidth))
            lblRecValue.Left = CInt(IIf(ShortVols, m_ShortVolValueLeft, m_LongVolValueLeft))

            ' Transmit volume and, further down, the timers are always shown when VPH is allowed,
            ' whatever the device's own feature flags say.
            e = (m_HasVPH OrElse DEVINFO(DispPage).HasVolume(m_FeatSet, HVer, VolumeTypes.XmtVol))
            If e Then
                CanCopy = True
            End If
            lblXmtVol.Visible = e
            tbXmtVol.Visible = e
            lblXmtValue.Visible = e

            tbXmtVol.Width = CInt(IIf(ShortVols, m_ShortVolWidth, m_LongVolWidth))
            lblXmtValue.Left = CInt(IIf(ShortVols, m_ShortVolValueLeft, m_LongVolValueLeft))

            ' Without VPH the tooltip text is empty, which clears any VIP Phone tooltip left from
            ' an earlier channel.
            NewErrMsg = CStr(IIf(m_HasVPH, "Volume of audio sent to VIP Phone.", String.Empty))
            ToolTip1.SetToolTip(lblXmtVol, NewErrMsg)
            ToolTip1.SetToolTip(tbXmtVol, NewErrMsg)

            e = DEVINFO(DispPage).HasVolume(m_FeatSet, HVer, VolumeTypes.PageVol)
            If e Then
                CanCopy = True
            End If
            lblPageVol.Visible = e
            tbPageVol.Visible = e
            lblPageValue.Visible = e

            tbPageVol.Width = CInt(IIf(ShortVols, m_ShortVolWidth, m_LongVolWidth))
            lblPageValue.Left = CInt(IIf(ShortVols, m_ShortVolValueLeft, m_LongVolValueLeft))

            ' With page volume shown, the check panel is aligned to the bottom of PanelControls.
            ' Without it, the panel moves up into the page-volume row.
            If e Then
                PanelChecks.Top = PanelControls.Height - PanelChecks.Height
            Else
                PanelChecks.Top = tbPageVol.Top
            End If

            e = m_HasPreAnnounce
            ' The label text is chosen before the visibility test, so it is correct whenever the
            ' box becomes visible.
            chkPreAnnounce.Text = CStr(IIf(m_HasSerialCards, "Handsfree Pre-Announce:", "Pre-Announce Tone:"))
            If e Then
                CanCopy = True
            End If
            chkPreAnnounce.Visible = e

            e = (m_HasPrivacyTone And Not (m_HideTB))
            If e Then
                CanCopy = True
            End If
            chkPrivacyTone.Visible = e

            e = DEVINFO(DispPage).ChannelRingbackTone.HasFeature(HVer)
            e = e And (Not (m_HideTB))
            If e Then
                CanCopy = True
            End If
            chkRingbackTone.Visible = e

            e = DEVINFO(DispPage).ChannelIncompleteMsg.HasFeature(HVer)
            e = e And (Not (m_HideTB))
            If e Then
                CanCopy = True
            End If
            chkIncompleteMsg.Visible = e


            e = (m_HasVPH OrElse DEVINFO(DispPage).ChannelTimers.HasFeature(HVer))
            If e Then
                CanCopy = True
            End If
            lblIdleTimeout.Visible = e
            cboIdleTimeout.Visible = e
            lblCallTimer.Visible = e
            cboCallTimer.Visible = e

            NewErrMsg = CStr(IIf(m_HasVPH, "If VIP Phone communications stop for this duration, the session will end.", String.Empty))
            ToolTip1.SetToolTip(lblIdleTimeout, NewErrMsg)
            ToolTip1.SetToolTip(cboIdleTimeout, NewErrMsg)

            NewErrMsg = CStr(IIf(m_HasVPH, "If VIP Phone session remains active for this duration, the session will end.", String.Empty))
            ToolTip1.SetToolTip(lblCallTimer, NewErrMsg)
            ToolTip1.SetToolTip(cboCallTimer, NewErrMsg)

            e = DEVINFO(DispPage).ChannelAutoDTMF.HasFeature(HVer)
            If e Then
                CanCopy = True
            End If
            lblAutoDTMF.Visible = e
            txtAutoDTMF.Visible = e

            e = DEVINFO(DispPage).RingTones.HasFeature(m_FeatSet, HVer)
            e = e And (Not (m_HideTB))
            If e Then
                CanCopy = True
            End If
            lblRingTone.Visible = e
            cboRingTone.Visible = e

            ' This depends on e still holding the ring-tone visibility. When the ring-tone combo
            ' is hidden, the codec combo takes the width of txtDialCode.
            cboCodecType.Width = CInt(IIf(e, m_InitCodecWidth, txtDialCode.Width))

            e = DEVINFO(DispPage).HasChannelCodec
            If e Then
                CanCopy = True
            End If
            lblCodecType.Visible = e
            cboCodecType.Visible = e

            e = m_AllowStealthMode
            If e Then
                CanCopy = True
            End If
            chkStealthEnable.Visible = e
            lblStealthPassword.Visible = e
            txtStealthPassword.Visible = e

            ' Position the Dialing Control then line check boxes
            NextLeft = m_CheckLeft1

            e = DEVINFO(DispPage).ChannelDTMFTone.HasFeature(m_FeatSet, HVer)
            If e Then
                CanCopy = True
            End If
            If e Then
                chkDTMFTone.Left = NextLeft
                chkDTMFTone.BringToFront()
                NextLeft = GetNextCheckLeft(NextLeft)
            End If
            chkDTMFTone.Visible = e

            e = DEVINFO(DispPage).DisableCallQueue.HasFeature(m_FeatSet, HVer)
            If e Then
                CanCopy = True
            End If
            If e Then
                chkCallQueue.Left = NextLeft
                chkCallQueue.BringToFront()
                NextLeft = GetNextCheckLeft(NextLeft)
            End If
            chkCallQueue.Visible = e

            e = DEVINFO(DispPage).SecondarySpeaker.HasFeature(m_FeatSet, HVer)
            If e Then
                CanCopy = True
            End If
            If e Then
                chkSecondarySpeaker.Left = NextLeft
                chkSecondarySpeaker.BringToFront()
                NextLeft = GetNextCheckLeft(NextLeft)
            End If
            chkSecondarySpeaker.Visible = e

            ' Devices with long DTMF support accept up to 64 auto-DTMF characters; all others
            ' accept 19.
            If DEVINFO(DispPage).ChannelLongDTMF.HasFeature(HVer) Then
                txtAutoDTMF.MaxLength = 64
            Else
                txtAutoDTMF.MaxLength = 19
            End If

            ' Position the VOX Control then line check boxes
            NextLeft = m_CheckLeft1

            e = DEVINFO(DispPage).HasChannelVOX
            If e Then
                CanCopy = True
            End If
            If e Then
                chkVOX.Left = NextLeft
                chkVOX.BringToFront()
                NextLeft = GetNextCheckLeft(NextLeft)
            End If
            chkVOX.Visible = e


            e = DEVINFO(DispPage).ChannelAuxInput.HasFeature(HVer)
            If e Then
                CanCopy = True
            End If
            If e Then
                chkAuxInput.Left = NextLeft
                chkAuxInput.BringToFront()
                NextLeft = GetNextCheckLeft(NextLeft)
            End If
            chkAuxInput.Visible = e

            e = DEVINFO(DispPage).AllowSIPAnalogFailover(m_FeatSet, HVer)
            If e Then
                CanCopy = True
            End If
            If e Then
                chkAnalogFailover.Left = NextLeft
                chkAnalogFailover.BringToFront()
                NextLeft = GetNextCheckLeft(NextLeft)
            End If
            chkAnalogFailover.Visible = e

            e = DEVINFO(DispPage).HasChannelDNDOverride
            If e Then
                CanCopy = True
            End If
            lblDNDOverride.Visible = e
            cboDNDOverride.Visible = e


            ' Done.....
            InitForChannel = b

            ' Leaving early here still runs the Finally block, which sets cmdCopy.
            Exit Function

        Catch ex As Exception
            ' On an exception the ByRef records may hold whatever was fetched before the failure,
            ' while the result is False.
            Trace.WriteLine(ex.ToString())
            InitForChannel = False

        Finally
            cmdCopy.Enabled = CanCopy

        End Try

    End Function


    ''' <summary>
    ''' Clears the state flags and every entry field, and sets the defaults, before a record's
    ''' values are loaded. Returns False only if an exception is thrown.
    ''' </summary>
    Private Function InitForLoadData() As Boolean

        Try
            ' ---------------------------------------
            ' Initializes the screen display prior to loading values.
            ' Batches all initialization into a sub.
            '----------------------------------------/

            ' Current state info....
            m_LastCode = ""
            m_LastDesc = ""
            ' The device type and channel number are reset to -1 rather than 0.
            m_DevType = -1
            m_ChannelNum = -1

            ' m_UseHuntGroups and m_AuxInputLimits are reset here, but InitForChannel does not
            ' reset them, so their values must come from code that runs between the two calls.
            m_UseHuntGroups = False
            m_AuxInputLimits = False
            m_HasVPH = False
            m_HideTB = False
            m_PageOnlyChannel = False
            m_AllowStealthMode = False
            m_HasCallerID = False
            m_HasLinkedInput = False
            m_HasSupervise = False
            m_HasPrivacyTone = False
            m_HasPreAnnounce = False
            m_UseAutoDestValues = False
            m_ChannelMode = 0
            m_ConfigStyle = 0


            txtDialCode.Text = ""
            txtDesc.Text = ""
            txtAutoDest.Text = ""
            txtSecAutoDest.Text = ""
            cboAutoDest.Text = ""
            cboSecAutoDest.Text = ""

            txtCIDName.Text = ""
            txtCIDNumber.Text = ""
            txtFwdBusy.Text = ""
            txtFwdNoAnswer.Text = ""
            txtAutoDTMF.Text = ""
            txtPassCode.Text = ""

            chkVOX.Checked = False
            chkPreAnnounce.Checked = False
            chkPrivacyTone.Checked = False
            chkRingbackTone.Checked = False
            chkIncompleteMsg.Checked = False
            chkAuxInput.Checked = False
            chkSuperSpeaker.Checked = False
            chkSuperInput.Checked = False
            chkAutoAnswer.Checked = False
            chkVoiceAnnounce.Checked = False
            chkDisableSpeaker.Checked = False

            chkAnalogFailover.Checked = False
            chkDTMFTone.Checked = False
            chkSecondarySpeaker.Checked = False
            ' The call-queue box defaults to checked, unlike every other check box here, and the
            ' stealth password field gets a non-empty default.
            chkCallQueue.Checked = True
            chkStealthEnable.Checked = False
            txtStealthPassword.Text = "lockdown"

            ' The timer combos start from the normal default constants, shown as text.
            cboIdleTimeout.Text = CStr(DEF_IDLE_TIMEOUT_NORM)
            cboCallTimer.Text = CStr(DEF_CALL_TIMER_NORM)

            ' VIP Phone stuff..
            ClearHuntRows()

            ' Set maxlengths for code entry...
            txtDialCode.MaxLength = CURRENT_CODE_LENGTH
            txtAutoDest.MaxLength = CURRENT_CODE_LENGTH
            txtSecAutoDest.MaxLength = CURRENT_CODE_LENGTH
            txtFwdBusy.MaxLength = CURRENT_CODE_LENGTH
            txtFwdNoAnswer.MaxLength = CURRENT_CODE_LENGTH
            cboAutoDest.MaxLength = CURRENT_CODE_LENGTH
            cboSecAutoDest.MaxLength = CURRENT_CODE_LENGTH
            colDay.MaxInputLength = CURRENT_CODE_LENGTH
            colNight.MaxInputLength = CURRENT_CODE_LENGTH

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Starts from built-in label texts, then applies feature-based prefixes, then any strings from
    ''' the feature set. The Finally block always writes all five labels, so after an exception the
    ''' labels show whatever text was reached. Returns False only on an exception.
    ''' </summary>
    Private Function InitVolumeLabels(ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As System.Version) As Boolean

        Const CallText As String = "Call "
        Const OutputText As String = "Output "

        Dim B As Boolean
        Dim FeatStr As String
        Dim UseAudioText As Boolean
        Dim RecText As String = "Audio Input Volume:"
        Dim XmtText As String = "Audio Output Volume:"
        Dim PageText As String = "Page Output Volume:"
        Dim ExtRecText As String = "External Input Volume:"
        Dim ExtXmtText As String = "External Output Volume:"

        Try

            B = True
            ' Global page volume gives the receive and transmit labels the "Call " prefix, for
            ' example "Call Input Volume:". Without it, a VPH device changes only the transmit
            ' label, to "Output Volume:".
            UseAudioText = DEVINFO(DevType).GlobalPageVol.HasFeature(FeatSet, VersObj)
            If UseAudioText Then
                RecText = CallText & "Input Volume:"
                XmtText = CallText & "Output Volume:"
            ElseIf DEVINFO(DevType).AllowVPH(FeatSet, VersObj) Then
                XmtText = OutputText & "Volume:"
            End If

            If Not FeatSet Is Nothing Then
                ' Each label is overridden only when its feature is present and has a non-blank
                ' string. For example, a GB_RecVol string of "Mic" with the call prefix gives
                ' "Call Input (Mic):".
                If FeatSet.Supports(FeatureTypes.GB_VolumeControls) Then
                    If FeatSet.Contains(FeatureTypes.GB_RecVol) Then
                        FeatStr = FeatSet(FeatureTypes.GB_RecVol).FeatString

                        If Not String.IsNullOrWhiteSpace(FeatStr) Then
                            If UseAudioText Then
                                RecText = String.Format("Call Input ({0}):", FeatStr)
                            Else
                                RecText = String.Format("Audio Input ({0}):", FeatStr)
                            End If
                        End If
                    End If

                    If FeatSet.Contains(FeatureTypes.GB_XmtVol) Then
                        FeatStr = FeatSet(FeatureTypes.GB_XmtVol).FeatString

                        If Not String.IsNullOrWhiteSpace(FeatStr) Then
                            If UseAudioText Then
                                XmtText = String.Format("Call Output ({0}):", FeatStr)
                            Else
                                XmtText = String.Format("Audio Output ({0}):", FeatStr)
                            End If
                        End If
                    End If

                    ' The page and external labels ignore UseAudioText and always use their own
                    ' fixed wording around the feature string.
                    If FeatSet.Contains(FeatureTypes.GB_ChnlPageVol) Then
                        FeatStr = FeatSet(FeatureTypes.GB_ChnlPageVol).FeatString

                        If Not String.IsNullOrWhiteSpace(FeatStr) Then
                            PageText = String.Format("Page Output ({0}):", FeatStr)
                        End If
                    End If

                    If FeatSet.Contains(FeatureTypes.GB_ExtRecVol) Then
                        FeatStr = FeatSet(FeatureTypes.GB_ExtRecVol).FeatString

                        If Not String.IsNullOrWhiteSpace(FeatStr) Then
                            ExtRecText = String.Format("Ext Input ({0}):", FeatStr)
                        End If
                    End If

                    If FeatSet.Contains(FeatureTypes.GB_ExtXmtVol) Then
                        FeatStr = FeatSet(FeatureTypes.GB_ExtXmtVol).FeatString

                        If Not String.IsNullOrWhiteSpace(FeatStr) Then
                            ExtXmtText = String.Format("Ext Output ({0}):", FeatStr)
                        End If
                    End If


                End If

            End If

        Catch ex As Exception
            B = False
            Trace.WriteLine(ex.ToString())

        Finally
            lblRecVol.Text = RecText
            lblXmtVol.Text = XmtText
            lblPageVol.Text = PageText
            lblExtRecVol.Text = ExtRecText
            lblExtXmtVol.Text = ExtXmtText

        End Try

        Return B

    End Function


End Class
