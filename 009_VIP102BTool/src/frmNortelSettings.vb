' Edits the page timer setting of one Nortel device, picked by MacNum, which the caller must set
' before the form loads because Load reads the stored value for it. LoadData puts the value in
' m_CurrTimer and the text box, then clears m_InfoChanged, which any later typing sets again. OK
' runs SaveData, which checks the entry and, only when it differs from m_CurrTimer, writes it and
' flags the device for reprogramming inside one database transaction. The form closes only when
' SaveData returns True.
Option Strict Off
Option Explicit On

Imports VoipDataAccess.DataItems

Friend Class frmNortelSettings
	'local variable(s) to hold property value(s)
	Private m_MacNum As String
	Private m_CurrTimer As Integer
	Private m_InfoChanged As Boolean

	Private Sub frmNortelSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			m_CurrTimer = 0
			Me.Icon = My.Resources.BoxGray
			' MaxLength equals the digit count of the maximum constant, so the box can't take a
			' longer number.
			Me.txtPageTimer.MaxLength = Len(CStr(NORTEL_PTIME_MAX))
			Call LoadData()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Public Property MacNum() As String
		Get
			MacNum = m_MacNum
		End Get
		Set(ByVal Value As String)
			m_MacNum = Value
		End Set
	End Property

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Try
			Me.Close()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
		Try
			Me.txtPageTimer.Text = CStr(DEF_NORTEL_PTIME)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Try
			Dim MsgShown As Boolean
			' MsgShown comes back True when SaveData already showed its own validation message, so
			' the generic message appears only for other failures.
			If Me.SaveData(MsgShown) Then
				Call Me.Close()
			Else
				If Not MsgShown Then
					MsgBox("The settings for this device could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub txtPageTimer_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPageTimer.KeyPress
		Try
			Dim KeyAscii As Integer = AscW(e.KeyChar)
			' A KeyAscii of zero after this call means the key was rejected, so it is marked
			' handled and never reaches the box.
			Call modUtility.Allow_Digits_Only(KeyAscii)
			If KeyAscii = 0 Then
				e.Handled = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			e.Handled = True
		End Try
	End Sub

	Private Sub txtPageTimer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPageTimer.TextChanged
		Try
			' Filling the box in LoadData also fires this event; LoadData's Finally clears the
			' flag afterwards so loading doesn't count as an edit.
			m_InfoChanged = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Function LoadData() As Boolean
		Try
			LoadData = False

			Dim NS As VoipDataAccess.DataItems.dbNortelProps = Nothing

			m_CurrTimer = 0
			' With no stored record, m_CurrTimer stays 0 and LoadData returns False, which Load
			' ignores.
			If dbAccess.NortelProps_GetItem(m_MacNum, NS) Then
				m_CurrTimer = NS.PageTimer
				Me.txtPageTimer.Text = CStr(m_CurrTimer)
				LoadData = True
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			m_InfoChanged = False
		End Try
	End Function

	Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
		Dim transName As String = ""
		Try
			Dim TempStr As String
			Dim TempVal As Integer
			Dim OKtoSave As Boolean

			SaveData = True
			MsgShown = False

			' Without edits SaveData returns True without touching the database, so OK just closes
			' the form.
			If m_InfoChanged Then
				OKtoSave = False
				TempStr = Trim(txtPageTimer.Text)
				If Len(TempStr) > 0 Then
					If AllDigits(TempStr) Then
						TempVal = Val(TempStr)
						' Accepts 0 to 60 inclusive; for example "75" fails, a message is shown
						' and focus returns to the box.
						If TempVal >= 0 And TempVal <= 60 Then
							OKtoSave = True
						End If
					End If
				End If

				If Not OKtoSave Then
					MsgShown = True
					SaveData = False
					MsgBox("A Page Timer value between " & CStr(NORTEL_PTIME_MIN) & " and " & CStr(NORTEL_PTIME_MAX) & " is required.", MsgBoxStyle.Exclamation, "Invalid Data")
					Call txtPageTimer.Focus()
				Else
					' An unchanged value, such as re-entering the loaded 30, skips the write yet
					' still returns True.
					If Not TempVal = m_CurrTimer Then
						Me.Cursor = Cursors.WaitCursor

						Dim NS As New dbNortelProps
						' InitDefaults fills the other properties first; only MacNum and PageTimer
						' come from this form.
						Call InitDefaults(NS)

						NS.MacNum = m_MacNum
						NS.PageTimer = TempVal

						' open transaction
						If Not dbAccess.Transaction_Begin(transName) Then
							SaveData = False
						Else
							If SaveData Then
								If Not dbAccess.NortelProps_Update(NS) Then
									SaveData = False
								End If
							End If

							If SaveData Then
								'-- Update required programming flag
								If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
									SaveData = False
								End If
							End If

							' The property update and the update-required flag must both succeed,
							' or both are rolled back.
							If Not SaveData Then
								'-- rollback
								dbAccess.Transaction_Rollback()
							Else
								' commit transaction
								If Not dbAccess.Transaction_Commit() Then
									SaveData = False
								Else
									' State and the main form are updated only after a successful
									' commit, so a failed commit leaves the edit pending for
									' another try.
									m_InfoChanged = False
									'-- update current value
									m_CurrTimer = TempVal
									'-- update status
									Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
								End If
							End If
						End If
					End If
				End If
			End If
		Catch ex As Exception
			SaveData = False
			Call dbAccess.Transaction_Rollback(transName)
			Trace.WriteLine(ex.ToString)
		Finally
			' Restores the cursor on every path, including validation failures where it was never
			' changed.
			Me.Cursor = Cursors.Default
		End Try
	End Function
End Class
