' Shows the Ignore List, a set of MAC number and box name pairs held through dbAccess, in a
' two-column ListView, and lets the user add, edit and remove entries. On load it reads the "clear
' Ignore List" flag from the registry into a checkbox and fills the view through FillIgnoreList,
' which the delete handlers also call to bring the view back in line with the database after a
' failure. Add and delete-selected run inside a dbAccess transaction and change the ListView only
' after the commit succeeds; edit and delete-all call dbAccess without one. One clsListViewSorter
' instance keeps the sort order across refills, edits and column clicks, and the checkbox is
' written back to the registry when the form closes.
Option Explicit On
Option Strict On

Imports System.Windows.Forms

Friend Class frmIgnoreList
    Inherits Form

    ''' <summary>
    ''' Shared by Load, ColumnClick and FillIgnoreList; it must be created in Load before
    ''' FillIgnoreList runs, because FillIgnoreList sorts through it.
    ''' </summary>
    Private ListSorter As clsListViewSorter
    ''' <summary>
    ''' MacCol holds the MAC number, the key sent to IgnoreList_DeleteEntry; NameCol holds the box
    ''' name and is re-sized after every change by setting its width to -2, which makes the ListView
    ''' autosize it.
    ''' </summary>
    Private Const MacCol As Integer = 0
    Private Const NameCol As Integer = 1

    ''' <summary>
    ''' Load form
    ''' </summary>
    Private Sub frmIgnoreList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lblMsg.ForeColor = modVIPTool.WORK_COLOR
            Me.Icon = My.Resources.BoxGray

            ListSorter = New clsListViewSorter
            ' Set before the first fill so the initial order is by column index 1, the box name.
            ListSorter.ColumnForSort = 1

            'Get Ignore List clear setting
            chkClearIgnore.Checked = modRegSettings.GetBoolFromReg(REG_KEY_CLEAR_IGNORE, REG_DEF_CLEAR_IGNORE)

            'Fill view with current Ignore List
            If Not FillIgnoreList() Then
                ' FillIgnoreList returns False when the fetch fails or throws, so the form still
                ' opens but may show fewer rows than the database holds.
                MsgBox("Errors occurred and entries may be present in the Ignore List that are not shown.", MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            ' The form's own scaling runs first, then the ListView column widths are scaled by the
            ' same factor.
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(Me.lv1, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmIgnoreList_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Runs on every close, however the form was closed, so the checkbox state always persists.
        Try
            'Save clear at open setting to registry. Will not be cleared as we are closing.
            modRegSettings.SaveBoolToReg(REG_KEY_CLEAR_IGNORE, chkClearIgnore.Checked)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim eMacNum As String, eBoxName As String            'The MAC/name entered on the Add/Edit form
        Dim bOk As Boolean                                  'If DB actions succeeded
        Dim sItemName As String = ""

        Try
            'Deselect any current selection
            lv1.SelectedItems.Clear()

            'Display entry form
            Dim f As New frmIgnoreEntry
            ' Selections were cleared above so that, on success, only the newly added row ends up
            ' selected.
            If f.ShowDialog = DialogResult.OK Then

                bOk = True          'Initial value for DB actions
                Dim bAdded As Boolean = False   'Set if entry was added

                'Entry was made on form
                eMacNum = f.EntryMacNum
                eBoxName = f.EntryBoxName

                'Add this new Ignore List entry
                Dim dbEntry As New VoipDataAccess.DataItems.dbIgnoreList
                dbEntry.MacNum = eMacNum
                dbEntry.BoxName = eBoxName

                ' sItemName goes to Transaction_Begin and is passed again to Transaction_Rollback
                ' in the Catch block, so an exception after Begin rolls back with the same value.
                If Not dbAccess.Transaction_Begin(sItemName) Then
                    bOk = False
                Else

                    'Add the Ignore List entry
                    If bOk AndAlso Not dbAccess.IgnoreList_AddEdit(dbEntry) Then bOk = False

                    If Not bOk Then
                        ' A failed AddEdit is rolled back and the ListView is left untouched.
                        dbAccess.Transaction_Rollback()
                    Else
                        If Not dbAccess.Transaction_Commit() Then
                            bOk = False
                        Else
                            ' The row is added to the view only after a successful commit, so the
                            ' display never shows an entry the database rejected.
                            bAdded = True
                            'Add the new entry
                            Dim lvItem As New ListViewItem(eMacNum)
                            lvItem.SubItems.Add(eBoxName)
                            lvItem.Selected = True
                            lv1.Items.Add(lvItem)
                            lv1.Columns(NameCol).Width = -2
                        End If
                    End If

                End If

                ' bAdded stays False if Begin, AddEdit or Commit fails, and all three cases share
                ' this one message.
                If Not bAdded Then
                    MsgBox("The new entry could not be added at this time.", MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If

            f.Dispose()
            f = Nothing

        Catch ex As Exception
            dbAccess.Transaction_Rollback(sItemName)
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim sMacNum As String
        Dim bOk As Boolean, bChanged As Boolean
        Dim sp As String = ""

        Try
            ' With nothing selected the handler does nothing, and no transaction is started.
            If lv1.SelectedItems.Count > 0 Then
                If MsgBox("Remove the selected entries from the Ignore List?", MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, "Remove Entry") <> MsgBoxResult.Yes Then Exit Sub

                bOk = True
                Me.Cursor = Cursors.WaitCursor

                ' Deleted rows are collected here and removed afterwards, because removing items
                ' from lv1.Items while enumerating it would break the For Each loop.
                Dim tempList As New List(Of ListViewItem)
                If Not dbAccess.Transaction_Begin(sp) Then
                    bOk = False
                Else
                    'Remove DB items from DB, remove from temp list
                    For Each lvi As ListViewItem In lv1.Items
                        If lvi.Selected Then
                            sMacNum = lvi.SubItems(MacCol).Text
                            ' The first failed delete stops the loop; the rollback below then
                            ' undoes any deletes already made in this transaction.
                            If Not dbAccess.IgnoreList_DeleteEntry(sMacNum) Then
                                bOk = False
                                Exit For
                            Else
                                tempList.Add(lvi)
                            End If
                        End If
                    Next

                    'Make DB changes permanent
                    If Not bOk Then
                        dbAccess.Transaction_Rollback()
                    Else
                        ' bChanged is True only when the commit succeeds, and it alone decides
                        ' whether the failure message below is shown.
                        bChanged = dbAccess.Transaction_Commit()

                        'Remove successfully deleted records from ListView
                        If bChanged Then
                            Try
                                lv1.BeginUpdate()
                                For Each lvi As ListViewItem In tempList
                                    lv1.Items.Remove(lvi)
                                Next
                                lv1.Columns(NameCol).Width = -2

                            Catch ex As Exception
                                ' If removing rows from the view throws, the committed database
                                ' state is reloaded through FillIgnoreList so the view matches it.
                                bOk = False
                                Trace.WriteLine(ex.ToString)
                            Finally
                                lv1.EndUpdate()
                                If Not bOk Then Call FillIgnoreList()
                            End Try
                        End If
                    End If
                End If

                If Not bChanged Then
                    ' The cursor is reset before the message box so the dialog is not shown under
                    ' the wait cursor; Finally resets it again in every case.
                    Me.Cursor = Cursors.Default
                    MsgBox("The selected entries could not be removed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            dbAccess.Transaction_Rollback(sp)
            Trace.WriteLine(ex.ToString)

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

	Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click
		Try
			If MsgBox("Remove all entries from the Ignore List?", MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, "Remove All Entries") <> MsgBoxResult.Yes Then Exit Sub

			Me.Cursor = Cursors.WaitCursor

			' No transaction is used here; on failure the view is reloaded from the database so it
			' shows whatever entries are actually left.
			If dbAccess.IgnoreList_DeleteAll() Then
				lv1.Items.Clear()
				lv1.Columns(NameCol).Width = -2
			Else
				Call FillIgnoreList()
				Me.Cursor = Cursors.Default
				MsgBox("All entries could not be removed at this time.", MsgBoxStyle.Exclamation, "Data Error")
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)

		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim sMacNum As String           'Selected items data
        Dim eBoxName As String

        Try
            ' Edit works on the focused item, not on the selection; other selections are cleared
            ' so only the edited row stays highlighted.
            If lv1.FocusedItem IsNot Nothing Then
                Dim lvItem As ListViewItem = lv1.FocusedItem
                lv1.SelectedItems.Clear()
                lvItem.Selected = True
                sMacNum = lvItem.SubItems(MacCol).Text
                eBoxName = lvItem.SubItems(1).Text

                Dim f As New frmIgnoreEntry
                f.EntryMacNum = sMacNum
                f.EntryBoxName = eBoxName
                'Continue only if a changed name was entered
                If f.ShowDialog = DialogResult.OK AndAlso f.EntryBoxName <> eBoxName Then

                    'Get entered name
                    eBoxName = f.EntryBoxName

                    'Add this name for update
                    Dim dbEntry As New VoipDataAccess.DataItems.dbIgnoreList
                    ' The same AddEdit call used by Add receives the unchanged MAC with the new
                    ' name.
                    dbEntry.MacNum = sMacNum
                    dbEntry.BoxName = eBoxName

                    'Update the database and display
                    If dbAccess.IgnoreList_AddEdit(dbEntry) Then
                        lvItem.SubItems(1).Text = eBoxName
                        lv1.Columns(NameCol).Width = -2
                        ' Re-sorts because the new name can move the row when the view is sorted
                        ' by name.
                        lv1.Sort()
                    Else
                        MsgBox("The selected entry could not be modified at this time.", MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End If

                f.Dispose()
                f = Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try
            ' The sorter decides the column and direction from the clicked column index.
            ListSorter.SortOnColumnClick(lv1, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lv1.DoubleClick
        Try
            ' Double-click reuses the Edit handler, so it acts on the focused row.
            cmdEdit_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function FillIgnoreList() As Boolean
        Dim bOk As Boolean              'Init OK flag
        Dim lVIgnoreItem As ListViewItem

        Try
            'Init
            bOk = False
            ' BeginUpdate is paired with EndUpdate in Finally, so painting resumes even if loading
            ' throws.
            lv1.BeginUpdate()

            'Clear any old entries
            lv1.ListViewItemSorter = Nothing
            lv1.Items.Clear()

            Dim i As Integer
            Dim ignoreList As List(Of VoipDataAccess.DataItems.dbIgnoreList) = Nothing
            ' If the fetch fails, the view stays empty and the function returns False; an empty
            ' result still counts as success.
            If dbAccess.IgnoreList_GetAll(ignoreList) Then
                If ignoreList.Count > 0 Then
                    For i = 0 To ignoreList.Count - 1
                        lVIgnoreItem = New ListViewItem(ignoreList(i).MacNum)
                        lVIgnoreItem.SubItems.Add(ignoreList(i).BoxName)
                        lv1.Items.Add(lVIgnoreItem)
                    Next
                End If

                bOk = True
            End If


            'Resize name column
            lv1.Columns(NameCol).Width = -2
            ' Applies the sorter's current column and direction, so a refill keeps the order the
            ' user last chose.
            ListSorter.SortListView(lv1)

            Return bOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bOk

        Finally
            lv1.EndUpdate()
        End Try
    End Function

End Class
