' A dialog that lets the user enter one route's multicast address, multicast port and router port.
' The caller sets the properties before showing it, and Load copies them into the text boxes. OK
' checks the three fields in order, stops at the first bad one and focuses it, and rejects any
' port found in ActivePorts. Only when all three pass does it write the properties back and close
' with OK. Cancel clears the properties instead.
Imports Nortavio.Common.VCDataTypes

Friend Class frmRouterManual

	'Route variables
	Public Property MultiAddress As String = ""
	Public Property MultiPort As Integer = 0
	Public Property RouterPort As Integer = 0

	''' <summary>
	''' Ports already taken by other routes; Nothing means no port counts as taken.
	''' </summary>
	Public Property ActivePorts As List(Of Integer) = Nothing

	Private Sub frmRouterManual_Load(sender As Object, e As EventArgs) Handles Me.Load
		Try
			Me.Icon = My.Resources.BoxGray

			txtAddr.MaxLength = 15
			' The limit is the digit count of UInt16.MaxValue, so 65535 gives 5 characters.
			txtPort.MaxLength = Len(CStr(UInt16.MaxValue))
			txtRouterPort.MaxLength = Len(CStr(UInt16.MaxValue))

			txtAddr.Text = MultiAddress
			' A zero port shows as an empty box rather than "0", e.g. 0 gives "" and 5000 gives
			' "5000".
			txtPort.Text = CStr(If(MultiPort > 0, MultiPort, ""))
			txtRouterPort.Text = CStr(If(RouterPort > 0, RouterPort, ""))

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
		Try
			' Clearing the values means a caller that reads them after Cancel sees the defaults,
			' not the earlier input.
			MultiAddress = ""
			MultiPort = 0
			RouterPort = 0
			Me.DialogResult = Windows.Forms.DialogResult.Cancel
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
		Dim TmpString As String
		Dim TmpNum As Integer

		Dim MAddr As String = ""
		Dim MPort As Integer = 0
		Dim RPort As Integer = 0

		Try
			' True here means no error yet, so each later section runs only while every earlier
			' field has passed.
			Dim ErrBox As Boolean = True

			'Multicast Address
			If (ErrBox) Then
				TmpString = Trim(Me.txtAddr.Text)
				If ValidMulticast(TmpString, True) Then
					' The FixIP form is written back so the user sees the value that will be
					' stored.
					MAddr = FixIP(TmpString)
					Me.txtAddr.Text = MAddr
				Else
					ErrBox = False
					MsgBox("A valid multicast address is required.", MsgBoxStyle.Exclamation, "Invalid Address")
					Me.txtAddr.Focus()
				End If
			End If

			'Multicast Port
			If (ErrBox) Then
				TmpString = Trim(Me.txtPort.Text)
				If Not ValidPort(TmpString, True) Then
					ErrBox = False
					MsgBox("The multicast port must be a valid number between " & 1 & " and " & PORT_MAX & ".", MsgBoxStyle.Exclamation, "Invalid Port")
					Me.txtPort.Focus()
				Else
					' Reached only after ValidPort accepted the text.
					TmpNum = CInt(TmpString)

					If PortActive(TmpNum) Then
						ErrBox = False
						MsgBox("The multicast port that was entered is already used by another route.", MsgBoxStyle.Exclamation, "Duplicate Port")
						Me.txtPort.Focus()
					Else
						MPort = TmpNum
						Me.txtPort.Text = CStr(TmpNum)
					End If
				End If
			End If

			'Router Port
			If (ErrBox) Then
				TmpString = Trim(Me.txtRouterPort.Text)
				If Not ValidPort(TmpString, True) Then
					ErrBox = False
					MsgBox("The router port must be a valid number between " & 1 & " and " & PORT_MAX & ".", MsgBoxStyle.Exclamation, "Invalid Port")
					Me.txtRouterPort.Focus()
				Else
					TmpNum = CInt(TmpString)

					If PortActive(TmpNum) Then
						ErrBox = False
						MsgBox("The router port that was entered is already used by another route.", MsgBoxStyle.Exclamation, "Duplicate Port")
						Me.txtRouterPort.Focus()
					ElseIf (TmpNum = MPort) Then
						ErrBox = False
						MsgBox("The router port must be different from the multicast port.", MsgBoxStyle.Exclamation, "Duplicate Port")
						Me.txtRouterPort.Focus()
					Else
						RPort = TmpNum
						Me.txtRouterPort.Text = CStr(TmpNum)
					End If
				End If
			End If

			' On any failure DialogResult is left unset here and nothing is written, so the
			' entered values never replace the properties.
			If (ErrBox) Then
				MultiAddress = MAddr
				MultiPort = MPort
				RouterPort = RPort

				Me.DialogResult = Windows.Forms.DialogResult.OK
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub txtAddr_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddr.KeyPress
		Try
			Dim KeyAscii As Integer = AscW(e.KeyChar)

			Call Allow_IPDigits_Only(KeyAscii)

			' A zero after the helper marks the key as rejected, so the keystroke is swallowed.
			If KeyAscii = 0 Then
				e.Handled = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			' An exception also drops the key rather than letting it through.
			e.Handled = True
		End Try
	End Sub

	Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress, txtRouterPort.KeyPress
		Try
			Dim KeyAscii As Integer = AscW(e.KeyChar)
			Call Allow_Digits_Only(KeyAscii)

			If KeyAscii = 0 Then
				e.Handled = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			e.Handled = True
		End Try
	End Sub

	Private Function PortActive(PortVal As Integer) As Boolean
		Dim Result As Boolean

		Try
			Dim Active As Boolean = False

			If (ActivePorts IsNot Nothing) AndAlso ActivePorts.Contains(PortVal) Then
				Active = True
			End If

			Result = Active
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			' A failure in the check reports the port as free.
			Result = False
		End Try

		Return Result
	End Function

End Class
