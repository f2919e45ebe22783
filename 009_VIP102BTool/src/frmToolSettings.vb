' Lets the user view and edit the tool's network options: multicast addresses, ports, TTL,
' connection timeouts, scan mode, thread limit and FTP mode, all read and written through
' dbAccess. On load, LoadData fills the combos, blanks the fields and then copies in a dbNetOption
' from NetOptions_GetOptions, while every field and combo change sets m_InfoChanged through
' SetInfoChanged. OK runs SaveData, which validates the fields in a fixed order, stops at the
' first error, and writes a new dbNetOption with NetOptions_Update. The form closes only when that
' save succeeds. m_IgnoreThreads brackets code that sets controls, so the thread-count warning
' appears only for the user's own changes.
Option Strict On
Option Explicit On
Imports VoipDataAccess.DataItems

Friend Class frmToolSettings

	''' <summary>
	''' True once any tracked control changes; SaveData skips validation and the database write
	''' while it is False, and it is cleared after loading and after a successful save.
	''' </summary>
	Private m_InfoChanged As Boolean
	''' <summary>
	''' Keeps the thread-count caution from showing more than once per opening of the form.
	''' </summary>
	Private m_SawThreadMsg As Boolean
	''' <summary>
	''' True while code rather than the user is setting controls, so ThreadsChanged stays silent.
	''' </summary>
	Private m_IgnoreThreads As Boolean

	''' <summary>
	''' Any failure, whether thrown or reported by LoadData returning False, leaves the form open
	''' with a single warning rather than closing it.
	''' </summary>
	Private Sub frmToolSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		Dim bGoodInit As Boolean

		Try

			bGoodInit = True
			' Set before LoadData so that its preset of index 19 on the thread combo does not
			' raise the caution message.
			m_IgnoreThreads = True
			Me.Icon = My.Resources.Network

			If LoadData() = False Then
				bGoodInit = False
			End If

		Catch ex As Exception
			bGoodInit = False
			Trace.WriteLine(ex.ToString)
		Finally
			' Filling the controls fired SetInfoChanged, so clearing the flag here means an
			' untouched form saves nothing on OK.
			m_InfoChanged = False
			m_SawThreadMsg = False
			m_IgnoreThreads = False
			If bGoodInit = False Then
				MsgBox("Errors occurred and all settings may not be available.", MsgBoxStyle.Exclamation, "Errors Occurred")
			End If
		End Try

	End Sub
 
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

		Try

			Me.Close()

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' When SaveData returns False the form stays open, keeping the user's entries for correction.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

		Try

			If SaveData() = True Then
				Me.Close()
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Filling the fields fires SetInfoChanged and the flag is not reset here, so after Defaults
	''' the values count as changed and OK will validate and save them.
	''' </summary>
	Private Sub cmdDefaults_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefaults.Click

		Try

			m_IgnoreThreads = True

			txtTTL.Text = CStr(DEF_NET_TTL)
			txtSetupMcast.Text = "239.1.1.2"
			txtSetupPort.Text = CStr(DEF_NET_SETUPPORT)
			txtSecSetupPort.Text = CStr(DEF_NET_SEC_SETUPPORT)
			txtRouterPort.Text = CStr(DEF_NET_ROUTER_PORT)
			txtDebugMcast.Text = "239.1.1.5"
			txtDebugPort.Text = CStr(DEF_NET_DEBUG_PORT)
			txtFTPTimeout.Text = "10"
			txtSCPTimeout.Text = "60"
			txtSFTPTimeout.Text = "30"
			txtSSHTimeout.Text = "60"

			cboMulticast.SelectedIndex = 0
			' Index 19 is the twentieth item in LoadData's 1-to-50 list, so the default thread
			' limit is 20.
			cboMaxThreads.SelectedIndex = 19
			SelectComboByValue(cboFTPMode, VoipObjs.FTPModes.ftpmodePassive)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			m_IgnoreThreads = False
		End Try

	End Sub
	''' <summary>
	''' Fires for programmatic changes as well, so code that fills controls resets m_InfoChanged
	''' itself afterwards.
	''' </summary>
	Private Sub SetInfoChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles txtDebugMcast.TextChanged, txtDebugPort.TextChanged, txtRouterPort.TextChanged, txtSecSetupPort.TextChanged, txtFTPTimeout.TextChanged, txtSCPTimeout.TextChanged, txtSFTPTimeout.TextChanged, txtSSHTimeout.TextChanged, txtSetupMcast.TextChanged, txtSetupPort.TextChanged, txtTTL.TextChanged, cboMulticast.SelectedIndexChanged, cboFTPMode.SelectedIndexChanged, cboMaxThreads.SelectedIndexChanged

		Try
			m_InfoChanged = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

	End Sub

	''' <summary>
	''' Runs alongside SetInfoChanged on the same event; once the message has been seen, later
	''' changes in the same session pass quietly.
	''' </summary>
	Private Sub ThreadsChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles cboMaxThreads.SelectedIndexChanged
		Try
			If m_IgnoreThreads = False AndAlso m_SawThreadMsg = False Then
				m_SawThreadMsg = True
				MsgBox("Use caution when changing this value.  Too high a number may degrade PC performance.", MsgBoxStyle.Information, "Information")
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub AddressBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDebugMcast.KeyPress, txtSetupMcast.KeyPress
		Try
			Dim KeyAscii As Integer

			KeyAscii = AscW(e.KeyChar)
			' A zero key code after the helper marks the key as rejected, and Handled then keeps
			' the character out of the box; an exception also discards the key.
			Allow_IPDigits_Only(KeyAscii)
			If KeyAscii = 0 Then
				e.Handled = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			e.Handled = True
		End Try
	End Sub

	'UPGRADE_WARNING: Event frmToolSettings.NumBox.KeyPress may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDebugPort.KeyPress, txtRouterPort.KeyPress, txtSecSetupPort.KeyPress, txtFTPTimeout.KeyPress, txtSCPTimeout.KeyPress, txtSFTPTimeout.KeyPress, txtSSHTimeout.KeyPress, txtSetupPort.KeyPress, txtTTL.KeyPress
		Try
			Dim KeyAscii As Integer

			KeyAscii = AscW(e.KeyChar)
			' Same pattern as the address boxes, using Allow_Digits_Only for the port, TTL and
			' timeout fields.
			Allow_Digits_Only(KeyAscii)
			If KeyAscii = 0 Then
				e.Handled = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			e.Handled = True
		End Try
	End Sub

	''' <summary>
	''' Returns True only when the stored options are read and their FTP mode is found in the combo.
	''' A False from dbAccess jumps straight to Error_Handler, while an exception is logged and
	''' falls through past End Try to the same label.
	''' </summary>
	Private Function LoadData() As Boolean

		Dim pDBNetOptions As dbNetOption = Nothing

		Try

			LoadData = True

			cboMulticast.Items.Clear()
			cboMulticast.Items.Add("Enabled")
			cboMulticast.Items.Add("Disabled")

			cboMaxThreads.Items.Clear()
			' Item i sits at index i - 1, the mapping both LoadData and SaveData rely on for
			' MaxThreads.
			For i As Integer = 1 To 50
				cboMaxThreads.Items.Add(i)
			Next

			cboFTPMode.Items.Clear()
			cboFTPMode.Items.Add(New clsItemForList(VoipObjs.FTPModes.ftpmodePassive, "Passive"))
			cboFTPMode.Items.Add(New clsItemForList(VoipObjs.FTPModes.ftpmodeActive, "Active"))

			txtTTL.MaxLength = 3
			' Length limits follow the digit counts of PORT_MAX and of 300. For example, a
			' three-character timeout box still accepts 301 to 999, which SaveData then rejects.
			txtSetupPort.MaxLength = Len(CStr(PORT_MAX))
			txtSecSetupPort.MaxLength = Len(CStr(PORT_MAX))
			txtDebugPort.MaxLength = Len(CStr(PORT_MAX))
			txtRouterPort.MaxLength = Len(CStr(PORT_MAX))

			txtFTPTimeout.MaxLength = CStr(300).Length
			txtSCPTimeout.MaxLength = CStr(300).Length
			txtSFTPTimeout.MaxLength = CStr(300).Length
			txtSSHTimeout.MaxLength = CStr(300).Length

			Dim bShowToolTips As Boolean = True
			Dim sMsg As String

			sMsg = "Connection Timeouts - ( 1 to 300 seconds )"
			gbTimeouts.Text = sMsg

			bShowToolTips = False

			If bShowToolTips Then

				sMsg = "1 to 300 seconds"
				ToolTip1.SetToolTip(lblFTPTimeout, sMsg)
				ToolTip1.SetToolTip(lblSCPTimeout, sMsg)
				ToolTip1.SetToolTip(lblSFTPTimeout, sMsg)
				ToolTip1.SetToolTip(txtFTPTimeout, sMsg)
				ToolTip1.SetToolTip(txtSCPTimeout, sMsg)
				ToolTip1.SetToolTip(txtSFTPTimeout, sMsg)

				sMsg = "1 to 300 seconds"
				ToolTip1.SetToolTip(lblSSHTimeout, sMsg)
				ToolTip1.SetToolTip(txtSSHTimeout, sMsg)

			End If

			' Fields are blanked and combos preset first, so a failed read leaves an empty form
			' with default selections rather than stale values.
			txtTTL.Text = ""
			txtSetupMcast.Text = ""
			txtSetupPort.Text = ""
			txtSecSetupPort.Text = ""
			txtDebugMcast.Text = ""
			txtDebugPort.Text = ""
			txtRouterPort.Text = ""
			txtFTPTimeout.Text = ""
			txtSCPTimeout.Text = ""
			txtSFTPTimeout.Text = ""
			txtSSHTimeout.Text = ""
			cboMulticast.SelectedIndex = 0
			cboFTPMode.SelectedIndex = 0
			cboMaxThreads.SelectedIndex = 19

			If dbAccess.NetOptions_GetOptions(pDBNetOptions) = False Then
				GoTo Error_Handler
			Else

				txtTTL.Text = CStr(pDBNetOptions.TTL)
				txtSetupMcast.Text = pDBNetOptions.ControlAddress
				txtSetupPort.Text = CStr(pDBNetOptions.NetworkPort)
				txtSecSetupPort.Text = CStr(pDBNetOptions.SecNetworkPort)
				txtDebugMcast.Text = pDBNetOptions.DebugMcast
				txtDebugPort.Text = CStr(pDBNetOptions.DebugPort)
				txtRouterPort.Text = CStr(pDBNetOptions.RouterPort)

				' A stored value of zero or less stands for the default. SaveData stores 0 when
				' the default is entered, so an FTP timeout of 10 round-trips as 0 and back to 10.
				If pDBNetOptions.FTPConnectSeconds > 0 Then
					txtFTPTimeout.Text = CStr(pDBNetOptions.FTPConnectSeconds)
				Else
					txtFTPTimeout.Text = "10"
				End If

				If pDBNetOptions.SCPConnectSeconds > 0 Then
					txtSCPTimeout.Text = CStr(pDBNetOptions.SCPConnectSeconds)
				Else
					txtSCPTimeout.Text = "60"
				End If

				If pDBNetOptions.SFTPConnectSeconds > 0 Then
					txtSFTPTimeout.Text = CStr(pDBNetOptions.SFTPConnectSeconds)
				Else
					txtSFTPTimeout.Text = "30"
				End If

				If pDBNetOptions.SSHConnectSeconds > 0 Then
					txtSSHTimeout.Text = CStr(pDBNetOptions.SSHConnectSeconds)
				Else
					txtSSHTimeout.Text = "60"
				End If

				If pDBNetOptions.MulticastScan Then
					cboMulticast.SelectedIndex = 0
				Else
					cboMulticast.SelectedIndex = 1
				End If

				' A stored count outside 1 to 50 keeps the preset index 19.
				If pDBNetOptions.MaxThreads >= 1 And pDBNetOptions.MaxThreads <= cboMaxThreads.Items.Count Then
					cboMaxThreads.SelectedIndex = pDBNetOptions.MaxThreads - 1
				End If

				If SelectComboByValue(cboFTPMode, pDBNetOptions.FTPMode) = False Then
					GoTo Error_Handler
				End If

			End If

			' On the success path the Finally still runs and the function keeps its True result.
			Exit Function

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			m_InfoChanged = False
		End Try

Error_Handler:

		LoadData = False

	End Function

	''' <summary>
	''' Returns True when nothing changed or the update succeeds. Each check is guarded by an empty
	''' sMsg, so only the first problem is reported, and ctl records the control to focus.
	''' </summary>
	Private Function SaveData() As Boolean

		Dim bGoodSave As Boolean = Nothing
		Dim sMsg As String = ""
		Dim sMsgHdr As String = ""
		Dim sTTL As String
		Dim sMcastSetup As String
		Dim sMcastDebug As String
		Dim iSetupPort As Integer
		Dim iSecSetupPort As Integer
		Dim iDebugPort As Integer
		Dim iRouterPort As Integer
		Dim sBuff As String
		Dim lFTPTimeout As Integer
		Dim lSCPTimeout As Integer
		Dim lSSHTimeout As Integer
		Dim lSFTPTimeout As Integer
		Dim myNetOptions As dbNetOption
		Dim ctl As Control = Nothing

		Try

			'***************
			bGoodSave = False
			Me.Cursor = Cursors.WaitCursor

			Dim aIPPorts As New List(Of Integer)

			' If nothing was edited since the load or the last save, report success without
			' touching the database.
			If m_InfoChanged = False Then
				bGoodSave = True
				GoTo Done
			End If

			sMsg = ""

			' Val yields 0 for non-numeric text, so "abc" becomes port 0 before ValidPort sees it.
			iDebugPort = CInt(Val(txtDebugPort.Text))
			iSetupPort = CInt(Val(txtSetupPort.Text))
			iSecSetupPort = CInt(Val(txtSecSetupPort.Text))
			iRouterPort = CInt(Val(txtRouterPort.Text))

			sMcastDebug = Trim(txtDebugMcast.Text)
			sMcastSetup = Trim(txtSetupMcast.Text)
			sTTL = Trim(txtTTL.Text)

			lFTPTimeout = 0
			lSCPTimeout = 0
			lSSHTimeout = 0
			lSFTPTimeout = 0

			'***************
			'check Ports first

			If Len(sMsg) = 0 Then
				' A valid port is added only if it is not already present, so the list holds
				' distinct values only.
				If ValidPort(CStr(iSetupPort)) = False Then
					sMsg = "A Primary Setup Port between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & " is required."
					sMsgHdr = "Invalid Port"
					ctl = txtSetupPort
				ElseIf Not aIPPorts.Contains(iSetupPort) Then
					aIPPorts.Add(iSetupPort)
				End If
			End If

			If Len(sMsg) = 0 Then
				If ValidPort(CStr(iSecSetupPort)) = False Then
					sMsg = "A Secondary Setup Port between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & " is required."
					sMsgHdr = "Invalid Port"
					ctl = txtSecSetupPort
				ElseIf Not aIPPorts.Contains(iSecSetupPort) Then
					aIPPorts.Add(iSecSetupPort)
				End If
			End If

			If Len(sMsg) = 0 Then
				If ValidPort(CStr(iRouterPort)) = False Then
					sMsg = "A Router Setup Port between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & " is required."
					sMsgHdr = "Invalid Port"
					ctl = txtRouterPort
				ElseIf Not aIPPorts.Contains(iRouterPort) Then
					aIPPorts.Add(iRouterPort)
				End If
			End If

			If Len(sMsg) = 0 Then
				If ValidPort(CStr(iDebugPort)) = False Then
					sMsg = "A Primary Debug Port between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & " is required."
					sMsgHdr = "Invalid Port"
					ctl = txtDebugPort
				ElseIf Not aIPPorts.Contains(iDebugPort) Then
					aIPPorts.Add(iDebugPort)
				End If
			End If

			'***************
			'Check to make sure all ports are different
			If Len(sMsg) = 0 Then
				' Reached only when all four ports passed. Fewer than four distinct entries means
				' a repeat; for example, setup 5000 and router 5000 give a count of 3. No control
				' is focused for this error.
				If aIPPorts.Count <> 4 Then
					sMsg = "Unique values are required for all ports."
					sMsgHdr = "Duplicate Ports"
				End If
			End If

			'***************
			'Check Setup address
			If Len(sMsg) = 0 Then
				If ValidMulticast(sMcastSetup) Then
					' The FixIP result goes back into the box and is the form used for the
					' duplicate check and the save.
					sMcastSetup = FixIP(sMcastSetup)
					txtSetupMcast.Text = sMcastSetup
				Else
					sMsg = "Invalid Setup Multicast Address." & vbCrLf & vbCrLf & "Valid range is 224.0.1.0 to 239.255.255.255"
					sMsgHdr = "Invalid Address"
					ctl = txtSetupMcast
				End If
			End If

			'***************
			'Check Debug address
			If Len(sMsg) = 0 Then
				If ValidMulticast(sMcastDebug) Then
					sMcastDebug = FixIP(sMcastDebug)
					txtDebugMcast.Text = sMcastDebug
				Else
					sMsg = "Invalid Debug Multicast Address." & vbCrLf & vbCrLf & "Valid range is 224.0.1.0 to 239.255.255.255"
					sMsgHdr = "Invalid Address"
					ctl = txtDebugMcast
				End If
			End If

			'***************
			'Check no duplicates
			If Len(sMsg) = 0 Then
				If sMcastSetup = sMcastDebug Then
					sMsg = "Unique values are required for all multicast addresses."
					sMsgHdr = "Duplicate Addresses"
				End If
			End If

			'***************
			'Check TTL
			If Len(sMsg) = 0 Then
				If Len(sTTL) = 0 Then
					sMsg = "Time To Live is required."
					sMsgHdr = "Invalid Data"
					ctl = txtTTL
				ElseIf AllDigits(sTTL) = False Then
					sMsg = "Invalid Time To Live."
					sMsgHdr = "Invalid Data"
					ctl = txtTTL
				ElseIf CInt(sTTL) < 1 Or CInt(sTTL) > 255 Then
					sMsg = "Time To Live must be between 1 and 255."
					sMsgHdr = "Invalid Data"
					ctl = txtTTL
				End If
			End If

			'===============================================
			'***************
			'Check FTP Timeout
			If Len(sMsg) = 0 Then
				sBuff = Trim(txtFTPTimeout.Text)
				If sBuff.Length > 0 Then
					If AllDigits(sBuff) Then
						lFTPTimeout = CInt(sBuff)
						' An entry of the default 10 or of zero stores 0, and an empty box also
						' leaves 0; any other value must lie within 1 to 300.
						If lFTPTimeout <= 0 Or lFTPTimeout = 10 Then
							lFTPTimeout = 0
						Else
							If lFTPTimeout < 1 Or lFTPTimeout > 300 Then
								lFTPTimeout = 0
								sMsg = "A valid FTP connection timeout between 1 and 300 is required."
								sMsgHdr = "Invalid Data"
								ctl = txtFTPTimeout
							End If
						End If
					Else
						sMsg = "A valid FTP connection timeout between 1 and 300 is required."
						sMsgHdr = "Invalid Data"
						ctl = txtFTPTimeout
					End If
				End If
			End If

			'***************
			'Check SCP Timeout
			If Len(sMsg) = 0 Then
				sBuff = Trim(txtSCPTimeout.Text)
				If sBuff.Length > 0 Then
					If AllDigits(sBuff) Then
						lSCPTimeout = CInt(sBuff)
						' Same scheme as the FTP timeout, with a default of 60.
						If lSCPTimeout <= 0 Or lSCPTimeout = 60 Then
							lSCPTimeout = 0
						Else
							If lSCPTimeout < 1 Or lSCPTimeout > 300 Then
								lSCPTimeout = 0
								sMsg = "A valid SCP connection timeout between 1 and 300 is required."
								sMsgHdr = "Invalid Data"
								ctl = txtSCPTimeout
							End If
						End If
					Else
						sMsg = "A valid SCP connection timeout between 1 and 300 is required."
						sMsgHdr = "Invalid Data"
						ctl = txtSCPTimeout
					End If
				End If
			End If

			'***************
			'Check SFTP Timeout
			If Len(sMsg) = 0 Then
				sBuff = Trim(txtSFTPTimeout.Text)
				If sBuff.Length > 0 Then
					If AllDigits(sBuff) Then
						lSFTPTimeout = CInt(sBuff)
						' Same scheme, with a default of 30.
						If lSFTPTimeout <= 0 Or lSFTPTimeout = 30 Then
							lSFTPTimeout = 0
						Else
							If lSFTPTimeout < 1 Or lSFTPTimeout > 300 Then
								lSFTPTimeout = 0
								sMsg = "A valid SFTP connection timeout between 1 and 300 is required."
								sMsgHdr = "Invalid Data"
								ctl = txtSFTPTimeout
							End If
						End If
					Else
						sMsg = "A valid SFTP connection timeout between 1 and 300 is required."
						sMsgHdr = "Invalid Data"
						ctl = txtSFTPTimeout
					End If
				End If
			End If

			'***************
			'Check SSH Timeout
			If Len(sMsg) = 0 Then
				sBuff = Trim(txtSSHTimeout.Text)
				If sBuff.Length > 0 Then
					If AllDigits(sBuff) Then
						lSSHTimeout = CInt(sBuff)
						' Same scheme, with a default of 60.
						If lSSHTimeout <= 0 Or lSSHTimeout = 60 Then
							lSSHTimeout = 0
						Else
							If lSSHTimeout < 1 Or lSSHTimeout > 300 Then
								lSSHTimeout = 0
								sMsg = "A valid SSH connection timeout between 1 and 300 is required."
								sMsgHdr = "Invalid Data"
								ctl = txtSSHTimeout
							End If
						End If
					Else
						sMsg = "A valid SSH connection timeout between 1 and 300 is required."
						sMsgHdr = "Invalid Data"
						ctl = txtSSHTimeout
					End If
				End If
			End If

			' Focus moves only to an enabled control. GoTo Done returns False, and the Finally
			' skips its generic message because sMsg is already set.
			If Len(sMsg) > 0 Then
				Me.Cursor = Cursors.Default
				MsgBox(sMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, sMsgHdr)
				If ctl IsNot Nothing Then
					If ctl.Enabled = True Then
						ctl.Focus()
					End If
				End If
				GoTo Done
				'***************
			Else

				myNetOptions = New dbNetOption
				' InitDefaults runs first, so any member of dbNetOption not assigned below keeps
				' the value it gives.
				InitDefaults(myNetOptions)

				' CByte cannot overflow because TTL was checked to lie between 1 and 255.
				myNetOptions.TTL = CByte(sTTL)
				myNetOptions.ControlAddress = sMcastSetup
				myNetOptions.NetworkPort = CInt(iSetupPort)
				myNetOptions.SecNetworkPort = CInt(iSecSetupPort)
				myNetOptions.DebugMcast = sMcastDebug
				myNetOptions.DebugPort = CInt(iDebugPort)
				myNetOptions.RouterPort = CInt(iRouterPort)
				myNetOptions.FTPConnectSeconds = lFTPTimeout
				myNetOptions.SCPConnectSeconds = lSCPTimeout
				myNetOptions.SFTPConnectSeconds = lSFTPTimeout
				myNetOptions.SSHConnectSeconds = lSSHTimeout

				If cboMulticast.SelectedIndex = 0 Then
					myNetOptions.MulticastScan = True
				Else
					myNetOptions.MulticastScan = False
				End If
				' Converts the index back to a count, so index 19 saves a limit of 20.
				myNetOptions.MaxThreads = CInt(cboMaxThreads.SelectedIndex) + 1
				myNetOptions.FTPMode = CType(cboFTPMode.SelectedItem, clsItemForList).ItemVal

				bGoodSave = dbAccess.NetOptions_Update(myNetOptions)
				If bGoodSave Then
					' Cleared so that a second OK without edits skips the write.
					m_InfoChanged = False
				End If

			End If

Done:

			SaveData = bGoodSave

			Exit Function

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			SaveData = bGoodSave
		Finally
			' The generic message appears only for failures without a specific one, such as a
			' failed NetOptions_Update or an exception raised while sMsg was still empty.
			Me.Cursor = Cursors.Default
			If bGoodSave = False Then
				If Len(sMsg) = 0 Then
					sMsg = "The network settings could not be saved at this time."
					MsgBox(sMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
				End If
			End If
		End Try

	End Function

End Class
