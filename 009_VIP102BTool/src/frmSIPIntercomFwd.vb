' Edits the SIP call-forward entries (a dial code paired with a SIP destination) of one device,
' keyed by the MAC number set through MacNum before the form loads. Load fills the list view from
' the database. Add, Update and Delete first validate through VerifyData where relevant, then
' write the entry change and the device's update-required flag inside one database transaction.
' After a commit they mirror the change in the list view and tell the main form.
' SetupForSelectedCode keeps the text boxes and buttons in step with the list selection.
' m_IgnoreClicks stops SelectedIndexChanged from doing that while the list is changed in bulk.
' m_AnyChanged records for the caller whether anything was committed.
Option Strict On
Option Explicit On

Imports VoipDataAccess

Friend Class frmSIPIntercomFwd
	Inherits System.Windows.Forms.Form
	
	'--------------------------------------------------------------------------------
	Private m_MacNum As String = ""
	''' <summary>
	''' Set True only after a committed add, update or delete, and forced back to False at the end
	''' of Load so the initial fill never counts as a change.
	''' </summary>
	Private m_AnyChanged As Boolean
	
	''' <summary>
	''' While True, lvCodes_SelectedIndexChanged skips SetupForSelectedCode, so programmatic list
	''' changes don't keep overwriting the edit boxes.
	''' </summary>
	Private m_IgnoreClicks As Boolean
	
	Private m_Scaler As New GuiScaler
	''' <summary>
	''' Created in Load and shared by column clicks, LoadData and Update, so the list keeps one sort
	''' order throughout.
	''' </summary>
	Private m_ListSorter As clsListViewSorter
	
	'--------------------------------------------------------------------------------
	Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
		Try
			MyBase.ScaleControl(factor, specified)
			
			' The base scaling runs first, then the factor is recorded and applied to the list
			' view column widths so they grow with the rest of the form.
			m_Scaler.AdjustCurrentFactor(factor)
			
			GuiScaler.ScaleListViewColumns(lvCodes, factor)
			
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub
	
	'--------------------------------------------------------------------------------
	Private Sub frmSIPIntercomFwd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			' The Finally block clears both flags whether or not loading throws, leaving the form
			' editable with no pending change.
			m_IgnoreClicks = True
			
			Me.Icon = My.Resources.BoxGray
			
			' set up our listview sorting class
			m_ListSorter = New clsListViewSorter
			
			' Matches VerifyData, which accepts only a dial code of exactly CURRENT_CODE_LENGTH
			' digits.
			txtDialCode.MaxLength = CURRENT_CODE_LENGTH
			txtDest.MaxLength = 64
			
			' LoadData saves and restores m_IgnoreClicks itself, so the True set above stays in
			' force until Finally.
			LoadData()
			
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			
		Finally
			m_AnyChanged = False
			m_IgnoreClicks = False
		End Try
		
	End Sub
	
	'--------------------------------------------------------------------------------
	Public ReadOnly Property AnyChanged() As Boolean
		Get
			' Read by the caller after the form closes to decide whether the device data needs
			' refreshing.
			Return m_AnyChanged
		End Get
	End Property
	
	'--------------------------------------------------------------------------------
	Public Property MacNum() As String
		Get
			MacNum = m_MacNum
		End Get
		Set(ByVal Value As String)
			m_MacNum = Value
		End Set
	End Property
	
	'--------------------------------------------------------------------------------
	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Try
				Me.Close()
		
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			
		End Try
		
	End Sub
	
	'--------------------------------------------------------------------------------
	Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
		Dim SQL As String = ""
		Dim Cancelled As Boolean
		Dim Success As Boolean
		
		Try
			Success = True
			
			' A blank dial code does nothing at all: Success stays True, so no error message
			' appears either.
			Dim Code As String = Trim(txtDialCode.Text)
			
			If Not String.IsNullOrWhiteSpace(Code) Then
				' An empty current code means the duplicate check in VerifyData always runs for a
				' new entry; Cancelled comes back True when VerifyData already showed its own
				' message, which suppresses the generic error in Finally.
				If Not VerifyData("", Cancelled) Then
					Success = False
					
				Else
					Me.Cursor = Windows.Forms.Cursors.WaitCursor

					' run an add statement to the database
					
					Dim With1 As DataItems.dbSIPIntercom
					Dim NewItem As Windows.Forms.ListViewItem
					
					' Re-read after VerifyData has written the trimmed values back into the boxes,
					' so the stored code has no surrounding spaces.
					Code = txtDialCode.Text
					Dim Dest As String = txtDest.Text
					
					With1 = New DataItems.dbSIPIntercom
					With1.MacNum = m_MacNum
					With1.DialCode = Code
					With1.Destination = Dest
					
					' The insert and the device's update-required flag commit together; a failure
					' in either rolls both back.
					If Not DBAccess.Transaction_Begin(SQL) Then
						Success = False
					Else
						If Success Then
							If Not dbAccess.SIPIntercom_Add(With1) Then
								Success = False
							End If
						End If
						
						If Success Then
							If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
								Success = False
							End If
						End If
						
						If Not Success Then
							DBAccess.Transaction_Rollback()
						Else
							If Not DBAccess.Transaction_Commit() Then
								Success = False
							End If
						End If
						
						' The list view changes only after a successful commit, so it never shows
						' an entry the database lacks.
						If Success Then
							m_AnyChanged = True
							
							NewItem = New Windows.Forms.ListViewItem(With1.DialCode)
							
							NewItem.SubItems.Add(With1.Destination)

							lvCodes.Items.Add(NewItem)

							' A width of -2 makes the list view size the column itself to fit its
							' header and contents.
							lvCodes.Columns(chDest.Index).Width = -2

							frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
							
							' Clearing the selection and then calling SetupForSelectedCode empties
							' the edit boxes and disables Update and Delete, ready for the next
							' entry.
							lvCodes.SelectedItems.Clear()
							
							SetFormCaption()
							SetupForSelectedCode()

	                        txtDialCode.Text = ""
	                        txtDest.Text = ""

	                        If txtDialCode.Enabled = True Then
	                            txtDialCode.Focus()
	                        End If

	                    End If
					End If
					
				End If
			End If

		Catch ex As Exception
			Success = False
			' The rollback is passed the SQL text kept from Transaction_Begin so the open
			' transaction can be undone after an exception.
			DBAccess.Transaction_Rollback(SQL)
			Trace.WriteLine(ex.ToString)
			
		Finally
			Me.Cursor = System.Windows.Forms.Cursors.Default
			If Not Success And Not Cancelled Then
				MsgBox("The entry could not be added at this time.", MsgBoxStyle.Exclamation, "Data Error")
			End If
		End Try
		
	End Sub
	
	'--------------------------------------------------------------------------------
	Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
		Dim SQL As String = ""
		Dim ErrorMsg As String
		Dim ErrorTitle As String
		Dim Success As Boolean
		Dim MultiErrors As Boolean
		Dim MultiChanges As Boolean
		Dim SaveMultiChanges As Boolean
		Dim FocusName As String = ""
		
		Try
			MultiErrors = False
			MultiChanges = False
			Dim AnyDeleted As Boolean = False
			SaveMultiChanges = False
			
			
			' The focused control is remembered so focus can return to the Delete button
			' afterwards; when called from the Delete key the list has focus, so focus stays
			' there.
			If Me.ActiveControl IsNot Nothing Then
				FocusName = Me.ActiveControl.Name.ToUpper
			End If

			If lvCodes.SelectedItems.Count > 0 Then
				
				If lvCodes.SelectedItems.Count = 1 Then
					' MultiChanges is True only for a single selection; it only picks the singular
					' error text at the end.
					MultiChanges = True
					ErrorTitle = "Delete Entry"
					ErrorMsg = "Delete the selected entry from this device?"
				Else
					ErrorTitle = "Delete Entries"
					ErrorMsg = "Delete the selected entries from this device?"
				End If

                If MsgBox(ErrorMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, ErrorTitle) = MsgBoxResult.Yes Then

	                ' Marks that the user confirmed, so Finally refreshes caption and buttons and
	                ' a failure message may be shown.
	                SaveMultiChanges = True

	                lvCodes.BeginUpdate()

	                m_IgnoreClicks = True

	                Me.Cursor = Windows.Forms.Cursors.WaitCursor
					
					Dim Row As System.Windows.Forms.ListViewItem
					Dim DeleteList As New List(Of System.Windows.Forms.ListViewItem)
					Dim Code As String
					
					' MultiBegin and MultiEnd bracket a batch in which each row gets its own Begin
					' and Commit, so one failed row does not undo rows already deleted.
					If Not dbAccess.Transaction_MultiBegin() Then
						MultiErrors = True
						
					Else
						Try
							For Each Row In lvCodes.SelectedItems
								Try
									SQL = ""
									Success = True
									
									Code = Row.Text
									
									' A row with a blank code is counted as a failure rather than
									' sent to the database.
									If String.IsNullOrWhiteSpace(Code) Then
										Success = False
									ElseIf Not DBAccess.Transaction_Begin(SQL) Then
										Success = False
									Else
										If Success Then
											If Not dbAccess.SIPIntercom_Delete(m_MacNum, Code) Then
												Success = False
											End If
										End If
										
										' The device flag is written only in the first row that
										' deletes successfully; for example, with three rows where
										' the first fails, the flag goes into the second row's
										' transaction.
										If Success And Not AnyDeleted Then
											If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
												Success = False
											End If
										End If
										
										If Not Success Then
											DBAccess.Transaction_Rollback()
										Else
											If Not DBAccess.Transaction_Commit() Then
												Success = False
											End If
										End If
										
										If Success Then
											SQL = ""
											AnyDeleted = True
											' Rows are collected and removed after the loop,
											' because removing them from lvCodes while enumerating
											' SelectedItems would change that collection mid-loop.
											DeleteList.Add(Row)
										End If
									End If

								Catch ex As Exception
									Success = False
									DBAccess.Transaction_Rollback(SQL)
									Trace.WriteLine(ex.ToString)
									
								Finally
									If Not Success Then MultiErrors = True
								End Try
							Next
							
						Catch ex As Exception
							MultiErrors = True
							Trace.WriteLine(ex.ToString)
							
						Finally
							' MultiEnd runs in Finally so it follows even a failed loop; if it
							' fails, the list and main form are left unchanged even for rows
							' already committed.
							If Not dbAccess.Transaction_MultiEnd Then
								MultiErrors = True
								
							Else
								If AnyDeleted Then
									frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
								End If
								
								If DeleteList.Count > 0 Then

									m_AnyChanged = True

									For Each Row In DeleteList
										lvCodes.Items.Remove(Row)
									Next

								End If
								
							End If
							
						End Try
						
					End If

					lvCodes.Columns(chDest.Index).Width = -2

					lvCodes.EndUpdate()

					' Reselecting the focused item keeps a selection after a deletion, so the
					' Delete key can be pressed again at once.
					If lvCodes.Items.Count > 0 AndAlso lvCodes.SelectedItems.Count = 0 AndAlso lvCodes.FocusedItem IsNot Nothing Then
						lvCodes.FocusedItem.Selected = True
					End If

				End If
				
			End If
			
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			
		Finally
			m_IgnoreClicks = False
			
			lvCodes.EndUpdate()

			' Caption and button refresh happen only when a deletion was actually attempted.
			If SaveMultiChanges Then
				SetFormCaption()
				SetupForSelectedCode()
			End If
			
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End Try
		
		Try
			' Any row failure after confirmation gives one summary message, with singular wording
			' when only one entry was selected.
			If SaveMultiChanges And MultiErrors Then
				If MultiChanges Then
					ErrorMsg = "The selected entry could not be removed at this time."
				Else
					ErrorMsg = "All selected entries could not be removed at this time."
				End If
				MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, "Data Error")
			End If

			If FocusName = cmdDelete.Name.ToUpper Then
				If cmdDelete.Enabled Then cmdDelete.Focus()
			End If
			
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			
		End Try
		
	End Sub
	
	'--------------------------------------------------------------------------------
	Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click
		Dim SQL As String = ""
		Dim Success As Boolean
		Dim AnyDeleted As Boolean
		
		Try
			If lvCodes.Items.Count > 0 Then
                ' DefaultButton2 makes No the default, so pressing Enter does not wipe the list.
                If MsgBox("Delete all SIP Call Forward entries from this device?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Delete All Entries") <> MsgBoxResult.Yes Then
                    Exit Sub
                End If

                Try
                    Success = True

                    lvCodes.BeginUpdate()

                    m_IgnoreClicks = True

                    Me.Cursor = Windows.Forms.Cursors.WaitCursor

                    If Not dbAccess.Transaction_Begin(SQL) Then
                        Success = False
                    Else
	                    If Success Then
	                        ' AnyDeleted reports whether rows actually existed, so the device flag
	                        ' and main form are touched only when something was removed.
	                        If Not dbAccess.SIPIntercom_DeleteFromDevice(m_MacNum, AnyDeleted) Then
	                            Success = False
	                        End If

	                    End If

	                    If Success Then
	                        If AnyDeleted Then
	                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
	                                Success = False
	                            End If
	                        End If
	                    End If

	                    If Not Success Then
	                        dbAccess.Transaction_Rollback()
	                    Else
	                        If Not dbAccess.Transaction_Commit() Then
	                            Success = False
	                        Else

	                            ' The list is cleared only after the commit succeeds; on failure
	                            ' it still shows what the database holds.
	                            lvCodes.Items.Clear()
	                            lvCodes.Columns(chDest.Index).Width = -2

	                            If AnyDeleted Then
	                                m_AnyChanged = True
	                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
	                            End If

	                        End If
	                    End If
                    End If


                Catch ex As Exception
                    Success = False
                    DBAccess.Transaction_Rollback(SQL)
                    Trace.WriteLine(ex.ToString)

                Finally

                    lvCodes.EndUpdate()

                    ' Runs on every path after confirmation so the caption count and Delete All
                    ' state match the list.
                    SetFormCaption()
                    SetupForSelectedCode()

                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    m_IgnoreClicks = False

                    If Not Success Then
                        MsgBox("All entries could not be removed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End Try
			End If
			
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			
		End Try
		
	End Sub
	
	'--------------------------------------------------------------------------------
	Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
		Dim SQL As String = ""
		Dim Cancelled As Boolean
		Dim Success As Boolean
		
		Try
			Success = True
			
			' Update acts only with exactly one row selected; otherwise the handler does nothing
			' and shows no message.
			If lvCodes.SelectedItems.Count = 1 Then
				
				Dim Row As Windows.Forms.ListViewItem = lvCodes.SelectedItems(0)
				Dim CurrentCode As String = Row.Text
				
				' Passing the row's current code lets an unchanged code pass the duplicate check;
				' for example, editing code 123 to 123 skips the lookup, while changing it to 456
				' checks whether 456 already exists.
				If Not VerifyData(CurrentCode, Cancelled) Then
					Success = False
					
				Else
					Me.Cursor = Windows.Forms.Cursors.WaitCursor
					
					Dim Code As String = txtDialCode.Text
					Dim Dest As String = txtDest.Text
					
					Dim With1 As New DataItems.dbSIPIntercom
					With1.MacNum = m_MacNum
					With1.DialCode = Code
					With1.Destination = Dest
					
					If Not DBAccess.Transaction_Begin(SQL) Then
						Success = False
					Else
						If Success Then
							' The old code is passed separately so the stored entry can be found
							' even when the dial code itself changes.
							If Not dbAccess.SIPIntercom_Update(With1, CurrentCode) Then
								Success = False
							End If
						End If
						
						If Success Then
							If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
								Success = False
							End If
						End If
						
						If Not Success Then
							DBAccess.Transaction_Rollback()
						Else
							If Not dbAccess.Transaction_Commit() Then
								Success = False
							Else
								m_AnyChanged = True

								Row.Text = Code
								Row.SubItems(chDest.Index).Text = Dest
								lvCodes.Columns(chDest.Index).Width = -2

								' The list is re-sorted because the edited code may now belong in
								' a different position.
								m_ListSorter.SortListView(lvCodes)
	                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
	                            ' m_IgnoreClicks is False here, so clearing the selection raises
	                            ' SelectedIndexChanged, which clears the edit boxes and disables
	                            ' Update and Delete.
	                            lvCodes.SelectedItems.Clear()

	                            If txtDialCode.Enabled = True Then
	                                txtDialCode.Focus()
	                            End If

	                        End If
	                    End If
					End If
                End If
            End If

        Catch ex As Exception
            Success = False
            DBAccess.Transaction_Rollback(SQL)
            Trace.WriteLine(ex.ToString)

        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
            If Not Success And Not Cancelled Then
                MsgBox("The entry could not be updated at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    Private Sub lvCodes_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvCodes.ColumnClick
        Try
            ' Any selection events raised while the items are reordered are ignored, so the edit
            ' boxes keep their contents.
            m_IgnoreClicks = True

            m_ListSorter.SortOnColumnClick(lvCodes, e.Column)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub lvCodes_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvCodes.DoubleClick
        Try
            ' Reloads the selected row into the boxes, discarding unsaved edits to it.
            SetupForSelectedCode()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    Private Sub lvCodes_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCodes.KeyDown
        Try
            ' Delete key shortcut; it reuses the button handler, including its confirmation
            ' prompt.
            If e.KeyCode = Windows.Forms.Keys.Delete Then
                If lvCodes.SelectedItems.Count > 0 Then
                    cmdDelete_Click(lvCodes, New System.EventArgs)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    Private Sub lvCodes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCodes.SelectedIndexChanged
        Try
            ' Suppressed during bulk changes, which call SetupForSelectedCode themselves once they
            ' finish.
            If Not m_IgnoreClicks Then
                SetupForSelectedCode()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    '--------------------------------------------------------------------------------
    Private Sub txtDest_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDest.KeyPress
        Try
            ' The helper sets KeyAscii to 0 for a rejected character, and marking the event
            ' handled drops it; any error also drops the key. The True argument matches the
            ' AllSIPChars check in VerifyData, which re-checks pasted text on save.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_SIP_Chars_Only(KeyAscii, True)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    Private Sub txtDialCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDialCode.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' Typing filter only; VerifyData still checks the whole code with AllDigits before
            ' saving.
            Call Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    Private Function LoadData() As Boolean
        Dim RetVal As Boolean
        Dim SaveClicksIgnored As Boolean

        Try
            RetVal = True

            ' The caller's flag is saved and restored, so Load's True is not cleared early.
            SaveClicksIgnored = m_IgnoreClicks
            m_IgnoreClicks = True

            lvCodes.BeginUpdate()
            ' The sorter is detached while the list is refilled, then m_ListSorter orders the full
            ' list once at the end.
            lvCodes.ListViewItemSorter = Nothing

            lvCodes.Items.Clear()

            Dim List As List(Of DataItems.dbSIPIntercom) = Nothing

            ' On failure the list stays empty and False is returned; Load does not act on the
            ' result.
            If Not dbAccess.SIPIntercom_GetByBox(m_MacNum, List) Then
                RetVal = False
            Else

                Dim NewItem As Windows.Forms.ListViewItem

                For Each Item As DataItems.dbSIPIntercom In List
                    NewItem = New Windows.Forms.ListViewItem(Item.DialCode)

                    NewItem.SubItems.Add(Item.Destination)

                    lvCodes.Items.Add(NewItem)
                Next

            End If

            lvCodes.Columns(chDest.Index).Width = -2
            m_ListSorter.SortListView(lvCodes)

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)

        Finally
            ' Runs even after an exception so the list is redrawn and the caption and buttons
            ' match whatever rows were loaded.
            lvCodes.EndUpdate()
            SetFormCaption()
            SetupForSelectedCode()
            m_IgnoreClicks = SaveClicksIgnored

        End Try

        Return RetVal
    End Function

    '--------------------------------------------------------------------------------
    Private Sub SetFormCaption()
        Dim NewText As String = ""
        Dim cnt As Integer

        Try
            NewText = "SIP Call Forward"

            ' For example, 0 rows give just the title, 1 row gives "( 1 entry listed )" and 5 rows
            ' give "( 5 entries listed )".
            cnt = lvCodes.Items.Count

            If cnt > 0 Then
                If cnt = 1 Then
                    NewText &= " - ( 1 entry listed )"
                Else
                    NewText &= " - ( " & CStr(cnt) & " entries listed )"
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Assigned in Finally so the caption is set even if counting fails.
            Me.Text = NewText
        End Try

    End Sub

    '--------------------------------------------------------------------------------
    Private Function SetupForSelectedCode() As Boolean
        Dim RetVal As Boolean

        Try
            RetVal = True

            ' Delete All is usable whenever the list has any rows, regardless of selection.
            If lvCodes.Items.Count > 0 Then
                cmdDeleteAll.Enabled = True
            Else
                cmdDeleteAll.Enabled = False
            End If

            ' There are three states: with no selection the boxes are blank and both Update and
            ' Delete are off, with several rows only Delete is on, and with one row its values are
            ' loaded and both are on.
            If lvCodes.SelectedItems.Count = 0 Then
                txtDialCode.Text = ""
                txtDest.Text = ""
                cmdUpdate.Enabled = False

                cmdDelete.Enabled = False

            ElseIf lvCodes.SelectedItems.Count > 1 Then
                txtDialCode.Text = ""
                txtDest.Text = ""
                cmdUpdate.Enabled = False

                cmdDelete.Enabled = True

            Else
                Dim Row As Windows.Forms.ListViewItem = lvCodes.SelectedItems(0)

                ' Values are read by column index, so this stays correct if the column order
                ' changes.
                txtDialCode.Text = Row.SubItems(chDialCode.Index).Text
                txtDest.Text = Row.SubItems(chDest.Index).Text
                cmdUpdate.Enabled = True

                cmdDelete.Enabled = True

            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)

        End Try

        Return RetVal
    End Function

    '--------------------------------------------------------------------------------
    Private Function VerifyData(ByVal CurrentCode As String, ByRef MsgShown As Boolean) As Boolean
        Dim RetVal As Boolean
        Dim sMsg As String
        Dim tempCode As String
        Dim tempDest As String
        Dim bFlag As Boolean
        Dim SetFocusOnClose As Windows.Forms.Control = Nothing

        Try
            Me.Cursor = Windows.Forms.Cursors.WaitCursor

            RetVal = False
            MsgShown = False
            sMsg = ""

            tempCode = Trim(txtDialCode.Text)
            tempDest = Trim(txtDest.Text)

            ' The trimmed values are written back, so callers that re-read the boxes save the
            ' trimmed text.
            txtDialCode.Text = tempCode
            txtDest.Text = tempDest

            ' validate Dial Code
            If sMsg = "" And Not MsgShown Then
                bFlag = False

                ' The code must be exactly CURRENT_CODE_LENGTH digits; if that length were 4,
                ' "123" and "12a4" would both fail.
                If tempCode.Length > 0 And tempCode.Length = CURRENT_CODE_LENGTH AndAlso AllDigits(tempCode) Then
                    bFlag = True
                End If

                If Not bFlag Then
                    sMsg = "A " & CURRENT_CODE_LENGTH & " digit Dial Code is required."
                    SetFocusOnClose = txtDialCode
                End If
            End If

            ' validate Destination
            If sMsg = "" And Not MsgShown Then
                bFlag = False

                ' The destination must be non-blank and pass the same SIP character rule used when
                ' typing.
                If Not String.IsNullOrWhiteSpace(tempDest) Then
                    If AllSIPChars(tempDest, True) Then
                        bFlag = True
                    End If
                End If

                If Not bFlag Then
                    sMsg = "A valid SIP Destination is required."
                    SetFocusOnClose = txtDest
                End If
            End If

            ' make sure Dial Code isn't a duplicate of some other code
            If (sMsg = "") And (Not MsgShown) Then
                ' Skipped when the code is unchanged, so an entry being updated is not reported as
                ' a duplicate of itself.
                If tempCode <> CurrentCode Then
                    If dbAccess.SIPIntercom_CodeInUse(m_MacNum, tempCode) Then
                        sMsg = "An entry for Dial Code '" & tempCode & "' already exists."
                        SetFocusOnClose = txtDialCode
                    End If
                End If
            End If

            ' ------------
            If sMsg = "" And Not MsgShown Then
                RetVal = True
            Else
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Windows.Forms.Cursors.Default
                    MsgBox(sMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                ' Focus moves to the field that failed so the user can correct it at once.
                If SetFocusOnClose IsNot Nothing Then
                    If SetFocusOnClose.Enabled Then SetFocusOnClose.Focus()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            Me.Cursor = Windows.Forms.Cursors.Default

        End Try

        Return RetVal
    End Function
End Class
