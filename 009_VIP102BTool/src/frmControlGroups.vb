' Lists the stored control groups and lets the user add, edit, delete and resolve conflicts for
' them. Every change goes straight to the database through dbAccess, and lvCodes is then patched
' or rebuilt to match. LoadData fills lvCodes. Selecting exactly one row makes
' lvCodes_SelectedIndexChanged fill lvConflicts with the group's current name plus any conflict
' entries, and the form grows to show that panel. Adds and edits go through the
' frmControlGroupsEdit dialog, while deletes and conflict resolution run inside database
' transactions that are rolled back when any step fails. The shared IgnoreClicks flag suppresses
' selection handling during rebuilds and sorts, and m_MainNeedsRefresh decides whether the main
' form is redrawn when this form closes.
Imports System.Windows.Forms
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

#Region " Control Groups Form Class "
''' <summary>
''' Each lvCodes row holds the dial code as item text, then the group name and member count as
''' sub-items. CONF_COLOR, WORK_COLOR, FAIL_COLOR and dbAccess are used here but defined elsewhere.
''' </summary>
Friend Class frmControlGroups
    Inherits System.Windows.Forms.Form

#Region " Control Group Constants "
    ''' <summary>
    ''' Sub-item indexes for lvCodes rows: 0 is the item text (dial code), 1 the group name, 2 the
    ''' member count. lvConflicts reuses CodeCol for its device-name column.
    ''' </summary>
    Const CodeCol As Integer = 0
    Const NameCol As Integer = 1
    Const MemCol As Integer = 2
#End Region
#Region " Control Group Form Variables "
    ''' <summary>
    ''' Accumulates the scale factor passed to ScaleControl so SetupButtonImages can choose between
    ''' large and small images.
    ''' </summary>
    Dim m_Scaler As New GuiScaler
    ''' <summary>
    ''' These are the two form heights that SetConflictState switches between. Both are measured
    ''' once in the Load handler, so layout changes to the conflict controls must keep that
    ''' calculation valid.
    ''' </summary>
    Dim NormalHeight As Integer
    Dim ConflictsHeight As Integer
    ''' <summary>
    ''' While True, lvCodes_SelectedIndexChanged does nothing. It is raised around list rebuilds and
    ''' column sorts so that passing selection changes neither reload lvConflicts nor toggle the
    ''' buttons.
    ''' </summary>
    Dim IgnoreClicks As Boolean
    ''' <summary>
    ''' Two separate sorters let lvCodes and lvConflicts each keep their own sort state.
    ''' </summary>
    Dim CodeSorter As clsListViewSorter
    Dim ConfSorter As clsListViewSorter
    Dim m_MainNeedsRefresh As Boolean 'changes were made that require a refresh of the main form
    ''' <summary>
    ''' Maps a MAC number to a device display name for the conflict list. It is not created in this
    ''' class, so AddConflictListItem falls back to the raw MAC number when the map is Nothing or
    ''' lacks the key.
    ''' </summary>
    Private m_BoxNames As Dictionary(Of String, String)
#End Region

#Region " Code Windows Form Display "
    ''' <summary>
    ''' Runs the setup steps in order: the sorters must exist before LoadData sorts with CodeSorter,
    ''' and both heights must be captured before SetConflictState applies NormalHeight.
    ''' </summary>
    Private Sub frmControlGroups_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            'Set the formIcon
            Me.Icon = My.Resources.BoxGray

            ' Starts clean so closing without changes skips the main-form refresh.
            m_MainNeedsRefresh = False

            'Instantiate the column sorting objects
            CodeSorter = New clsListViewSorter
            ' ConfSorter is also needed by the first lvCodes_SelectedIndexChanged call, which
            ' LoadData makes from its Finally block.
            ConfSorter = New clsListViewSorter

            'Save the original size of the list
            ConflictsHeight = Me.Height
            ' The designer height includes the conflict area, so the collapsed height subtracts
            ' the list, its label and twice the gap between them. Example: height 500, list 150,
            ' label 15 and a gap of 300 - 280 - 15 = 5 give 500 - 150 - 15 - 10 = 325.
            NormalHeight = Me.Height - lvConflicts.Height - lblConflicts.Height - (2 * (lvConflicts.Top - lblConflicts.Top - lblConflicts.Height))

            'Hide the conflicts components
            SetConflictState(False)

            'Load the device names
            dbAccess.Boxes_GetAllNames(m_BoxNames)

            'Load the current data 
            LoadData()

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            ' Cleared even if loading threw, so later selection changes are still handled.
            Me.IgnoreClicks = False
        End Try
    End Sub
    ''' <summary>
    ''' Only redraws the main form when a change set m_MainNeedsRefresh; it then calls
    ''' frmMaine.DefInstance.RefreshDisplay and CheckForEmptyRelayGroups under a wait cursor, which
    ''' the Finally block restores.
    ''' </summary>
    Private Sub frmControlGroups_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            'If needed, refresh the main forms display to show the change(s)
            If (m_MainNeedsRefresh) Then
                Me.Cursor = Cursors.WaitCursor
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                CheckForEmptyRelayGroups()
            End If

        Catch ex As Exception
            'log the exception
            Trace.WriteLine(ex.ToString)
        Finally
            'Restore the cursor
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            'log the exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the edit dialog with an empty code and name. Nothing changes unless the dialog reports
    ''' GroupChanged.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            Dim DialCode As String
            Dim GroupName As String
            Dim NumMembers As Integer

            Dim AddDlg As New frmControlGroupsEdit
            AddDlg.CurrCode = "" 'default
            AddDlg.CurrName = "" 'default
            AddDlg.ShowDialog()
            If AddDlg.GroupChanged Then

                m_MainNeedsRefresh = True

                'Get the new values
                DialCode = AddDlg.CurrCode
                GroupName = AddDlg.CurrName
                ' Reads the member count fresh from the database for the returned code rather than
                ' trusting the dialog.
                NumMembers = dbAccess.RelayGroupMems_GetNumMembers(DialCode)

                ' The new row is added without conflict colouring. If adding the row fails, the
                ' whole list is reloaded so it still matches the stored data.
                If (AddListItem(DialCode, GroupName, NumMembers, False)) Then
                    'Adjust the forms caption to reflect the command count
                    SetFormCaption()
                    SetMembersError()
                    ' Clearing the selection raises SelectedIndexChanged, which disables Edit and
                    ' Delete and hides the conflict panel.
                    lvCodes.SelectedItems.Clear()
                Else
                    LoadData()
                End If
            End If

            ' The dialog is disposed whether or not anything changed.
            AddDlg.Dispose()
            AddDlg = Nothing

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Asks for confirmation, using singular or plural wording from the selection count.
    ''' PerformDeleteEntries(True) then deletes each selected group in its own transaction. The
    ''' error message appears whenever any group failed, even if others were removed.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim DlgCaption As String
        Dim DlgMsg As String
        Dim NumMarked As Integer

        ' Captured before the delete because removing rows and reselecting can move focus. It is
        ' used afterwards to hand focus back to the Delete button.
        Dim FocusName As String = "" 'get the currently selected control name

        Try
            'Get the active control name
            If (Not Me.ActiveControl Is Nothing) Then
                FocusName = UCase(Me.ActiveControl.Name)
            End If

            'Get the number of rows selected
            '
            NumMarked = lvCodes.SelectedItems.Count

            If (NumMarked > 0) Then

                If (NumMarked = 1) Then
                    DlgCaption = "Delete Group"
                    DlgMsg = "Delete the selected control group from the system?"
                Else
                    DlgCaption = "Delete Groups"
                    DlgMsg = "Delete the selected control groups from the system?"
                End If

                If (MsgBox(DlgMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, DlgCaption) = MsgBoxResult.Yes) Then

                    If (Not (PerformDeleteEntries(True))) Then
                        If (NumMarked = 1) Then
                            DlgMsg = "The selected group could not be properly removed at this time."
                        Else
                            DlgMsg = "The selected groups could not be properly removed at this time."
                        End If
                        MsgBox(DlgMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
                    End If

                    ' Focus returns only if the Delete button had it and is still enabled, meaning
                    ' a row is still selected after PerformDeleteEntries reselected the focused
                    ' item.
                    If (FocusName = cmdDelete.Name.ToUpper() AndAlso cmdDelete.Enabled) Then
                        cmdDelete.Focus()
                    End If
                End If

            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing when the list is empty. DefaultButton2 makes No the default answer, so pressing
    ''' Enter does not wipe every group.
    ''' </summary>
    Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click
        Dim DlgCaption As String
        Dim DlgMsg As String

        Try
            If lvCodes.Items.Count > 0 Then
                DlgCaption = "Delete All Groups"
                DlgMsg = "Delete all control groups from the system?"
                If (MsgBox(DlgMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, DlgCaption) = MsgBoxResult.Yes) Then
                    ' PerformDeleteEntries(False) removes all groups in one transaction, so on
                    ' failure none are removed.
                    If Not (PerformDeleteEntries(False)) Then
                        MsgBox("All control groups could not be properly removed at this time.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
                    End If
                End If
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Acts only when exactly one row is selected, and preloads the dialog with that row's code and
    ''' name.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Try
            If (lvCodes.SelectedItems.Count = 1) Then
                Dim DialCode As String
                Dim GroupName As String
                Dim NumMembers As Integer

                Dim SelItem As ListViewItem = lvCodes.SelectedItems.Item(0)
                DialCode = SelItem.Text
                GroupName = SelItem.SubItems(NameCol).Text

                Dim EditDlg As New frmControlGroupsEdit
                EditDlg.CurrCode = DialCode
                EditDlg.CurrName = GroupName
                EditDlg.ShowDialog()
                ' The row is updated in place if the dialog reports GroupChanged or returns OK.
                ' The dial code may have changed, so the member count is re-read for the returned
                ' code.
                If (EditDlg.GroupChanged Or EditDlg.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                    m_MainNeedsRefresh = True
                    'Get the new values
                    DialCode = EditDlg.CurrCode
                    GroupName = EditDlg.CurrName
                    NumMembers = dbAccess.RelayGroupMems_GetNumMembers(DialCode)
                    SelItem.Text = DialCode
                    SelItem.SubItems(1).Text = GroupName
                    SelItem.SubItems(2).Text = CStr(NumMembers)
                    ' Conflict colouring is cleared from the code and name cells, and the member
                    ' cell is recoloured for the new count.
                    SelItem.SubItems(0).ForeColor = SystemColors.WindowText
                    SelItem.SubItems(1).ForeColor = SystemColors.WindowText
                    SetMembersForeColor(SelItem, NumMembers)
                    ' Re-sorts because a changed code or name can move the row.
                    lvCodes.Sort()
                    SetMembersError()
                    ' The selection itself has not changed, so the ListView raises no event. The
                    ' handler is called directly to refresh the buttons and the conflict panel.
                    lvCodes_SelectedIndexChanged(lvCodes, New System.EventArgs())
                End If

                EditDlg.Dispose()
                EditDlg = Nothing

            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Resolves a conflict by keeping the name from the chosen lvConflicts row. Choosing the
    ''' current-values row keeps the stored name, and choosing another row renames the group. Either
    ''' way every conflict entry for the dial code is deleted in the same transaction, so the rename
    ''' and the cleanup commit or roll back together.
    ''' </summary>
    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        Dim CurrCode As String
        Dim CurrName As String
        Dim ConflictName As String
        Dim TranName As String = ""
        Dim TranOK As Boolean

        Try
            ' TranOK starts True and any failed step clears it. The Finally block shows the error
            ' message whenever it ends False, including after an exception.
            TranOK = True
            Dim NeedsRefresh As Boolean = False

            ' Requires exactly one group row and exactly one conflict row to be selected;
            ' otherwise nothing happens and no message is shown.
            If (lvCodes.SelectedItems.Count = 1 And lvConflicts.SelectedItems.Count = 1) Then

                Me.Cursor = Cursors.WaitCursor

                Dim SelItem As ListViewItem = lvCodes.SelectedItems.Item(0)
                CurrCode = SelItem.Text
                CurrName = SelItem.SubItems(NameCol).Text
                ' Column 1 of a conflict row is the group name. The current-values row carries the
                ' group's current name there.
                ConflictName = lvConflicts.SelectedItems.Item(0).SubItems(1).Text

                If Not (dbAccess.Transaction_Begin(TranName)) Then
                    TranOK = False
                Else

                    'If the conflict values were selected, write them 
                    If (TranOK And StrComp(CurrName, ConflictName, CompareMethod.Binary) <> 0) Then

                        Dim GroupInfo As New dbControlGroup
                        GroupInfo.DialCode = CurrCode
                        GroupInfo.GroupName = ConflictName

                        If (TranOK AndAlso Not (dbAccess.RelayGroup_Update(CurrCode, GroupInfo))) Then
                            TranOK = False
                        End If
                        If (TranOK) Then
                            If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ControlGroups)) Then
                                TranOK = False
                            Else
                                NeedsRefresh = True
                            End If
                        End If
                    End If

                    'delete the relay group conflicts
                    If (TranOK AndAlso Not (dbAccess.RelayGroupEntry_DeleteByID(CurrCode))) Then
                        TranOK = False
                    End If

                    If Not TranOK Then
                        dbAccess.Transaction_Rollback()
                    Else
                        'End the transaction
                        If Not (dbAccess.Transaction_Commit()) Then
                            TranOK = False
                        Else
                            'Update the display
                            '
                            If (NeedsRefresh) Then
                                m_MainNeedsRefresh = True
                            End If

                            ' After the commit, the row shows the chosen name and loses its
                            ' conflict colour. Clearing the selection raises SelectedIndexChanged,
                            ' which hides the conflict panel.
                            SelItem.SubItems(NameCol).Text = ConflictName
                            SelItem.SubItems(CodeCol).ForeColor = SystemColors.WindowText
                            SelItem.SubItems(NameCol).ForeColor = SystemColors.WindowText
                            lvCodes.Sort()
                            lvCodes.SelectedItems.Clear()
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            TranOK = False
            ' The exception path passes the name that Transaction_Begin filled in, while failed
            ' steps above roll back with no argument.
            dbAccess.Transaction_Rollback(TranName)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            'Reset the cursor
            Me.Cursor = Cursors.Default

            If (Not (TranOK)) Then
                MsgBox("The conflicts could not be resolved using the selected values.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The third argument is True only for column 2 (MemCol), the member count column. IgnoreClicks
    ''' is held True during the sort so selection events raised while reordering do not rebuild the
    ''' conflict list.
    ''' </summary>
    Private Sub lvCodes_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvCodes.ColumnClick
        Try
            IgnoreClicks = True
            If (e.Column = 2) Then
                CodeSorter.SortOnColumnClick(lvCodes, e.Column, True)
            Else
                CodeSorter.SortOnColumnClick(lvCodes, e.Column, False)
            End If
            IgnoreClicks = False

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Behaves like the Edit button, which itself requires exactly one selected row.
    ''' </summary>
    Private Sub lvCodes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCodes.DoubleClick
        Try
            cmdEdit_Click(cmdEdit, New System.EventArgs())

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The Delete key routes to the Delete button handler only when rows are selected, so the
    ''' confirmation prompt still appears.
    ''' </summary>
    Private Sub lvCodes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCodes.KeyDown
        Try
            If e.KeyCode = Keys.Delete AndAlso (lvCodes.SelectedItems.Count > 0) Then
                cmdDelete_Click(lvCodes, New System.EventArgs())
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the conflict list from scratch on every selection change and sets the buttons. With
    ''' nothing selected, both Edit and Delete are disabled. With several rows, only Delete is
    ''' enabled. With one row, both are enabled and that group's conflicts are loaded.
    ''' </summary>
    Private Sub lvCodes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCodes.SelectedIndexChanged
        Dim index As Integer
        Dim DialCode As String
        Dim GroupName As String
        Dim IsConflicted As Boolean
        ' IsConflicted stays False unless a single selected group has at least one conflict entry,
        ' so every other case collapses the form.
        Dim GroupConflicts As System.Collections.Generic.List(Of dbControlGroupEntry) = Nothing

        Try

            'Allow programatic deselect
            If Not (IgnoreClicks) Then

                'Disable the listview
                lvConflicts.BeginUpdate()

                'Disable Sorting
                lvConflicts.ListViewItemSorter = Nothing

                'Clear the items
                lvConflicts.Items.Clear()

                ' The sorter was detached above so each added conflict row does not trigger a
                ' re-sort; ConfSorter.SortListView reapplies the order afterwards.
                If (lvCodes.SelectedItems.Count = 0) Then
                    'nothing selected
                    cmdEdit.Enabled = False
                    cmdDelete.Enabled = False

                ElseIf (lvCodes.SelectedItems.Count > 1) Then
                    'multiple selected
                    cmdEdit.Enabled = False
                    cmdDelete.Enabled = True
                Else
                    With lvCodes.SelectedItems.Item(0)
                        cmdEdit.Enabled = True
                        cmdDelete.Enabled = True
                        DialCode = .Text
                        GroupName = .SubItems(NameCol).Text

                        'Fill the listview with any conflicts 
                        If dbAccess.RelayGroupEntry_GetByID(GroupConflicts, DialCode) Then
                            ' Adds the current-values row first, then one row per entry. Example:
                            ' two entries give three rows. A group with no entries keeps the panel
                            ' hidden.
                            If (GroupConflicts.Count > 0) Then
                                IsConflicted = True

                                'Set the current value
                                AddConflictListItem("", GroupName, True)

                                'Insert the conflicts
                                For index = 0 To GroupConflicts.Count - 1
                                    ' Each conflict entry is shown by device name, looked up from
                                    ' its MAC number.
                                    AddConflictListItem(GroupConflicts(index).MacNum, GroupConflicts(index).GroupName, False)
                                Next
                                ' A width of -2 auto-sizes the name column to fit both its header
                                ' and its content.
                                lvConflicts.Columns(1).Width = -2
                            End If
                        End If

                    End With

                End If

                'Sort the items
                ConfSorter.SortListView(lvConflicts)

                'Show or hide the conflicts components
                SetConflictState(IsConflicted)

            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            ' Always ends the update so the conflict list repaints, even after an exception.
            lvConflicts.EndUpdate()
        End Try
    End Sub
    Private Sub lvConflicts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvConflicts.ColumnClick
        Try
            ConfSorter.SortOnColumnClick(lvConflicts, e.Column)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' UseItemStyleForSubItems must be False for the per-cell ForeColor settings to show. The code
    ''' cell turns CONF_COLOR when the group has conflicts. Returns False only when an exception
    ''' occurs.
    ''' </summary>
    Private Function AddListItem(ByVal DialCode As String, ByVal GroupName As String, ByVal NumMembers As Integer, ByVal HasConflicts As Boolean) As Boolean
        Try
            Dim NewItem As ListViewItem
            NewItem = New ListViewItem(DialCode)
            NewItem.UseItemStyleForSubItems = False
            NewItem.SubItems.Add(GroupName)
            NewItem.SubItems.Add(CStr(NumMembers))
            If (HasConflicts) Then
                NewItem.SubItems(CodeCol).ForeColor = CONF_COLOR
            End If
            SetMembersForeColor(NewItem, NumMembers)
            lvCodes.Items.Add(NewItem)

            AddListItem = True
        Catch ex As Exception
            'log the exception
            Trace.WriteLine(ex.ToString)
            AddListItem = False
        End Try
    End Function
    ''' <summary>
    ''' Builds a conflict row whose first column is a device label. The current-values row is
    ''' labelled " CURRENT VALUES" in WORK_COLOR. Other rows use the device name from m_BoxNames,
    ''' falling back to the MAC number when the name is missing or empty.
    ''' </summary>
    Private Function AddConflictListItem(ByVal MacNum As String, ByVal GroupName As String, ByVal IsCurrent As Boolean) As Boolean
        Dim BoxName As String

        Try

            If (IsCurrent) Then
                BoxName = " CURRENT VALUES"
            Else
                BoxName = ""
                If (m_BoxNames IsNot Nothing) AndAlso (m_BoxNames.ContainsKey(MacNum)) Then
                    BoxName = m_BoxNames(MacNum)
                End If
                If BoxName = "" Then
                    BoxName = MacNum
                End If
            End If

            Dim NewItem As ListViewItem
            NewItem = New ListViewItem(BoxName)
            NewItem.UseItemStyleForSubItems = False
            NewItem.SubItems.Add(GroupName)
            If (IsCurrent) Then
                NewItem.SubItems(CodeCol).ForeColor = WORK_COLOR
            End If
            lvConflicts.Items.Add(NewItem)

            AddConflictListItem = True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            AddConflictListItem = False
        End Try

    End Function
    ''' <summary>
    ''' Clears lvCodes and refills it from RelayGroup_GetAll. It returns True whenever that call
    ''' succeeds, including when no groups exist. IgnoreClicks is saved and forced True for the
    ''' rebuild, then restored.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim AllGroups As System.Collections.Generic.List(Of dbControlGroup) = Nothing
        Dim index As Integer
        Dim DialCode As String
        Dim GroupName As String
        Dim NumMembers As Integer
        ' A group's code cell is coloured as conflicted when NumConflicts is greater than zero.
        Dim IsConflicted As Boolean

        Dim SaveIgnoreClicks As Boolean

        Try
            SaveIgnoreClicks = IgnoreClicks

            'Disable Clicks
            IgnoreClicks = True

            ' Stays False if the database read fails or throws.
            LoadData = False

            'Disable listview activity
            lvCodes.BeginUpdate()

            'Disable Column Sorting
            lvCodes.ListViewItemSorter = Nothing

            'Clear the items
            lvCodes.Items.Clear()

            'Auto size the column widths
            lvCodes.Columns(2).Width = -2

            ' Each stored group becomes one row. The AddListItem result is not checked here, so a
            ' row that fails to add is simply missing.
            If (dbAccess.RelayGroup_GetAll(AllGroups)) Then
                If (AllGroups.Count > 0) Then
                    For index = 0 To AllGroups.Count - 1
                        DialCode = AllGroups(index).DialCode
                        GroupName = AllGroups(index).GroupName
                        NumMembers = AllGroups(index).NumMembers
                        If (AllGroups(index).NumConflicts > 0) Then
                            IsConflicted = True
                        Else
                            IsConflicted = False
                        End If
                        AddListItem(DialCode, GroupName, NumMembers, IsConflicted)
                    Next
                End If

                LoadData = True
            End If

            'Resize the columns to content size
            lvCodes.Columns(2).Width = -2

            'Sort the list 
            CodeSorter.SortListView(lvCodes)

        Catch ex As Exception
            'log the exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even after a failure, so the caption, the error icon and the button states
            ' always reflect whatever ended up in the list.
            lvCodes.EndUpdate()
            SetFormCaption()
            SetMembersError()
            'Enable Clicks
            IgnoreClicks = SaveIgnoreClicks
            ' Everything is cleared at this point, so with IgnoreClicks restored this call
            ' disables Edit and Delete and hides the conflict panel. It does nothing if
            ' IgnoreClicks was already True on entry.
            lvCodes_SelectedIndexChanged(lvCodes, New System.EventArgs())
        End Try

    End Function
    ''' <summary>
    ''' Deletes either the selected groups (SelectedOnly True) or all groups, then tidies the list
    ''' and returns False if any database step failed. Selected deletes commit one group at a time,
    ''' so partial success is possible. Example: with three rows selected and the second failing,
    ''' the first and third are removed and False is returned.
    ''' </summary>
    Private Function PerformDeleteEntries(ByVal SelectedOnly As Boolean) As Boolean
        Dim DialCode As String
        Dim TranOK As Boolean
        Dim IsDataError As Boolean
        Dim InUseFound As Boolean
        Dim IsInUseError As Boolean
        Dim NeedsRefresh As Boolean
        Dim RefreshMain As Boolean
        Dim TranName As String = ""

        Try
            IsDataError = False
            InUseFound = False
            RefreshMain = False

            'Disable the listview
            lvCodes.BeginUpdate()

            'Set the cursor to the wait state
            Me.Cursor = Cursors.WaitCursor

            Dim item As ListViewItem
            Dim DeletedCodes As New List(Of ListViewItem)

            'Remove the relay codes
            '
            If (SelectedOnly) Then
                ' The per-item transactions are wrapped between Transaction_MultiBegin and
                ' Transaction_MultiEnd. If MultiBegin fails, nothing is attempted.
                If Not (dbAccess.Transaction_MultiBegin()) Then
                    IsDataError = True
                Else
                    Try
                        For Each item In lvCodes.SelectedItems
                            Try
                                TranName = ""
                                TranOK = True
                                IsInUseError = False
                                NeedsRefresh = False
                                DialCode = item.Text

                                ' An empty code counts as a failure for that row without opening a
                                ' transaction.
                                If (Len(DialCode) = 0) Then
                                    'impossible, however protect against invalid values
                                    TranOK = False

                                ElseIf Not (dbAccess.Transaction_Begin(TranName)) Then
                                    TranOK = False
                                Else
                                    ' delete the group 
                                    '
                                    If (TranOK AndAlso Not dbAccess.RelayGroup_Delete(DialCode, IsInUseError)) Then
                                        TranOK = False
                                    End If

                                    'if the group entry was deleted, update the scene commands, and conflicts associated with the code
                                    If (TranOK AndAlso Not (dbAccess.RelayGroup_SyncAfterCodeChange(False, DialCode, "", NeedsRefresh))) Then
                                        TranOK = False
                                    End If
                                    ' Devices are flagged for a control-group update only when
                                    ' RelayGroup_Delete reported the group in use. Once one such
                                    ' transaction has committed, InUseFound makes later rows skip
                                    ' the flag.
                                    If (TranOK AndAlso (IsInUseError) And Not (InUseFound)) Then
                                        If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ControlGroups)) Then
                                            TranOK = False
                                        End If
                                    End If

                                    'rollback if problems were encountered
                                    If Not TranOK Then
                                        dbAccess.Transaction_Rollback()
                                    ElseIf Not (dbAccess.Transaction_Commit()) Then
                                        TranOK = False
                                    Else
                                        'update for the successful db transaction
                                        TranName = ""
                                        ' Rows are collected rather than removed at once, because
                                        ' removing an item while enumerating SelectedItems would
                                        ' change the collection being walked.
                                        DeletedCodes.Add(item)
                                        'display an indicator that the Main form should be refreshed
                                        If (IsInUseError) Or (NeedsRefresh) Then
                                            RefreshMain = True
                                        End If

                                        If (IsInUseError) Then
                                            InUseFound = True
                                        End If

                                    End If
                                End If

                            Catch ex As Exception
                                ' Only this row's transaction is rolled back; the loop continues
                                ' with the next selected row.
                                IsDataError = True
                                dbAccess.Transaction_Rollback(TranName)
                                'log the exception
                                System.Diagnostics.Trace.WriteLine(ex.ToString)
                            Finally

                                If Not (TranOK) Then
                                    IsDataError = True
                                End If

                            End Try
                        Next
                    Catch ex As Exception
                        IsDataError = True
                        'log the exception
                        System.Diagnostics.Trace.WriteLine(ex.ToString)
                    Finally
                        ' Committed rows are removed from the list, and the refresh flag is set,
                        ' only when Transaction_MultiEnd succeeds.
                        If Not (dbAccess.Transaction_MultiEnd()) Then
                            IsDataError = True
                        Else
                            If (RefreshMain) Then
                                m_MainNeedsRefresh = True
                            End If
                            'remove the deleted items
                            For Each item In DeletedCodes
                                item.Remove()
                            Next
                        End If
                    End Try
                End If

            Else
                'remove all the entries
                '
                TranName = ""
                ' The delete-all path uses a single transaction, so the list is cleared only after
                ' the commit succeeds.
                TranOK = True
                IsInUseError = False
                NeedsRefresh = False

                If Not (dbAccess.Transaction_Begin(TranName)) Then
                    TranOK = False
                Else
                    ' delete all groups
                    '
                    If (TranOK AndAlso Not (dbAccess.RelayGroup_DeleteAll(IsInUseError))) Then
                        TranOK = False
                    End If

                    'Clean up scene commands and conflicts
                    If (TranOK AndAlso Not (dbAccess.RelayGroup_SyncAfterCodeChange(True, "", "", NeedsRefresh))) Then
                        TranOK = False
                    End If
                    ' InUseFound is always False at this point, so the device flag is set whenever
                    ' the delete reported an in-use group.
                    If (TranOK AndAlso (IsInUseError) And Not (InUseFound)) Then
                        If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ControlGroups)) Then
                            TranOK = False
                        End If
                    End If

                    'rollback if problems were encountered
                    If Not TranOK Then
                        dbAccess.Transaction_Rollback()
                    ElseIf Not (dbAccess.Transaction_Commit()) Then
                        TranOK = False
                    Else
                        TranName = ""
                        lvCodes.Items.Clear()
                        'display an indicator that the Main form should be refreshed
                        If (IsInUseError) Or (NeedsRefresh) Then
                            m_MainNeedsRefresh = True
                        End If
                        If (IsInUseError) Then
                            InUseFound = True
                        End If
                    End If
                End If

                'Update the display
                If Not TranOK Then
                    IsDataError = True
                End If
            End If

            'Resize the columns to content size
            lvCodes.Columns(2).Width = -2

            'Make sure something is selected
            If (lvCodes.Items.Count > 0 AndAlso lvCodes.SelectedItems.Count = 0 AndAlso Not lvCodes.FocusedItem Is Nothing) Then
                ' Reselects the focused row so the user keeps a selection after rows disappear.
                lvCodes.FocusedItem.Selected = True
            End If

            ' Refreshes the buttons and the conflict panel when nothing is left selected.
            If (lvCodes.SelectedItems.Count = 0) Then
                lvCodes_SelectedIndexChanged(lvCodes, New System.EventArgs())
            End If

            ' True only when no transaction, commit or exception failed for any row.
            Return (Not (IsDataError))

        Catch ex As Exception
            'log the exception
            dbAccess.Transaction_Rollback(TranName)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        Finally
            'Enable the listview and redraw
            lvCodes.EndUpdate()
            ' The caption and the member error icon are refreshed even after an exception.
            SetFormCaption()
            SetMembersError()

            'Reset the cursor
            Me.Cursor = Cursors.Default
        End Try

    End Function
    ''' <summary>
    ''' Shows or hides the label, list and Select button, and switches the form between the two
    ''' heights measured at load. The label is recoloured FAIL_COLOR when shown.
    ''' </summary>
    Private Function SetConflictState(ByVal ConflictState As Boolean) As Boolean

        Try
            If (ConflictState) Then
                lblConflicts.ForeColor = FAIL_COLOR
                lblConflicts.Visible = True
                lvConflicts.Visible = True
                Me.cmdSelect.Visible = True
                Me.Height = ConflictsHeight
            Else
                lblConflicts.Visible = False
                lvConflicts.Visible = False
                Me.cmdSelect.Visible = False
                Me.Height = NormalHeight
            End If

            SetConflictState = True

        Catch ex As Exception
            'log the exception
            Trace.WriteLine(ex.ToString)

            SetConflictState = False
        End Try

    End Function
    ''' <summary>
    ''' Builds the title from the row count. Example: 0 rows give "Control Groups", 1 gives "Control
    ''' Groups - ( 1 group listed )", and 5 gives "Control Groups - ( 5 groups listed )".
    ''' </summary>
    Private Sub SetFormCaption()
        Dim NumTotal As Integer
        Dim DlgCaption As String = ""

        Try
            DlgCaption = "Control Groups"

            'Get the number of listed groups
            NumTotal = lvCodes.Items.Count

            If (NumTotal > 0) Then
                If (NumTotal = 1) Then
                    DlgCaption = DlgCaption & " - ( 1 group listed )"
                Else
                    DlgCaption = DlgCaption & " - ( " & NumTotal & " groups listed )"
                End If
            End If

        Catch ex As Exception
            'log the exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)

        Finally
            ' Assigned in Finally so the title is set even if counting throws.
            Me.Text = DlgCaption
        End Try
    End Sub
    ''' <summary>
    ''' Asks the database, not the list, whether any group is empty or over the member limit, and
    ''' shows pbError with a tooltip describing whichever of the two cases apply. The icon is hidden
    ''' when neither applies.
    ''' </summary>
    Private Sub SetMembersError()
        Try
            Dim ToolTipStr As String = ""
            Dim EmptyField As Boolean = dbAccess.RelayGroup_AnyEmpty()
            Dim MaxMembersExceeded As Boolean = dbAccess.RelayGroupMems_MaxExceeded()
            If (EmptyField And MaxMembersExceeded) Then
                ' The limit of 80 also appears in SetMembersForeColor; both places must stay in
                ' step.
                ToolTipStr = String.Format("Control groups exist that are empty or contain more than {0} members.", 80)
            ElseIf (MaxMembersExceeded) Then
                ToolTipStr = String.Format("Control groups exist that contain more than {0} members.", 80)
            ElseIf (EmptyField) Then
                ToolTipStr = "Control groups exist that do not contain any members."
            End If

            ToolTip1.SetToolTip(pbError, ToolTipStr)
            pbError.Visible = Not (String.IsNullOrWhiteSpace(ToolTipStr))

        Catch ex As Exception
            'log the exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Colours the member-count cell CONF_COLOR when the count is zero or less, or above 80.
    ''' Example: 80 shows normally while 0 and 81 are flagged. A Nothing item is ignored.
    ''' </summary>
    Private Sub SetMembersForeColor(ByRef lvItem As ListViewItem, ByVal NumMembers As Integer)
        Try
            If Not (lvItem Is Nothing) Then
                If (NumMembers <= 0 Or NumMembers > 80) Then
                    lvItem.SubItems(MemCol).ForeColor = CONF_COLOR
                Else
                    lvItem.SubItems(MemCol).ForeColor = SystemColors.WindowText
                End If
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Picks the large or small error image according to the scaler's current factor.
    ''' </summary>
    Private Sub SetupButtonImages()

        Try
            If (m_Scaler.UseLargeImages) Then
                'Large
                pbError.Image = My.Resources.ErrorInfoLarge
            Else
                'Normal
                pbError.Image = My.Resources.ErrorInfoSmall
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

    End Sub
#End Region

#Region " Form Scaling "
    ''' <summary>
    ''' After the base scaling, the accumulated factor is updated before the image choice that
    ''' depends on it. The list views' column widths are then scaled separately with the same
    ''' factor.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)

            m_Scaler.AdjustCurrentFactor(factor)

            SetupButtonImages()

            'Now deal with the listview items
            GuiScaler.ScaleListViewColumns(lvCodes, factor)
            GuiScaler.ScaleListViewColumns(lvConflicts, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
#End Region

End Class
#End Region
