
' Validates the SIP identity dialog before its values are saved, and rewrites text boxes into
' their normalized form as it goes. VerifyLimited checks only the RTP alternate port. VerifyMain
' runs the checks for each section that the device's feature flags enable, in a fixed order, and
' also builds the control-settings record. Both methods guard every step on an empty ErrMsg and a
' False MsgShown, so the first failure skips all later checks. A single message box then reports
' that failure and focus moves to the offending control. MsgShown goes back ByRef so the caller
' knows whether the user has already been told, and an exception is traced while the result stays
' False.
Partial Friend Class frmSIP
	Inherits System.Windows.Forms.Form

#Region "DataTypes"
	Private Enum EncryptTypes
		TypeOptional
		TypeMandatory
	End Enum

	''' <summary>
	''' Holds the address and port of one SIP server, filled by GetPrimaryServerVals or
	''' GetServerRowValues and read by VerifyMain's server checks.
	''' </summary>
	Private Class ServerVals
		Public ServerAddress As String = String.Empty
		Public ServerPort As Integer = 0
		Public AltPort As Integer = 0
	End Class
#End Region

#Region "Methods - Verify"

	''' <summary>
	''' Returns True only when the RTP alternate port passes ValidPort and is even. Outside SIP
	''' trunk mode, it must also not be reported as used by SIPChannels_RTPPortUsed for this MAC and
	''' channel. MsgShown comes back True once a message box has been displayed.
	''' </summary>
	Private Function VerifyLimited(ByVal FromApplyButton As Boolean,
	  ByRef MsgShown As Boolean) As Boolean

		Dim FocusObj As System.Windows.Forms.Control = Nothing
		Dim ErrMsg As String
		Dim S As String
		Dim IntVal As Integer
		Dim ErrTitle As String
		Dim MinPort As Integer
		Dim MaxPort As Integer
		Dim txtRTP As System.Windows.Forms.TextBox

		Try
			' The wait cursor covers the database lookup below, and the Finally block always
			' restores the default.
			Cursor = Cursors.WaitCursor
			' Starting False means any exception or failed check returns False.
			VerifyLimited = False
			MsgShown = False

			ErrMsg = String.Empty

			''
			''	Verify the RTP Alt Port
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then

				MinPort = PORT_MIN
				' RTP ports must be even, and 65534 is the highest even value below the 16-bit
				' limit of 65535.
				MaxPort = 65534

				txtRTP = txtRTPAltPort
				ErrTitle = lblRTPAltPort.Text
				' The label text is reused in the messages with its colon removed, so "RTP Alt
				' Port:" reads as "RTP Alt Port".
				ErrTitle = Replace(ErrTitle, ":", "")

				S = Trim(txtRTP.Text)
				If (Not (ValidPort(S))) Then
					ErrMsg = "The " & ErrTitle & " must be an EVEN number " &
					 "between " & CStr(MinPort) & " and " & CStr(MaxPort) & "."
					FocusObj = txtRTP
				Else
					' Once ValidPort accepts the text, Val and CStr write back the plain number,
					' so an entry of 02000 is shown as 2000.
					IntVal = CInt(Val(S))
					txtRTP.Text = CStr(IntVal)

					' Here 5005 Mod 2 = 1 fails with the same message as an out-of-range value,
					' while 5004 goes on to the clash lookup.
					If ((IntVal Mod 2) <> 0) Then
						ErrMsg = "The " & ErrTitle & " must be an EVEN number " &
						  "between " & CStr(MinPort) & " and " & CStr(MaxPort) & "."
						FocusObj = txtRTP
					Else
						''
						''	Verify that the Port is not used by other extensions
						''	on other channels (if applicable)
						''
						If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
							' The port clash lookup runs only outside SIP trunk mode.
							If (Not (m_UseSIPTrunk)) Then
								If (dbAccess.SIPChannels_RTPPortUsed(m_MacNum, m_ChannelNum, IntVal, m_HasVideo)) Then
									ErrMsg = "The " & ErrTitle & " is already in use by another identity " &
									  "on this device."
									FocusObj = txtRTP
								End If
							End If
						End If
					End If
				End If
			End If

			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				VerifyLimited = True
			Else
				''
				''	There was an error; show the message
				''
				If (Not (MsgShown)) Then
					MsgShown = True
					' The cursor is reset before the modal box so the wait cursor does not hang
					' over it.
					Cursor = Cursors.Default
					MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
				End If

				''
				''	Set the focus (as needed)
				''
				If (FocusObj IsNot Nothing) Then
					' Focus is moved only to an enabled control.
					If (FocusObj.Enabled) Then
						FocusObj.Focus()
					End If
				End If
			End If

		Catch ex As System.Exception
			' The exception is only traced; the result stays False, and MsgShown may still be
			' False, so the caller sees a failure with no message.
			Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End Try

	End Function

	''' <summary>
	''' Runs the full validation and returns True only when every enabled section passes and no
	''' address conflict blocks saving. CtrlRec is cleared on entry and, when m_HasControl is set,
	''' is created and filled from the key combos. A later failure leaves that partly filled record
	''' in CtrlRec, so it is meaningful only when the result is True. FromApplyButton matters only
	''' when the conflict dialog is shown.
	''' </summary>
	Private Function VerifyMain(ByVal FromApplyButton As Boolean,
		  ByRef MsgShown As Boolean,
		  ByRef CtrlRec As VoipDataAccess.DataItems.dbSIPControl) As Boolean

		Dim FocusObj As System.Windows.Forms.Control = Nothing
		Dim ErrMsg As String
		Dim PhoneNumber As String = ""
		Dim PrimarySrv As ServerVals
		Dim ProxyAddress As String = String.Empty
		Dim S As String
		Dim RTPAllowed As Boolean
		Dim IntVal As Integer
		Dim AudioPort As Integer
		Dim VideoPort As Integer
		Dim MinPort As Integer
		Dim MaxPort As Integer
		Dim Index As Integer
		Dim ErrTitle As String
		Dim AutoDest1Nm As String = String.Empty	''	Used to determine uniqueness
		Dim AutoDest2Nm As String = String.Empty	''	Used to determine uniqueness
		Dim tBackup As ServerVals
		Dim txtRTP As System.Windows.Forms.TextBox
		Dim Row As System.Windows.Forms.DataGridViewRow
		Dim Conf As frmSIPConflicts
		' This stays Nothing unless one of the conflict checks near the end supplies a list.
		Dim Conflicts As List(Of VoipDataAccess.DataItems.dbSIPAddress) = Nothing
		Dim AddrType As IPHOST_TYPE

		Try

			Cursor = Cursors.WaitCursor
			VerifyMain = False
			MsgShown = False
			CtrlRec = Nothing
			ErrMsg = ""

			''
			''	Verify the Phone Number
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				' The phone number is checked only outside SIP trunk mode, where a blank number or
				' one failing AllSIPChars leaves RTPAllowed False and raises the required-number
				' error.
				If (Not (m_UseSIPTrunk)) Then
					''	They can enter anything in a SIP Phone Number, which can be everything
					RTPAllowed = False

					S = Trim(txtPhoneNumber.Text)
					txtPhoneNumber.Text = S
					If (S.Length = 0) Then
						If (m_UseSIPTrunk) Then
							RTPAllowed = True
						End If
					ElseIf (AllSIPChars(S, False)) Then
						RTPAllowed = True
					End If

					If (Not RTPAllowed) Then
						If (m_UseSIPTrunk) Then
							ErrMsg = "The Phone Number must contain valid characters or be left blank."
						Else
							ErrMsg = "A valid Phone Number is required for this SIP Identity."
						End If
						FocusObj = txtPhoneNumber
					End If
				End If

			End If

			''
			''	Verify the Secret
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				' FixStringForTool normalizes the secret first, and spaces are rejected in
				' whatever remains.
				S = FixStringForTool(txtSecret.Text)
				txtSecret.Text = S
				If (InStr(S, " ") > 0) Then
					ErrMsg = "The Secret is not allowed to contain any spaces."
					FocusObj = txtSecret
				End If
			End If

			''
			''	Verify the Realm
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				' The realm is checked only when the device has registration values; blank is
				' accepted and stored as an empty string.
				If (m_HasRegVals) Then
					S = Trim(txtRealm.Text)
					If (String.IsNullOrWhiteSpace(S)) Then
						txtRealm.Text = ""
					Else
						txtRealm.Text = S
						' An address form is tried first, and an IP is rewritten through FixIP.
						' Text that is not an address is still accepted if AllHostNameChars
						' passes.
						If (ValidNetAddress(S, VoipDeviceInfo.DeviceEnums.AddrStyles.Unlimited, True, AddrType)) Then
							If (AddrType = IPHOST_TYPE.IPAddr) Then
								txtRealm.Text = FixIP(S)
							End If
						Else
							If (Not AllHostNameChars(S, True, True)) Then
								ErrMsg = "The Realm that was entered contains invalid characters."
								FocusObj = txtRealm
							End If
						End If
					End If
				End If
			End If


			''
			''	Verify the Primary SIP Server
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then

				' A Nothing result sets an error with no focus target, so the user gets only the
				' message.
				PrimarySrv = GetPrimaryServerVals()

				If (PrimarySrv Is Nothing) Then
					ErrMsg = "Unable the validate the Primary SIP Server and Port."
				Else
					ProxyAddress = PrimarySrv.ServerAddress
					' An undefined primary address is allowed, and its port is checked only after
					' the address passes. ProxyAddress is kept for the backup test and the
					' conflict checks at the end.
					If (VoipDeviceInfo.DeviceSupport.IsDefinedAddress(ProxyAddress)) Then
						If (Not (ValidNetAddress(ProxyAddress, VoipDeviceInfo.DeviceEnums.AddrStyles.Unlimited, True, AddrType))) Then
							ErrMsg = "The Primary SIP Server must be a valid IP Address or Host Name or left blank."
						ElseIf (Not (ValidPort(CStr(PrimarySrv.ServerPort)))) Then
							ErrMsg = "The Primary SIP Server Port must be a valid number between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & "."
						End If
					End If
				End If
			End If

			''
			''	Verify the Backup SIP Servers
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				If (m_HasBackups) Then
					' Backups are checked only when a primary is defined and DNS SRV is not
					' checked.
					If (VoipDeviceInfo.DeviceSupport.IsDefinedAddress(ProxyAddress)) Then
						''
						''	A Primary was provided...
						''
						If (Not (chkDNSSrv.Checked)) Then
							''
							''	...and not being used for DNS SRV support.  Verify the backups
							''
							For Each Row In dgServers.Rows
								' Each row's Tag is read as a Boolean, and rows tagged True are
								' not checked as backups.
								If (Not (Row.Tag)) Then
									''
									''	We have a backup to verify
									''
									tBackup = GetServerRowValues(Row)
									If (tBackup IsNot Nothing) Then
										If (VoipDeviceInfo.DeviceSupport.IsDefinedAddress(tBackup.ServerAddress)) Then
											If (Not (ValidNetAddress(tBackup.ServerAddress, VoipDeviceInfo.DeviceEnums.AddrStyles.Unlimited, True, AddrType))) Then
												' The message numbers the backup by its DataGridView
												' row index, which counts from zero. No focus target
												' is set for backup errors.
												ErrMsg = "The address entered for SIP Server Backup " &
								 CStr(Row.Index) & " is invalid."
												' The first bad backup ends the loop, so only one
												' row is reported.
												Exit For
											ElseIf (Not (ValidPort(CStr(tBackup.ServerPort)))) Then
												ErrMsg = "The port entered for SIP Server Backup " &
								 CStr(Row.Index) & " must be a valid number " &
								 "between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & "."
												Exit For
											End If
										End If
									End If
								End If
							Next Row
						End If
					End If
				End If
			End If

			''
			''	Verify the Calls Forward Busy
			''
			If (AllowFwdBusy() AndAlso
			  ((Len(ErrMsg) = 0) And (Not (MsgShown)))) Then
				' A blank forward-busy value is allowed; a non-blank one must pass the same
				' AllSIPChars test the auto destinations use.
				S = Trim(txtFwdBusy.Text)
				txtFwdBusy.Text = S
				If (S.Length > 0) Then
					If (Not (AllSIPChars(S, True))) Then
						ErrMsg = "The Call Fwd Busy that was entered contains invalid characters."
						FocusObj = txtFwdBusy
					End If
				End If
			End If

			''
			''	Verify the Outbound Proxy Address
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				If (m_HasRegVals) Then
					S = Trim(txtOutboundProxy.Text)
					If (Len(S) = 0) Then
						txtOutboundProxy.Text = ""
					ElseIf (ValidNetAddress(S, AddrType)) Then
						If (AddrType = IPHOST_TYPE.IPAddr) Then
							txtOutboundProxy.Text = FixIP(S)
						End If
					Else
						ErrMsg = "The Outbound Proxy must be a valid IP Address or Host Name or left blank."
						FocusObj = txtOutboundProxy
					End If
				End If
			End If

			''
			''	Verify the Primary Outbound Port
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				If (m_HasRegVals) Then
					S = Trim(txtOutboundPort.Text)
					' The outbound port is required whenever registration values exist, even if
					' the outbound proxy is blank.
					If (Not (ValidPort(S))) Then
						ErrMsg = "The Outbound Port must be a valid number between " &
					 CStr(PORT_MIN) & " and " &
					 CStr(PORT_MAX) & "."
						FocusObj = txtOutboundPort
					Else
						txtOutboundPort.Text =
						  CStr(Val(S))
					End If
				End If
			End If

			''
			''	Verify the SIP Port
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				' The SIP port is checked on every device, with no feature flag around it.
				S = Trim(txtSIPPort.Text)
				If (Not (ValidPort(S))) Then
					ErrMsg = "The SIP Port must be a valid number between " &
			CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & "."
					FocusObj = txtSIPPort
				Else
					txtSIPPort.Text =
					  CStr(Val(S))
				End If
			End If

			''
			''	Verify the RTP Audio and Video Ports
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then

				MinPort = PORT_MIN
				MaxPort = 65534

				' Pass 1 checks the audio port and pass 2 the video port, with the same parity and
				' clash rules as VerifyLimited.
				For Index = 1 To 2

					If (Index = 1) Then
						txtRTP = txtRTPAudioPort
						ErrTitle = lblRTPAudioPort.Text
					Else
						txtRTP = txtRTPVideoPort
						ErrTitle = lblRTPVideoPort.Text
					End If

					S = Trim(txtRTP.Text)
					ErrTitle = Replace(ErrTitle, ":", "")
					If (Not (ValidPort(S))) Then
						ErrMsg = "The " & ErrTitle & " must be an EVEN number " &
						 "between " & CStr(MinPort) & " and " & CStr(MaxPort) & "."
						FocusObj = txtRTP
					Else
						IntVal = CInt(Val(S))
						txtRTP.Text = CStr(IntVal)

						If ((IntVal Mod 2) <> 0) Then
							ErrMsg = "The " & ErrTitle & " must be an EVEN number " &
							  "between " & CStr(MinPort) & " and " & CStr(MaxPort) & "."
							FocusObj = txtRTP
						Else
							If (Index = 1) Then
								' The audio port is kept so the video pass can compare against it.
								AudioPort = IntVal
							Else
								VideoPort = IntVal
								' For example, audio 5004 and video 5004 fail here, while 5004 and
								' 5006 pass on.
								If (AudioPort = VideoPort) Then
									ErrMsg = "The RTP Video Port cannot match the RTP Audio Port."
									FocusObj = txtRTP
								End If
							End If

							''
							''	Verify that the Port is not used by other extensions
							''	on other channels (if applicable)
							''
							If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
								If (Not (m_UseSIPTrunk)) Then
									' Each port is looked up separately, and m_HasVideo is passed
									' so the lookup knows whether video ports are in play.
									If (dbAccess.SIPChannels_RTPPortUsed(m_MacNum, m_ChannelNum, IntVal, m_HasVideo)) Then
										ErrMsg = "The " & ErrTitle & " is already in use by another identity " &
										  "on this device."
										FocusObj = txtRTP
									End If
								End If
							End If

						End If
					End If
					' The loop stops after the audio pass when the device has no video, or as soon
					' as either pass records an error.
					If ((Len(ErrMsg) > 0) Or (Not (m_HasVideo))) Then
						Exit For
					End If
				Next Index

			End If

			''
			''	Verify the RTP Video Payload
			''
			If (m_HasVideo) Then
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					' The payload and timer sections below never raise an error. A blank or
					' non-digit entry becomes the default, and digits go through the matching
					' Adjust function.
					S = Trim(cboRTPVideoPayload.Text)
					If (S.Length = 0) Then
						S = CStr(DEF_RTP_VIDEO_PAYLOAD)
					ElseIf (Not (AllDigits(S))) Then
						S = CStr(DEF_RTP_VIDEO_PAYLOAD)
					Else
						S = CStr(AdjustRTPVideoPayload(CInt(S)))
					End If
					' The box is written only when the corrected value differs from what is shown.
					If (StrComp(cboRTPVideoPayload.Text, S) <> 0) Then
						cboRTPVideoPayload.Text = S
					End If
				End If
			End If

			''
			''	Verify the Keep-Alive Timer
			''
			If (m_HasOptTimers) Then
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					S = Trim(txtKeepAlive.Text)
					If (S.Length = 0) Then
						S = CStr(DEF_SIP_KEEP_ALIVE_TIMER)
					ElseIf (Not (AllDigits(S))) Then
						S = CStr(DEF_SIP_KEEP_ALIVE_TIMER)
					Else
						S = CStr(AdjustKeepAliveTimer(CInt(S)))
					End If
					If (StrComp(txtKeepAlive.Text, S) <> 0) Then
						txtKeepAlive.Text = S
					End If
				End If
			End If

			''
			''	Verify the Options Timer
			''
			If (m_HasOptTimers) Then
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					S = Trim(txtOptionsTimer.Text)
					If (S.Length = 0) Then
						S = CStr(DEF_SIP_OPTIONS_TIMER)
					ElseIf (Not (AllDigits(S))) Then
						S = CStr(DEF_SIP_OPTIONS_TIMER)
					Else
						S = CStr(AdjustOptionsTimer(CInt(S)))
					End If
					If (StrComp(txtOptionsTimer.Text, S) <> 0) Then
						txtOptionsTimer.Text = S
					End If
				End If
			End If

			''
			''	Verify the Ring Timeout
			''
			If (m_HasRingTimeout) Then
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					S = Trim(cboRingTimeout.Text)
					' A blank or non-digit ring timeout becomes 0, and SelectRingTimeout then
					' picks the list entry for the adjusted value.
					If (String.IsNullOrWhiteSpace(S)) Then
						IntVal = 0
					ElseIf (Not (AllDigits(S))) Then
						IntVal = 0
					Else
						IntVal = AdjustRingTimeout(CInt(S))
					End If
					SelectRingTimeout(IntVal)
				End If
			End If

			''
			''	Verify the Timers
			''
			If (m_HasCtrlTimers) Then
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					S = Trim(cboIdleTimeout.Text)
					If (S.Length = 0) Then
						' The idle and call timer defaults come from DEVINFO for the current
						' device type, not from a shared constant.
						S = CStr(DEVINFO(m_DevType).DefaultIdleTimeout)
					ElseIf (Not (AllDigits(S))) Then
						S = CStr(DEVINFO(m_DevType).DefaultIdleTimeout)
					Else
						S = CStr(AdjustIdleTimeout(CInt(S)))
					End If
					If (StrComp(cboIdleTimeout.Text, S) <> 0) Then
						cboIdleTimeout.Text = S
					End If
				End If

				''
				''	Verify the Call Timeout
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					S = Trim(cboCallTimer.Text)
					If (S.Length = 0) Then
						S = CStr(DEVINFO(m_DevType).DefaultCallTimer)
					ElseIf (Not (AllDigits(S))) Then
						S = CStr(DEVINFO(m_DevType).DefaultCallTimer)
					Else
						S = CStr(AdjustCallTimer(CInt(S)))
					End If
					If (StrComp(cboCallTimer.Text, S) <> 0) Then
						cboCallTimer.Text = S
					End If
				End If
			End If

			''
			''	Verify the Advanced Settings
			''
			If (Not (m_HasAdvanced)) Then

				''
				''	Verify the Auto Destination Number
				''
				If (m_HasAutoDest) Then
					' The auto destination and caller ID checks below run only when m_HasAdvanced
					' is False.
					If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
						S = Trim(txtAutoDest.Text)
						txtAutoDest.Text = S
						If (S.Length > 0) Then
							If (Not (AllSIPChars(S, True))) Then
								ErrTitle = lblAutoDest.Text
								ErrTitle = Replace(ErrTitle, ":", "")
								ErrMsg = String.Format("The '{0}' that was entered contains invalid characters.",
											   ErrTitle)
								FocusObj = txtAutoDest
							Else
								'' We have a valid primary auto destination - let's keep track of it here in
								''	case we have a secondary auto destination that is the same.
								AutoDest1Nm = S
							End If
						End If
					End If
				End If

				''
				''	Verify the Secondary Auto Destination Number
				''
				If (UseSecAutoDest() AndAlso
					((Len(ErrMsg) = 0) And (Not (MsgShown)))) Then
					S = Trim(txtSecAutoDest.Text)
					txtSecAutoDest.Text = S
					If (S.Length > 0) Then
						If (Not (AllSIPChars(S, True))) Then
							ErrTitle = lblSecAutoDest.Text
							ErrTitle = Replace(ErrTitle, ":", "")
							ErrMsg = String.Format("The '{0}' that was entered contains invalid characters.",
									  ErrTitle)
							FocusObj = txtSecAutoDest
						Else
							'' We have a valid secondary auto destination - let's check for this being
							''	the same as the primary auto dest.
							AutoDest2Nm = S
							' Unless UseTrunkMultiDest is set, the comparison ignores case, so
							' "Lobby" and "LOBBY" count as the same. An empty primary never
							' matches, because the secondary is non-empty here.
							If (Not (UseTrunkMultiDest())) Then
								If (StrComp(AutoDest1Nm, AutoDest2Nm, CompareMethod.Text) = 0) Then
									ErrMsg = "The Primary and Secondary Auto Destinations must be different."
									FocusObj = txtSecAutoDest
								End If
							End If
						End If
					End If
				End If

				''
				''	Verify Caller ID Settings
				'' 
				If (AllowCallerID() AndAlso
			  ((Len(ErrMsg) = 0) And (Not (MsgShown)))) Then

					''
					''	Verify the Caller ID Name
					''
					S = FixStringForTool(txtCIDName.Text)
					txtCIDName.Text = S
					' The pipe character is the only one rejected in the caller ID name.
					If (InStr(S, "|") > 0) Then
						ErrMsg = "The CID Name contains an illegal character '|'"
						FocusObj = txtCIDName
					End If
				End If

				If (AllowCallerID() AndAlso
			  ((Len(ErrMsg) = 0) And (Not (MsgShown)))) Then
					''
					''	Verify the Caller ID Number
					''
					S = Trim(txtCIDNumber.Text)
					txtCIDNumber.Text = S
					' The caller ID number must pass AllDigits after trimming.
					If (Not (AllDigits(S))) Then
						ErrMsg = "The CID Number can only contain digits."
						FocusObj = txtCIDNumber
					End If
				End If
			End If


			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
				' The Store and Play limit applies only to advanced, non-trunk identities that
				' have Store and Play checked and night ring station unchecked. The limit is hit
				' when the count of other identities already reaches the maximum; with a maximum
				' of 2 and two others using it, this one is refused.
				If ((m_MaxStorePlay > 0) AndAlso
				  ((m_HasAdvanced) And (Not (m_UseSIPTrunk)) And
				  (Not (chkNightRingStation.Checked)) And
				  (chkStorePlay.Checked))) Then
					''
					''	Verify the total number of other devices currently using
					'' Store and Play on this device
					''
					If (dbAccess.SIPExtensions_GetNumOtherStorePlay(m_MacNum,
					   m_ChannelNum, 1) >= m_MaxStorePlay) Then
						ErrMsg = "A max of " & CStr(m_MaxStorePlay) &
								  " identities on a single device can use Store and Play."
						FocusObj = chkStorePlay
					End If
				End If
			End If

			''
			''	Verify the Audio Groups
			''
			If (Len(ErrMsg) = 0) And (Not MsgShown) Then
				' More checked groups than MAX_SIP_STATION_GROUPS is an error; exactly the maximum
				' passes.
				If (((m_HasAdvanced) And
			  (Not (m_UseSIPTrunk))) AndAlso
			  (lvGroups.CheckedItems.Count > MAX_SIP_STATION_GROUPS)) Then
					ErrMsg = "A max of " & CStr(MAX_SIP_STATION_GROUPS) &
					  " Audio Groups can be selected for this SIP Identity."
					FocusObj = lvGroups
				End If
			End If


			''
			''	Verify the Access Passcode and the Control Settings
			''
			If (((Len(ErrMsg) = 0) And (Not (MsgShown))) AndAlso
			  (m_HasControl)) Then

				' The record starts from InitDefaults for this channel, and each combo below then
				' overwrites one field.
				CtrlRec = New VoipDataAccess.DataItems.dbSIPControl
				InitDefaults(CtrlRec, m_ChannelNum)
				CtrlRec.MacNum = m_MacNum

				''
				''	Access Passcode
				''
				If (Len(ErrMsg) = 0 And Not MsgShown) Then
					S = Trim(txtPassCode.Text)
					txtPassCode.Text = S
					If (Not (AllDigits(S))) Then
						ErrMsg = "The Access Passcode can only contain digits."
						FocusObj = txtPassCode
					Else
						CtrlRec.PassCode = S
					End If
				End If

				''
				''	Verify the First Key Timeout
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboFirstKeyTimeout.SelectedItem IsNot Nothing) Then
						' The timeout combos hold numeric text, which CInt converts.
						CtrlRec.FirstKeyTimeout = CInt(cboFirstKeyTimeout.SelectedItem.ToString)
					Else
						ErrMsg = "A valid First Key Timeout value must be selected."
						FocusObj = cboFirstKeyTimeout
					End If
				End If

				''
				''	Verify the Inter Key Timeout
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboInterKeyTimeout.SelectedItem IsNot Nothing) Then
						CtrlRec.InterKeyTimeout = CInt(cboInterKeyTimeout.SelectedItem.ToString)
					Else
						ErrMsg = "A valid Inter Key Timeout value must be selected."
						FocusObj = cboInterKeyTimeout
					End If
				End If

				''
				''	Verify the Start Key
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboStartKey.SelectedItem IsNot Nothing) Then
						' The key combos hold clsItemForStrList entries, and the stored value is
						' their ItemVal.
						CtrlRec.StartKey = CType(cboStartKey.SelectedItem, clsItemForStrList).ItemVal
					Else
						ErrMsg = "A valid Start Key must be selected."
						FocusObj = cboStartKey
					End If
				End If

				''
				''	Verify the Relay Key
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboRelayKey.SelectedItem IsNot Nothing) Then
						CtrlRec.RelayKey = CType(cboRelayKey.SelectedItem, clsItemForStrList).ItemVal
					Else
						ErrMsg = "A valid Relay Key must be selected."
						FocusObj = cboRelayKey
					End If
				End If

				''
				''	Verify the Relay Activate Key
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboRelayActivate.SelectedItem IsNot Nothing) Then
						CtrlRec.RelayActivate = CType(cboRelayActivate.SelectedItem, clsItemForStrList).ItemVal
					Else
						ErrMsg = "A valid Relay Activate Key must be selected."
						FocusObj = cboRelayActivate
					End If
				End If

				''
				''	Verify the Relay Deactivate Key
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboRelayDeactivate.SelectedItem IsNot Nothing) Then
						CtrlRec.RelayDeactivate = CType(cboRelayDeactivate.SelectedItem, clsItemForStrList).ItemVal
					Else
						ErrMsg = "A valid Relay Deactivate Key must be selected."
						FocusObj = cboRelayDeactivate
					End If
				End If

				''
				''	Verify the Control Group Key
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboSwitchKey.SelectedItem IsNot Nothing) Then
						CtrlRec.SwitchKey = CType(cboSwitchKey.SelectedItem, clsItemForStrList).ItemVal
					Else
						ErrMsg = "A valid Control Group Key must be selected."
						FocusObj = cboSwitchKey
					End If
				End If

				''
				''	Verify the Control Group Activate Key
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboSwitchActivate.SelectedItem IsNot Nothing) Then
						CtrlRec.SwitchActivate = CType(cboSwitchActivate.SelectedItem, clsItemForStrList).ItemVal
					Else
						ErrMsg = "A valid Control Group Activate Key must be selected."
						FocusObj = cboSwitchActivate
					End If
				End If

				''
				''	Verify the Control Group Deactivate Key
				''
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (cboSwitchDeactivate.SelectedItem IsNot Nothing) Then
						CtrlRec.SwitchDeactivate = CType(cboSwitchDeactivate.SelectedItem, clsItemForStrList).ItemVal
					Else
						ErrMsg = "A valid Control Group Deactivate Key must be selected."
						FocusObj = cboSwitchDeactivate
					End If
				End If

				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					' These pairwise key checks set no focus target, so only the message is shown.
					If (CtrlRec.RelayKey = CtrlRec.SwitchKey) Then
						ErrMsg = "The Relay Key cannot match the Control Group Key."
					End If
				End If
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (CtrlRec.RelayActivate = CtrlRec.RelayDeactivate) Then
						ErrMsg = "The Relay Activate Key cannot match the Deactivate Key."
					End If
				End If
				If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then
					If (CtrlRec.SwitchActivate = CtrlRec.SwitchDeactivate) Then
						ErrMsg = "The Control Group Activate Key cannot match the Deactivate Key."
					End If
				End If
			End If

			''
			''	Verify the Phone Number and/or Proxy Address
			''
			If ((Len(ErrMsg) = 0) And (Not (MsgShown))) Then

				' Trunk mode checks the proxy address for conflicts, and only when m_HasAdvanced
				' is set; otherwise the phone number and proxy are checked together.
				If (m_UseSIPTrunk) Then

					''
					''	For a SIP Trunk phone number is not used
					''
					If (m_HasAdvanced) Then

						''
						''	Check for Address conflicts on locally
						''	controlled ATAs and Devices
						''
						If (Not (dbAccess.SIPAddress_CheckForTrunkConflicts(m_MacNum, ProxyAddress, Conflicts))) Then
							' A False return from the conflict check means validity could not be
							' determined, which is treated as an error.
							ErrMsg = "The validity of the entered SIP settings could not be determined."
						End If

					End If
				Else

					' The box already holds the trimmed text from the phone number check above.
					PhoneNumber = txtPhoneNumber.Text

					''
					''	Check for phone number conflicts on locally
					''	controlled ATAs and Devices
					''	
					If (Not (dbAccess.SIPAddress_CheckForConflicts(m_MacNum,
				  m_ChannelNum, 1, PhoneNumber, ProxyAddress, Conflicts))) Then
						ErrMsg = "The validity of the entered SIP Phone Number could not be determined."
						FocusObj = txtPhoneNumber
					End If
				End If

				''
				''	Were any conflicts identified?
				''
				If ((Len(ErrMsg) = 0) AndAlso
				  (Conflicts IsNot Nothing) AndAlso
				  (Conflicts.Count > 0)) Then

					''
					''	Yes, show the proper dialog
					''
					Conf = New frmSIPConflicts
					' The dialog is told which MAC, channel, number and proxy were entered so it
					' can describe each conflict against them.
					Conf.AvoidFullRefresh = True
					Conf.HadDetectError = False

					If (m_UseSIPTrunk) Then
						Conf.ConfType = frmSIPConflicts.ConfTypes.AddressEntered
					Else
						Conf.ConfType = frmSIPConflicts.ConfTypes.NumberEntered
					End If

					Conf.EntryType = frmSIPConflicts.EntryTypes.PhoneNumber
					Conf.EnteredMacNum = m_MacNum
					Conf.EnteredChannel = m_ChannelNum
					Conf.EnteredExtensionNum = 1
					Conf.EnteredBaseAddress = PhoneNumber
					Conf.EnteredProxyAddress = ProxyAddress
					Conf.ConflictItems = Conflicts
					' The dialog is modal, so its AllowContinue value is ready once ShowDialog
					' returns.
					Conf.ShowDialog()

					' Setting MsgShown suppresses the final message box and makes the result
					' False. Conflicts pass only when the call came from the Apply button and the
					' dialog allowed continuing.
					If ((Not (FromApplyButton)) Or
						  (Not (Conf.AllowContinue))) Then
						MsgShown = True

						If (Not (m_UseSIPTrunk)) Then
							FocusObj = txtPhoneNumber
						End If
					End If

					' The dialog is disposed here because ShowDialog does not dispose a modal form
					' when it closes.
					Conf.Dispose()
					Conf = Nothing

				End If

			End If

			If (Len(ErrMsg) = 0) And (Not (MsgShown)) Then
				''
				''	Settings are OK
				''
				VerifyMain = True
			Else
				''
				''	There was an error; show the message
				''
				If (Not (MsgShown)) Then
					MsgShown = True
					Cursor = Cursors.Default
					' This box is shown only when no message or conflict dialog has already been
					' shown.
					MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
				End If

				''
				''	Set the focus (as needed)
				''
				If (FocusObj IsNot Nothing) Then
					If (FocusObj.Enabled) Then
						FocusObj.Focus()
					End If
				End If
			End If

		Catch ex As System.Exception
			' The exception is only traced, so the result stays False and CtrlRec may hold a
			' partly filled record.
			Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End Try

	End Function

#End Region

End Class
