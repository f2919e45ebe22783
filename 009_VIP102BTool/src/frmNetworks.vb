' Shows the stored subnets in a grid and lets the user add, edit, delete and switch subnets active
' or inactive. Add and edit go through the frmSubnet dialog, and deletes run inside a dbAccess
' transaction. Active-checkbox changes stay in the grid and set m_InfoChanged until PerformSave
' writes them all in one transaction. SaveAndContinue runs that save before any action that opens
' another dialog or closes the form. m_IgnoreClicks mutes the handlers while the code itself
' changes controls. The sort choice is kept in the registry, and dg1_SortCompare orders rows by
' keys stored in cell Tags.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport

Friend Class frmNetworks
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When True, the combo, header-checkbox and cell-dirty handlers do nothing, so changes made by
    ''' the code are not treated as user edits.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
	''' <summary>
	''' Set when any row's active checkbox differs from what was loaded; PerformSave writes to the
	''' database only while this is True, and a successful save or a reload clears it.
	''' </summary>
	Private m_InfoChanged As Boolean
	''' <summary>
	''' Holds the scale factor recorded in ScaleControl, which SetupList uses to scale the active
	''' column's minimum width.
	''' </summary>
	Private m_Scaler As GuiScaler = New GuiScaler()
	''' <summary>
	''' Back and selection colours of an active cell, so the selection highlight does not hide the
	''' state; DISABLED_COLOR is the inactive pair.
	''' </summary>
	Private ReadOnly ACTIVE_COLOR As Color = Color.SkyBlue
	Private ReadOnly DISABLED_COLOR As Color = Color.Gainsboro

	Protected Overloads Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
		Try
            ' The base scaling runs first, and only then is the factor recorded for later width
            ' calculations.
            MyBase.ScaleControl(factor, specified)

            'save new factor
            m_Scaler.AdjustCurrentFactor(factor)

        Catch ex As Exception
			Trace.WriteLine(ex.ToString())
		End Try
	End Sub

	Private Sub frmNetworks_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim Success As Boolean
		Try
			Success = True
			' Stays True through InitSortType and SetupList, so selecting the stored sort and
			' setting the header checkbox neither writes the registry nor changes every row.
			m_IgnoreClicks = True
			Me.Icon = My.Resources.Network
			InitSortType()
            If SetupList() = False Then Success = False
        Catch ex As Exception
			Success = False
			Trace.WriteLine(ex.ToString)
		Finally
			m_IgnoreClicks = False
			' Cleared after loading, so the form opens with nothing to save.
			m_InfoChanged = False
			If Success = False Then
				MsgBox("Errors occurred and all network definitions may not be available.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Errors Occurred")
			End If
		End Try
	End Sub

    Private Sub frmNetworks_Click(sender As Object, e As EventArgs) Handles Me.Click
        Try
            ' Clicking the form background outside the grid clears any row selection.
            dg1.ClearSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cboSort_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSort.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False AndAlso cboSort.SelectedItem IsNot Nothing Then
                ' The list item's value is cast back to the enum, and that value is written to the
                ' registry so SetupList and SortGrid use it later.
                Dim NewSort As SubnetSortTypes = CType(DirectCast(cboSort.SelectedItem, clsItemForList).ItemVal, SubnetSortTypes)
                SaveStringToReg(REG_KEY_SUBNET_SORT, NewSort)
                'changed to default sort
                If NewSort = SubnetSortTypes.Description Then
                    ' Description sort goes through dg1_SortCompare's description branch, with
                    ' network address and CIDR as tie-breakers; any other choice sorts by the
                    ' subnet column.
                    dg1.Sort(colDesc, System.ComponentModel.ListSortDirection.Ascending)
                Else
                    dg1.Sort(colSubnet, System.ComponentModel.ListSortDirection.Ascending)
                End If
                dg1.ClearSelection()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub chkActive_CheckedChanged(sender As Object, e As EventArgs) Handles chkActive.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                ' The header checkbox acts as "set all": each row whose active value differs is
                ' flipped and recoloured, and any flip marks the form as changed. Setting it while
                ' m_IgnoreClicks is True only changes the checkbox.
                Dim ColIndex As Integer = colActive.Index
                Dim NewActiveState As Boolean = chkActive.Checked
                'set all
                For Each DGRow As DataGridViewRow In dg1.Rows
                    If CBool(DGRow.Cells(ColIndex).Value) <> NewActiveState Then
                        m_InfoChanged = True
                        DGRow.Cells(ColIndex).Value = NewActiveState
                        SetCellColor(DGRow.Cells(ColIndex), NewActiveState)
                    End If
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
		Dim NewSubnet As frmSubnet
		Dim ResultObj As dbSubnet
		Dim NewRow As DataGridViewRow
		Try
			' Unsaved active changes are written first, so the new subnet is added against a saved
			' state; if the save fails and the user declines to go on, nothing opens.
			If SaveAndContinue() = True Then
				NewSubnet = New frmSubnet()
				' A SubnetID of 0 opens the dialog for a new subnet; ResultObj stays Nothing when
				' nothing was created.
				NewSubnet.SubnetID = 0
				NewSubnet.LockActive = False
				NewSubnet.ShowDialog()
				ResultObj = NewSubnet.ResultObj
				If ResultObj IsNot Nothing Then
					Try
						' Muted so that unchecking the header checkbox for an inactive new subnet
						' does not switch every other row to inactive.
						m_IgnoreClicks = True
						NewRow = Me.AddSubnet(ResultObj)
						If NewRow IsNot Nothing Then
							SetupButtons()
							SortGrid()
							' The header checkbox stays checked only while every subnet is active,
							' so adding an inactive one unchecks it.
							If ResultObj.Active = False Then chkActive.Checked = False
							NewRow.Selected = True
							' Setting the current cell scrolls the new row into view after the
							' resort moved it.
							dg1.CurrentCell = NewRow.Cells(colDesc.Index)
						End If
                    Catch ex As Exception
						Trace.WriteLine(ex.ToString)
					Finally
						m_IgnoreClicks = False
					End Try
                    ' The main form is refreshed after any successful add, even if the row could
                    ' not be shown here.
                    frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                End If
				NewSubnet.Dispose()
				NewSubnet = Nothing
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Try
			If SaveAndContinue() = True Then Me.Close()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim SubnetID As Integer
		Dim MsgStr As String
		Dim DescStr As String
		Dim SubnetStr As String
		Dim DelRow As DataGridViewRow
		Dim Response As Integer
		Dim Success As Boolean
		Dim Process As String = ""
		Try
            Success = True
            ' With no selection and a single row, that row is selected, so Delete acts on the only
            ' subnet.
            If dg1.SelectedRows.Count = 0 AndAlso dg1.Rows.Count = 1 Then dg1.Rows(0).Selected = True
            If dg1.SelectedRows.Count > 0 Then
                DelRow = dg1.SelectedRows(0)
                ' The row Tag holds the subnet ID set in AddSubnet.
                SubnetID = CInt(DelRow.Tag)
                SubnetStr = CStr(DelRow.Cells(colSubnet.Index).Value)
                DescStr = CStr(DelRow.Cells(colDesc.Index).Value)
                ' The prompt names the subnet by its description, or by its network address when
                ' the description is blank.
                If String.IsNullOrWhiteSpace(DescStr) = False Then
                    MsgStr = "Delete '" & DescStr & "' and its associated IP addresses?"
                Else
                    MsgStr = "Delete subnet " & SubnetStr & " and its associated IP addresses?"
                End If
                ' DefaultButton2 makes No the default answer.
                Response = MsgBox(MsgStr, MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Delete Subnet")
                If Response = MsgBoxResult.Yes Then
                    Me.Cursor = Cursors.WaitCursor
                    If dbAccess.Transaction_Begin(Process) = False Then
                        Success = False
                    Else
                        If Success = True Then
                            ' The subnet's IP ranges are deleted before the subnet row, in the
                            ' same transaction, so a failure at either step rolls both back.
                            If dbAccess.IPRanges_DeleteAllForSubnet(SubnetID) = False Then Success = False
                        End If
                        If Success = True Then
                            If dbAccess.Subnets_Delete(SubnetID) = False Then Success = False
                        End If
                        If Success = False Then
                            dbAccess.Transaction_Rollback()
                        ElseIf dbAccess.Transaction_Commit() = False Then
                            Success = False
                        Else
                            ' The grid row is removed only after a successful commit, so the grid
                            ' and the database stay in step.
                            dg1.Rows.Remove(DelRow)
                            SetupButtons()
                            ' The main form's subnet lookup is cleared and the display refreshed,
                            ' so it drops the deleted subnet.
                            frmMaine.DefInstance.ClearSubnetLookup()
                            frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                        End If
                    End If
                End If
            End If
		Catch ex As Exception
			Success = False
			dbAccess.Transaction_Rollback(Process)
			Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = Cursors.Default
			' The error box appears only if the user confirmed; a declined prompt leaves Success
			' True and Response No.
			If Success = False And Response = MsgBoxResult.Yes Then
				MsgStr = "The selected subnet could not be completely removed at this time."
				MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Data Error")
			End If
		End Try
	End Sub

	Private Sub cmdDeleteAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteAll.Click
		Dim Response As Integer
		Dim Success As Boolean
		Dim Process As String = ""
		Try
            Success = True
            If dg1.Rows.Count > 0 Then
                Response = MsgBox("Delete all subnets and their associated IP addresses?", MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Delete All Subnets")
                If Response = MsgBoxResult.Yes Then
                    Me.Cursor = Cursors.WaitCursor
                    If dbAccess.Transaction_Begin(Process) = False Then
                        Success = False
                    Else
                        If Success = True Then
                            ' Deletes run in this order, IP pool, then IP ranges, then subnets, in
                            ' one transaction; the first failure skips the rest and rolls back.
                            If dbAccess.IPPool_DeleteAll() = False Then Success = False
                        End If
                        If Success = True Then
                            If dbAccess.IPRanges_DeleteAll() = False Then Success = False
                        End If
                        If Success = True Then
                            If dbAccess.Subnets_DeleteAll() = False Then Success = False
                        End If
                        If Success = False Then
                            dbAccess.Transaction_Rollback()
                        ElseIf dbAccess.Transaction_Commit() = False Then
                            Success = False
                        Else
                            ' Rows are cleared only after the commit; SetupButtons then disables
                            ' the row actions.
                            dg1.Rows.Clear()
                            SetupButtons()
                            frmMaine.DefInstance.ClearSubnetLookup()
                            frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
			Success = False
			dbAccess.Transaction_Rollback(Process)
			Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = Cursors.Default
			If Success = False And Response = MsgBoxResult.Yes Then MsgBox("All the subnets could not be deleted at this time.", MsgBoxStyle.Exclamation, "Data Error")
		End Try
	End Sub

	Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click
        Dim SubnetBox As frmSubnet, ResultObj As dbSubnet, SubnetID As Integer, SelRow As DataGridViewRow
		Try
			' As in delete, a single unselected row is selected, so Enter or Edit works on it.
			If dg1.SelectedRows.Count = 0 AndAlso dg1.Rows.Count = 1 Then dg1.Rows(0).Selected = True
			If dg1.SelectedRows.Count > 0 Then
				If SaveAndContinue() = True Then
					' Selection is checked again after the save, because SaveAndContinue can show
					' a message box and refresh the main form before returning.
					If dg1.SelectedRows.Count > 0 Then
						SelRow = dg1.SelectedRows(0)
						SubnetID = CInt(SelRow.Tag)
						SubnetBox = New frmSubnet()
						SubnetBox.SubnetID = SubnetID
						SubnetBox.LockActive = False
						SubnetBox.ShowDialog(Me)
						ResultObj = SubnetBox.ResultObj
						If ResultObj IsNot Nothing Then
                            ' The main form's copy of the description is updated before the grid
                            ' row, using the returned record.
                            frmMaine.DefInstance.UpdateSubnetDesc(ResultObj)
                            Try
								' Muted so that unchecking the header for an inactive edited
								' subnet does not change the other rows.
								m_IgnoreClicks = True
								SetRowValues(SelRow, ResultObj)
								SortGrid()
                                If ResultObj.Active = False Then chkActive.Checked = False
                            Catch ex As Exception
								Trace.WriteLine(ex.ToString)
							Finally
								m_IgnoreClicks = False
							End Try
                            SetupButtons()
                        End If
                        ' The dialog can change devices or identity even when ResultObj is
                        ' Nothing, so this refresh is checked separately.
                        If SubnetBox.AnyDeviceModified = True Or SubnetBox.IdentityChanged = True Then
                            frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                        End If
                        SubnetBox.Dispose()
                        SubnetBox = Nothing
                    End If
                End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdScanning_Click(sender As Object, e As EventArgs) Handles cmdScanning.Click
        Dim ScanBox As frmScanUnicast
        Try
            If SaveAndContinue() = True Then
                ScanBox = New frmScanUnicast()
                ScanBox.ShowDialog(Me)
                ScanBox.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSettings_Click(sender As Object, e As EventArgs) Handles cmdSettings.Click
        Dim frm As frmToolSettings
        Try
            If SaveAndContinue() = True Then
                frm = New frmToolSettings()
                frm.ShowDialog(Me)
                frm.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dg1.CellDoubleClick
        Try
            ' Ignores the header row (index -1) and the first column, and only opens the editor
            ' while Edit is enabled.
            If dg1.SelectedRows.Count > 0 AndAlso (e.RowIndex >= 0 And e.ColumnIndex > 0) AndAlso cmdEdit.Enabled Then cmdEdit_Click(cmdEdit, New EventArgs)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Dim NewActiveState As Boolean
        Try
            ' Handles only user changes to an active-column cell.
            If m_IgnoreClicks = False AndAlso dg1.IsCurrentCellDirty = True AndAlso dg1.CurrentCell.ColumnIndex = colActive.Index Then
                m_InfoChanged = True
                ' Commits the edit at once, so the checkbox value and colour change on the click
                ' rather than when the cell loses focus.
                dg1.CommitEdit(DataGridViewDataErrorContexts.Commit)
                NewActiveState = CBool(dg1.CurrentCell.Value)
                SetCellColor(dg1.CurrentCell, NewActiveState)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_KeyDown(sender As Object, e As KeyEventArgs) Handles dg1.KeyDown
        Try
            ' Delete and Enter follow the Delete and Edit buttons only while those buttons are
            ' enabled; Enter is always marked handled, so the grid does not also move to the next
            ' row.
            If e.KeyCode = Keys.Delete Then
                If cmdDelete.Enabled = True Then
                    e.Handled = True
                    cmdDelete_Click(cmdDelete, New EventArgs)
                End If
            ElseIf e.KeyCode = Keys.Enter Then
                e.Handled = True
                If cmdEdit.Enabled AndAlso dg1.SelectedRows.Count > 0 Then cmdEdit_Click(cmdEdit, New EventArgs)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_MouseUp(sender As Object, e As MouseEventArgs) Handles dg1.MouseUp
        Try
            ' A left click on empty grid space clears the selection.
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso dg1.HitTest(e.X, e.Y).Type = DataGridViewHitTestType.None Then dg1.ClearSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles dg1.SortCompare
        Dim Row1 As DataGridViewRow
        Dim Row2 As DataGridViewRow
        Dim Desc1 As String
        Dim Desc2 As String
        Dim tmp1 As Integer
        Dim tmp2 As Integer
        Dim Str1 As String
        Dim Str2 As String
        Dim Result As Integer
        Dim ColIndex As Integer
        Try
            Row1 = dg1.Rows(e.RowIndex1)
            Row2 = dg1.Rows(e.RowIndex2)
            ColIndex = e.Column.Index
            ' Mask and gateway sort by the string from BuildIPSeq kept in the cell Tag, not by the
            ' displayed address text.
            If ColIndex = colMask.Index OrElse ColIndex = colGateway.Index Then
                Str1 = CStr(Row1.Cells(e.Column.Index).Tag)
                Str2 = CStr(Row2.Cells(e.Column.Index).Tag)
                e.SortResult = String.Compare(Str1, Str2)
                e.Handled = True
            ElseIf ColIndex = colSubnet.Index Then
                Str1 = CStr(Row1.Cells(colSubnet.Index).Tag)
                Str2 = CStr(Row2.Cells(colSubnet.Index).Tag)
                Result = String.Compare(Str1, Str2)
                If Result = 0 Then
                    tmp1 = CInt(Row1.Cells(colCIDR.Index).Value)
                    tmp2 = CInt(Row2.Cells(colCIDR.Index).Value)
                    Result = tmp1.CompareTo(tmp2)
                    If Result = 0 Then
                        Desc1 = Trim(CStr(Row1.Cells(colDesc.Index).Tag))
                        Desc2 = Trim(CStr(Row2.Cells(colDesc.Index).Tag))
                        Result = String.Compare(Desc1, Desc2)
                    End If
                End If
                e.SortResult = Result
                e.Handled = True
            ElseIf ColIndex = colDesc.Index Then
                Desc1 = Trim(CStr(Row1.Cells(colDesc.Index).Tag))
                Desc2 = Trim(CStr(Row2.Cells(colDesc.Index).Tag))
                Result = String.Compare(Desc1, Desc2)
                If Result = 0 Then
                    Str1 = CStr(Row1.Cells(colSubnet.Index).Tag)
                    Str2 = CStr(Row2.Cells(colSubnet.Index).Tag)
                    Result = String.Compare(Str1, Str2)
                    If Result = 0 Then
                        tmp1 = CInt(Row1.Cells(colCIDR.Index).Value)
                        tmp2 = CInt(Row2.Cells(colCIDR.Index).Value)
                        Result = tmp1.CompareTo(tmp2)
                    End If
                End If
                e.SortResult = Result
                e.Handled = True
            End If
        Catch ex As Exception
        End Try
	End Sub

	Private Function AddSubnet(ByVal SubnetRec As dbSubnet) As DataGridViewRow
		Dim Row As DataGridViewRow
		Try
			Row = New DataGridViewRow
			' CreateCells builds one cell per dg1 column, so the column index lookups in
			' SetRowValues are valid.
			Row.CreateCells(dg1)
			' The subnet ID is kept on the row so delete, edit and save can find the record.
			Row.Tag = SubnetRec.SubnetID
			Row.Cells(colDesc.Index).Style.Padding = New Padding(5, 0, 0, 0)
			SetRowValues(Row, SubnetRec)
			dg1.Rows.Add(Row)
			Return Row
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return Nothing
		End Try
	End Function

	Private Sub InitSortType()
		Dim SortSel As SubnetSortTypes
		Try
			' Index 0 is selected first so the combo always has a selection before the stored
			' value is tried.
			cboSort.Items.Clear()
			cboSort.Items.Add(New clsItemForList(CInt(SubnetSortTypes.NetAddress), "Network Address"))
			cboSort.Items.Add(New clsItemForList(CInt(SubnetSortTypes.Description), "Description"))
			cboSort.SelectedIndex = 0
			' Val turns a missing or non-numeric registry string into 0. A value that matches no
			' list item falls back to NetAddress.
			SortSel = CInt(Val(GetStringFromReg(REG_KEY_SUBNET_SORT, SubnetSortTypes.NetAddress)))
			If SelectComboByValue(cboSort, SortSel) = False Then Call SelectComboByValue(cboSort, SubnetSortTypes.NetAddress)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Function PerformSave() As Boolean
		Dim SubnetID As Integer
		Dim ActiveState As Boolean
		Dim Changed As Boolean
		Dim RowChanged As Boolean
		Dim NeedRefresh As Boolean
        Dim Process As String = ""
        Dim Success As Boolean
		Try
			Success = True
			Changed = False
			' Having nothing to save, or having no rows, counts as success, so SaveAndContinue
			' lets the action go ahead.
			If m_InfoChanged = False Then
				Changed = True
			ElseIf dg1.Rows.Count = 0 Then
				Changed = True
			Else
				Me.Cursor = Cursors.WaitCursor
				If dbAccess.Transaction_Begin(Process) = False Then
					Success = False
				Else
					' Every row's active state is sent, and RowChanged reports whether the
					' database value differed. The first failure stops the loop and the whole
					' transaction rolls back.
					For Each DGRow As DataGridViewRow In dg1.Rows
						SubnetID = CInt(DGRow.Tag)
						ActiveState = CBool(DGRow.Cells(colActive.Index).Value)
						If dbAccess.Subnets_SetActiveState(SubnetID, ActiveState, RowChanged) = False Then
							Success = False
							Exit For
						ElseIf RowChanged = True Then
							NeedRefresh = True
						End If
					Next
					If Success = False Then
						dbAccess.Transaction_Rollback()
					Else
						' Success here is the commit result. The main form is refreshed only when
						' some row's state actually changed.
						Changed = dbAccess.Transaction_Commit()
						If NeedRefresh = True Then
							frmMaine.DefInstance.ClearSubnetLookup()
                            frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                        End If
                    End If
				End If
			End If
		Catch ex As Exception
			Success = False
			dbAccess.Transaction_Rollback(Process)
			Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = Cursors.Default
			' The changed flag is cleared only after a save or when there was nothing to save, so
			' a failed save is retried by the next action.
			If Changed = True Then m_InfoChanged = False
        End Try
		Return Changed
	End Function

	Private Function SaveAndContinue() As Boolean
		Try
			' Returns True after a successful save, or when the user chooses to continue despite a
			' failed save; otherwise the calling action stops.
			If PerformSave() = True Then
				Return True
            ElseIf MsgBox("The settings could not be saved.  Do you want to continue?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Data Error") = MsgBoxResult.Yes Then
                Return True
            End If
            Return False
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Function

	Private Sub SetAllCheckLocation(ByVal chk As CheckBox, ByVal col As DataGridViewColumn)
		'Get the column header cell location, then set the checkbox in the center of this cell.
		'NOTE: the checkbox is in the OBJECT layer
		Dim RectPos As Rectangle
		Dim NewLoc As Point
		Try
			If chk IsNot Nothing And col IsNot Nothing Then
				' Row index -1 gives the column header cell, in the grid's client coordinates.
				RectPos = dg1.GetCellDisplayRectangle(col.Index, -1, False)
                ' dg1.Left converts to the parent's coordinates, and the checkbox is centred
                ' across the header width; Top is kept. Example: Left 10, header X 0, width 60,
                ' checkbox width 14 gives X = 10 + 0 + (46 \ 2) = 33.
                NewLoc = New Point(dg1.Left + RectPos.Location.X + ((RectPos.Width - chk.Width) \ 2), chk.Top)
                chk.Location = NewLoc
            End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub SetCellColor(ByVal CellObj As DataGridViewCell, ByVal ActiveState As Boolean)
        If CellObj IsNot Nothing Then
            If ActiveState = True Then
                CellObj.Style.BackColor = ACTIVE_COLOR
                CellObj.Style.SelectionBackColor = ACTIVE_COLOR
            Else
                CellObj.Style.BackColor = DISABLED_COLOR
                CellObj.Style.SelectionBackColor = DISABLED_COLOR
            End If
        End If
	End Sub

	''' <summary>
	''' Each cell's Value holds the displayed text and its Tag holds the sort key used by
	''' dg1_SortCompare. Nothing is changed if either argument is Nothing.
	''' </summary>
	Private Sub SetRowValues(ByRef dgRow As DataGridViewRow, ByVal SubnetRec As dbSubnet)
		If dgRow IsNot Nothing And SubnetRec IsNot Nothing Then
            dgRow.Cells(colActive.Index).Value = SubnetRec.Active
            SetCellColor(dgRow.Cells(colActive.Index), SubnetRec.Active)
            dgRow.Cells(colDesc.Index).Value = SubnetRec.NameString
			dgRow.Cells(colDesc.Index).Tag = SubnetRec.Description
			dgRow.Cells(colSubnet.Index).Value = SubnetRec.Subnet
			dgRow.Cells(colSubnet.Index).Tag = SubnetRec.SeqNum
			dgRow.Cells(colMask.Index).Value = SubnetRec.NetMask
			' Mask and gateway keep BuildIPSeq output as their Tag, and subnet keeps SeqNum, so
			' sorting follows those keys rather than the text.
			dgRow.Cells(colMask.Index).Tag = BuildIPSeq(SubnetRec.NetMask)
			dgRow.Cells(colGateway.Index).Value = SubnetRec.Gateway
			dgRow.Cells(colGateway.Index).Tag = BuildIPSeq(SubnetRec.Gateway)
            dgRow.Cells(colCIDR.Index).Value = SubnetRec.CIDR
        End If
	End Sub

	Private Function SetupButtons() As Boolean
		Dim HasSubnets As Boolean
		Try
			' Edit, Delete, Delete All and scanning depend on there being any rows. With no rows,
			' pending active changes are dropped because there is nothing to save.
			HasSubnets = (dg1.Rows.Count > 0)
			cmdEdit.Enabled = HasSubnets
			cmdDelete.Enabled = HasSubnets
			cmdDeleteAll.Enabled = HasSubnets
			cmdScanning.Enabled = HasSubnets
			If HasSubnets = False Then m_InfoChanged = False
        Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	Private Function SetupList() As Boolean
		Dim SubnetList As List(Of dbSubnet)
		Dim OrigIgnoreClicks As Boolean
		Dim Success As Boolean
		Dim HasActive As Boolean
		Dim SortType As SubnetSortTypes
		Try
			SubnetList = Nothing
			Success = True
			HasActive = True
			' The caller's m_IgnoreClicks is saved and restored in Finally, so it can be called
			' while already muted.
			OrigIgnoreClicks = m_IgnoreClicks
			m_IgnoreClicks = True
			dg1.SuspendLayout()
			dg1.Rows.Clear()
            colActive.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            colActive.MinimumWidth = m_Scaler.ScaleWidthByCurrent(60)
            SortType = CInt(Val(GetStringFromReg(REG_KEY_SUBNET_SORT, SubnetSortTypes.NetAddress)))
			' The sort type read from the registry is passed to Subnets_GetAll. SortGrid still
			' reapplies the grid's own order afterwards.
			If dbAccess.Subnets_GetAll(SubnetList, False, SortType) = False Then
				Success = False
				HasActive = False
			ElseIf SubnetList.Count = 0 Then
				HasActive = False
			Else
				For Each cSub As dbSubnet In SubnetList
					If AddSubnet(cSub) Is Nothing Then
						Success = False
					ElseIf cSub.Active = False Then
						HasActive = False
					End If
				Next
			End If
		Catch ex As Exception
			Success = False
			Trace.WriteLine(ex.ToString)
		Finally
			' The Finally block runs even after an error, so buttons, sort, header checkbox
			' position and flags match whatever rows did load.
			SetupButtons()
			SortGrid()
			dg1.ClearSelection()
			dg1.ResumeLayout()
			' Setting the checkbox while m_IgnoreClicks is True leaves the rows as loaded.
			chkActive.Checked = HasActive
			SetAllCheckLocation(chkActive, colActive)
			m_IgnoreClicks = OrigIgnoreClicks
			m_InfoChanged = False
		End Try
		Return Success
	End Function

	Public Sub SortGrid()
		Try
			' With no sorted column yet, the registry preference picks the column. Otherwise the
			' current column and direction are reapplied, so added or edited rows move into place.
			If dg1.SortedColumn Is Nothing Then
				'initialize sort
				If CInt(Val(GetStringFromReg(REG_KEY_SUBNET_SORT, SubnetSortTypes.NetAddress))) = SubnetSortTypes.Description Then
					dg1.Sort(colDesc, System.ComponentModel.ListSortDirection.Ascending)
				Else
					dg1.Sort(colSubnet, System.ComponentModel.ListSortDirection.Ascending)
				End If
			ElseIf dg1.SortOrder = SortOrder.Descending Then
				dg1.Sort(dg1.SortedColumn, System.ComponentModel.ListSortDirection.Descending)
			Else
				dg1.Sort(dg1.SortedColumn, System.ComponentModel.ListSortDirection.Ascending)
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub
End Class
