Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmCodeTranslation
    Inherits System.Windows.Forms.Form

    Private Const CodeCol As Integer = 0
    Private Const DestCol As Integer = 1
    ''' <summary>
    ''' Both fields are digits only, so no real dial code or destination can equal this text.
    ''' </summary>
    Private Const ConflictStr As String = "Conflict"

    Private NormalHeight As Integer
    Private ConflictsHeight As Integer

    Private CodeSorter As clsListViewSorter
    Private ConfSorter As clsListViewSorter

    'This routine allows the form and it's controls to be scaled to any DPI setting
    Private m_Scaler As New GuiScaler()

    ''' <summary>
    ''' This starts True so selection events raised while the form is built are ignored; New and
    ''' Load clear it afterwards.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = True
    Private m_MainNeedsRefresh As Boolean
    Private m_BoxNames As Dictionary(Of String, String)

    Public Sub New()
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Private Sub frmCodeTranslation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_MainNeedsRefresh = False
            Me.Icon = My.Resources.BoxGray 'Set the form icon to the box icon in the program resources

            'Create the sorting objects
            CodeSorter = New clsListViewSorter()
            ConfSorter = New clsListViewSorter()

            'Save the different sizes for the form
            ConflictsHeight = Me.Height
            ' The collapsed height removes the conflict list, its label and the gap above and
            ' below the label. With the designed layout the gap is 304 - 256 - 40 = 8, so 144 + 40
            ' + 2 * 8 = 200 pixels come off. Both heights must be saved before SetConflictState
            ' runs, since it sets Me.Height from them.
            NormalHeight = Me.Height - lvConflicts.Height - lblConflicts.Height - 2 * (lvConflicts.Top - lblConflicts.Top - lblConflicts.Height)

            'Hide the conflict labels and groups
            SetConflictState(False)

            'Set the maximum lengths of the allowed entries
            txtDialCode.MaxLength = CURRENT_CODE_LENGTH
            ' This replaces the designer length of 11, so typing is capped at the current code
            ' length.
            txtDest.MaxLength = CURRENT_CODE_LENGTH

            'Load the names for the boxes on this system
            dbAccess.Boxes_GetAllNames(m_BoxNames)

            'Load the code translation list data
            LoadData()

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' The flag is cleared even when loading fails, so the list still reacts to selection.
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub frmCodeTranslation_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Try
            ' The main window is refreshed once when this form closes, rather than after each
            ' change.
            If (m_MainNeedsRefresh = True) Then
                Me.Cursor = Cursors.WaitCursor
                'Refresh the main window
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            End If

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#Region "Window Message and User Control Handlers"
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim Success As Boolean
        Dim AllowContinue As Boolean
        Dim ErrStr As String = ""
        Dim DialCode As String = ""
        Dim Destination As String = ""
        Dim Code As dbCodeTrans
        Dim ClearedItems As List(Of dbCodeItem) = Nothing

        Try
            Success = True

            'The entry must have at least a dial code at this point
            DialCode = Trim(txtDialCode.Text)
            Destination = Trim(txtDest.Text)
            ' An empty dial code leaves without a message, since Success is still True when the
            ' Finally runs.
            If (DialCode.Length() <= 0) Then Exit Sub

            'Verify the data on the form
            If (VerifyData("", AllowContinue, ClearedItems) = False) Then
                Success = False
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            'Put the values in a dbCodeTrans object
            DialCode = txtDialCode.Text
            Destination = txtDest.Text

            Code = New dbCodeTrans()
            Code.DialCode = DialCode
            Code.Destination = Destination

            'Start a transaction
            If (dbAccess.Transaction_Begin(ErrStr) = False) Then
                Success = False
                Exit Sub
            End If

            'Add the new entry
            If (Success = True) Then
                If (dbAccess.CodeTrans_AddEdit(Code, "") = False) Then Success = False
            End If

            'Finish the transaction
            If (Success = False) Then
                dbAccess.Transaction_Rollback()
            Else
                If (dbAccess.Transaction_Commit() = False) Then Success = False
            End If

            If (Success = True) Then
                'Something has changed in the device configuration so make sure and refresh the main GUI
                m_MainNeedsRefresh = True

                'Add the item to the list
                AddListItem(DialCode, Destination)

                'Set the caption now that the data has been modified
                SetFormCaption()

                'Clear the data entry fields
                lvCodes.SelectedItems.Clear()
                txtDialCode.Text = ""
                txtDest.Text = ""
            End If

        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(ErrStr)
            Trace.WriteLine(ex.ToString())
        Finally
            'If the add was successful and an item has resolved a conflict then make sure and update the list view.
            RefreshForClearedConflicts(True, ClearedItems)
            Me.Cursor = Cursors.Default
            ' VerifyData has already shown a message when AllowContinue is True, so only failures
            ' after validation get this box.
            If (Success = False And AllowContinue = False) Then
                MsgBox("The entry could not be added at this time.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim Success As Boolean
        Dim Msg As String = ""
        Dim Title As String = ""
        Dim ErrStr As String
        Dim DialCode As String
        Dim AllMacs As List(Of String) = Nothing
        Dim FocusedControl As String
        Dim ErrCheck As Boolean
        Dim ErrOnMulti As Boolean
        Dim UpdateGUI As Boolean

        Dim RemovedItem As ListViewItem
        Dim RemovedItems As List(Of ListViewItem)

        ErrStr = ""
        FocusedControl = ""

        Try
            ErrCheck = False
            ErrOnMulti = False
            UpdateGUI = False

            'Get information on the active control 
            If (Me.ActiveControl IsNot Nothing) Then
                ' The focused control is taken before the dialog and list changes, so focus can be
                ' put back on Delete afterwards. A Delete key press from lvCodes leaves the focus
                ' where it is.
                FocusedControl = Me.ActiveControl.Name.ToUpper()
            End If

            'Make sure that items are selected
            If (lvCodes.SelectedItems.Count > 0) Then
                'Make sure that the user is sure about deleting the items
                If (lvCodes.SelectedItems.Count = 1) Then
                    ' ErrCheck selects the singular error message for a single selection.
                    ErrCheck = True
                    Title = "Delete Entry"
                    Msg = "Delete the selected Code Translation entry from the system?"
                Else
                    Title = "Delete Entries"
                    Msg = "Delete the selected Code Translation entries from the system?"
                End If

                If (MsgBox(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Title) = MsgBoxResult.Yes) Then
                    'Ok, attempt to delete the entries
                    UpdateGUI = True
                    lvCodes.BeginUpdate()
                    ' This keeps SelectedIndexChanged from running SetupForSelectedCode for each
                    ' removed row. SetupForSelectedCode runs once in the Finally below, after the
                    ' flag is cleared.
                    m_IgnoreClicks = True

                    Me.Cursor = Cursors.WaitCursor
                    RemovedItems = New List(Of ListViewItem)

                    'Start the multi-database transaction
                    If (dbAccess.Transaction_MultiBegin() = False) Then
                        ErrOnMulti = True
                    Else
                        Try
                            ' Rows are only collected here and removed after the loop, because
                            ' removing items from lvCodes would change SelectedItems while it is
                            ' being enumerated.
                            For Each RemovedItem In lvCodes.SelectedItems
                                ' Each dial code is deleted in its own transaction inside the
                                ' multi transaction. A failure rolls back only that code and the
                                ' loop carries on, and ErrOnMulti records that at least one code
                                ' failed.
                                Try
                                    ErrStr = ""
                                    Success = True
                                    DialCode = RemovedItem.Text

                                    ' A row with no dial code counts as a failed deletion.
                                    If (Len(DialCode) = 0) Then
                                        Success = False
                                    Else
                                        'Get the affected MAC numbers
                                        If (dbAccess.CodeTrans_GetAllMacs(DialCode, AllMacs) = False) Then
                                            Success = False
                                        Else
                                            'Start a dbAccess transaction
                                            If (dbAccess.Transaction_Begin(ErrStr) = False) Then
                                                Success = False
                                            Else
                                                'Delete the dial code entry
                                                If (Success = True) Then
                                                    If (dbAccess.CodeTrans_Delete(DialCode) = False) Then Success = False
                                                End If

                                                'Mark the affected systems as requiring updates
                                                If (Success = True) Then
                                                    If (dbAccess.Boxes_SetUpdateRequired(True, AllMacs) = False) Then Success = False
                                                End If

                                                'Finalize the transaction
                                                If (Success = False) Then
                                                    dbAccess.Transaction_Rollback()
                                                Else
                                                    If (dbAccess.Transaction_Commit() = False) Then Success = False
                                                End If

                                                'If everything is successful the dbAccess transaction, don't clear it again
                                                'in the Catch portions.
                                                If (Success = True) Then
                                                    ErrStr = ""

                                                    'Remove the item from the list
                                                    RemovedItems.Add(RemovedItem)
                                                End If
                                            End If
                                        End If
                                    End If

                                Catch ex As Exception
                                    Success = False
                                    dbAccess.Transaction_Rollback(ErrStr)
                                    Trace.WriteLine(ex.ToString())
                                Finally
                                    If (Success = False) Then ErrOnMulti = True
                                End Try
                            Next
                        Catch ex As Exception
                            ErrOnMulti = True
                            Trace.WriteLine(ex.ToString())
                        Finally
                            If (dbAccess.Transaction_MultiEnd() = False) Then
                                ErrOnMulti = True
                            Else
                                ' Rows leave the list only when Transaction_MultiEnd succeeds;
                                ' otherwise every selected row stays shown.
                                If (RemovedItems.Count > 0) Then
                                    'Something has changed in the device configuration so make sure and refresh the
                                    ' main GUI.
                                    m_MainNeedsRefresh = True
                                    For Each RemovedItem In RemovedItems
                                        lvCodes.Items.Remove(RemovedItem)
                                    Next
                                End If
                            End If
                        End Try
                    End If
                    ' A width of -2 sizes the last column to fill the remaining width of the view.
                    lvCodes.Columns(1).Width = -2
                    lvCodes.EndUpdate()

                    ' Selecting the focused row gives the user a next entry after the removal.
                    ' SelectedIndexChanged is still ignored at this point, so the Finally fills
                    ' the fields through SetupForSelectedCode.
                    If (lvCodes.Items.Count > 0) Then
                        If (lvCodes.SelectedItems.Count = 0) Then
                            If (lvCodes.FocusedItem IsNot Nothing) Then
                                lvCodes.FocusedItem.Selected = True
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_IgnoreClicks = False
            lvCodes.EndUpdate()

            If (UpdateGUI = True) Then
                SetFormCaption()
                MarkCodeDestConflicts()
                SetupForSelectedCode()
            End If
            Me.Cursor = Cursors.Default
        End Try

        Try
            If (UpdateGUI = True And ErrOnMulti = True) Then
                If (ErrCheck = True) Then
                    Msg = "The selected entry could not be properly removed at this time."
                Else
                    Msg = "All selected entries could not be properly removed at this time."
                End If
                MsgBox(Msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
            End If

            'Reset the focus to the delete  if it was its last location
            If FocusedControl = cmdDelete.Name.ToUpper Then
                ' Delete is disabled when nothing is selected afterwards, and a disabled button
                ' cannot take focus.
                If cmdDelete.Enabled Then cmdDelete.Focus()
            End If


        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click
        Dim Success As Boolean
        Dim Style As MsgBoxStyle
        Dim Msg As MsgBoxResult
        Dim ErrStr As String = ""
        Dim AllMacs As List(Of String) = Nothing

        Try
            ' There is nothing to delete, so no prompt is shown.
            If (lvCodes.Items.Count <= 0) Then Exit Sub

            'Make sure that the user is sure about deleting all items
            Style = MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2
            Msg = MsgBox("Delete all code translation entries from the system?", Style, "Delete All Entries")
            If (Msg <> MsgBoxResult.Yes) Then Exit Sub

            Try
                Success = True
                lvCodes.BeginUpdate()
                Me.Cursor = Cursors.WaitCursor

                'Get the affected MAC numbers
                If (dbAccess.CodeTrans_GetAllMacs("", AllMacs) = False) Then
                    Success = False
                Else
                    'Start a dbAccess transaction
                    If (dbAccess.Transaction_Begin(ErrStr) = False) Then
                        Success = False
                    Else
                        'Delete the dial code entries
                        If (Success = True) Then
                            If (dbAccess.CodeTrans_Delete("") = False) Then Success = False
                        End If

                        'Mark the affected systems as requiring updates
                        If (Success = True) Then
                            If (dbAccess.Boxes_SetUpdateRequired(True, AllMacs) = False) Then Success = False
                        End If

                        'Finalize the dbAccess transaction
                        If (Success = False) Then
                            dbAccess.Transaction_Rollback()
                        Else
                            If (dbAccess.Transaction_Commit() = False) Then Success = False
                        End If

                        'If everything is successful the transaction, don't clear it again in the Catch portions.
                        If (Success = True) Then
                            ErrStr = ""

                            'Something has changed in the device configuration so make sure and refresh the
                            ' main GUI.
                            m_MainNeedsRefresh = True

                            lvCodes.Items.Clear()
                            lvCodes.Columns(1).Width = -2
                        End If
                    End If
                End If

            Catch ex As Exception
                Success = False
                dbAccess.Transaction_Rollback(ErrStr)
                Trace.WriteLine(ex.ToString())
            Finally
                lvCodes.EndUpdate()
                SetFormCaption()
                MarkCodeDestConflicts()
                SetupForSelectedCode()
                Me.Cursor = Cursors.Default

                If (Success = False) Then
                    MsgBox("All code translation entries could not be properly removed at this time.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
                End If
            End Try

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        Try
            ' This needs exactly one row selected in each list. The chosen device's destination is
            ' copied into the fields and saved through cmdUpdate_Click under the selected dial
            ' code. The dial code is unchanged, so VerifyData skips its in-use check.
            If ((lvConflicts.SelectedItems.Count = 1) And (lvCodes.SelectedItems.Count = 1)) Then
                'If a conflict was selected then change the edit fields to match the conflict.  Then
                ' press the update button
                txtDialCode.Text = lvCodes.SelectedItems(0).Text
                txtDest.Text = lvConflicts.SelectedItems(0).SubItems(1).Text

                'Save the device information and conflict value.
                cmdUpdate_Click(cmdUpdate, New System.EventArgs())
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Dim Success As Boolean
        Dim AllowContinue As Boolean
        Dim DialCode As String
        Dim Destination As String
        Dim CurCode As String
        Dim Item As ListViewItem
        Dim Code As dbCodeTrans
        Dim ErrStr As String = ""
        Dim ClearedItems As List(Of dbCodeItem) = Nothing

        Try
            Success = True

            'Make sure a single item is selected before trying an update
            If (lvCodes.SelectedItems.Count <> 1) Then Exit Sub

            Item = lvCodes.SelectedItems(0)
            CurCode = Item.Text

            'Verify the data on the form
            If (VerifyData(CurCode, AllowContinue, ClearedItems) = False) Then
                Success = False
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            'Put the values in a dbCodeTrans object
            DialCode = txtDialCode.Text
            Destination = txtDest.Text

            Code = New dbCodeTrans()
            Code.DialCode = DialCode
            Code.Destination = Destination

            'Start a transaction
            If (dbAccess.Transaction_Begin(ErrStr) = False) Then
                Success = False
                Exit Sub
            End If

            'Update the entry
            If (Success = True) Then
                If (dbAccess.CodeTrans_AddEdit(Code, CurCode) = False) Then Success = False
            End If

            'Finish the transaction
            If (Success = False) Then
                dbAccess.Transaction_Rollback()
            Else
                If (dbAccess.Transaction_Commit() = False) Then Success = False
            End If

            If (Success = True) Then
                'Something has changed in the device configuration so make sure and refresh the
                ' main GUI.
                m_MainNeedsRefresh = True
                'Update the item in the list
                Item.Text = DialCode
                Item.SubItems(1).Text = Destination
                ' The row may have shown ConflictStr in CONF_COLOR. After a save it holds one
                ' destination, so normal colours are restored before MarkCodeDestConflicts
                ' recolours any clashes.
                Item.SubItems(0).ForeColor = SystemColors.WindowText
                Item.SubItems(1).ForeColor = SystemColors.WindowText

                'Make sure that the list is sorted again
                lvCodes.Sort()

                'Mark the places where there might be a bad conflict
                MarkCodeDestConflicts()

                'This forces the setup code to run so the few buttons are disabled until
                ' the new selection is made
                lvCodes.SelectedItems.Clear()
            End If

        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(ErrStr)
            Trace.WriteLine(ex.ToString())
        Finally
            'If the update was successful and an item has resolved a conflict then make sure and update the list view.
            RefreshForClearedConflicts(False, ClearedItems)

            Me.Cursor = Cursors.Default
            If (Success = False And AllowContinue = False) Then
                MsgBox("The entry could not be updated at this time.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        End Try
    End Sub

    Private Sub lvCodes_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvCodes.ColumnClick
        Try
            m_IgnoreClicks = True
            ' This suppresses SetupForSelectedCode while the sort moves rows.
            CodeSorter.SortOnColumnClick(lvCodes, e.Column)
            m_IgnoreClicks = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' This reloads the fields from the selection and discards unsaved edits.
    ''' </summary>
    Private Sub lvCodes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCodes.DoubleClick
        Try
            SetupForSelectedCode()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    Private Sub lvCodes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCodes.KeyDown
        Try
            'Determine if this is a valid gui keypress
            If (e.KeyCode = Keys.Delete) Then
                'Run the Delete command if any items are selected
                If (lvCodes.SelectedItems.Count > 0) Then
                    ' The sender is lvCodes, so focus is not moved to Delete afterwards.
                    cmdDelete_Click(lvCodes, New System.EventArgs())
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    Private Sub lvCodes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvCodes.SelectedIndexChanged
        Try
            If (m_IgnoreClicks = False) Then
                SetupForSelectedCode()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub lvConflicts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvConflicts.ColumnClick
        Try
            ConfSorter.SortOnColumnClick(lvConflicts, e.Column)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Pasted text does not raise KeyPress, which is why VerifyData checks AllDigits again. A
    ''' KeyAscii of 0 after Allow_Digits_Only means the key is rejected. On an exception the key is
    ''' dropped as well.
    ''' </summary>
    Private Sub TextBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                Handles txtDialCode.KeyPress, txtDest.KeyPress
        Try
            'Filter the keypress events
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If (KeyAscii = 0) Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub
#End Region

#Region "List View Management Code"
    Private Function AddListItem(ByVal DialCode As String, ByVal Destination As String) As Boolean
        Dim Item As ListViewItem
        Try
            Item = New ListViewItem(DialCode)
            'Activate the formatting for the list items
            Item.UseItemStyleForSubItems = False
            Item.SubItems.Add(Destination)

            lvCodes.Items.Add(Item)

            AddListItem = True

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            AddListItem = False
        End Try
    End Function

    ''' <summary>
    ''' This returns the first row whose dial code matches exactly, or Nothing.
    ''' </summary>
    Private Function GetItemFromList(ByVal DialCode As String) As ListViewItem
        Dim RetItem As ListViewItem = Nothing
        Dim Item As ListViewItem

        Try
            RetItem = Nothing
            For Each Item In lvCodes.Items
                If (Item.Text = DialCode) Then
                    RetItem = Item
                    Exit For
                End If
            Next

            'Return the item if it is found
            GetItemFromList = RetItem

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            GetItemFromList = RetItem
        End Try
    End Function

    Private Function LoadData() As Boolean
        Dim Success As Boolean
        Dim OrigIgnore As Boolean
        Dim Item As ListViewItem
        Dim DialCode As String
        Dim Destination As String

        Dim Codes As List(Of dbCodeTrans) = Nothing

        Try
            Success = True
            ' The caller's flag is restored on exit, so a caller that already suppresses clicks
            ' stays suppressed.
            OrigIgnore = m_IgnoreClicks
            m_IgnoreClicks = True

            lvCodes.BeginUpdate()

            'Turn off the sorter and clear any existing items
            lvCodes.ListViewItemSorter = Nothing
            lvCodes.Items.Clear()
            lvCodes.Columns(1).Width = -2

            'Load the list of code translation entries
            If (dbAccess.CodeTrans_GetAll(Codes, True) = False) Then
                Success = False
            Else
                'Load up the code translation entries
                For Each Code As dbCodeTrans In Codes
                    Item = Nothing
                    DialCode = Code.DialCode
                    Destination = Code.Destination

                    'Determine if the item already exists
                    Item = GetItemFromList(DialCode)
                    If (Item Is Nothing) Then
                        If (AddListItem(DialCode, Destination) = False) Then Success = False
                    Else
                        ' Several rows can share one dial code, one row per device. The first row
                        ' sets the destination. Any later row that differs replaces it with
                        ' ConflictStr, and every comparison after that also differs, so the row
                        ' stays marked. For example 100→2000, 100→2000, 100→3000 ends as one row
                        ' showing Conflict.
                        If (Destination <> Item.SubItems(1).Text) Then
                            'Mark the entry as conflicting
                            Item.SubItems(1).ForeColor = CONF_COLOR
                            Item.SubItems(1).Text = ConflictStr
                        Else
                            'No changes are needed for the destination field
                        End If
                    End If
                Next
            End If

            lvCodes.Columns(1).Width = -2
            'Make sure that the items are sorted correctly
            CodeSorter.SortListView(lvCodes)

            LoadData = Success

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            LoadData = False
        Finally
            ' The caption, clash colours and edit fields are refreshed even when loading fails.
            lvCodes.EndUpdate()
            SetFormCaption()
            MarkCodeDestConflicts()
            SetupForSelectedCode()
            m_IgnoreClicks = OrigIgnore
        End Try
    End Function

    Private Function MarkCodeDestConflicts() As Boolean
        Dim Success As Boolean = True
        Dim DialCode As String
        Dim Destination As String
        Dim HasConflict As Boolean = False
        Dim ConflictText As String = ""
        Dim Item As ListViewItem

        Dim Codes As HashSet(Of String)
        Dim Destinations As HashSet(Of String)

        Try
            'Get the lists of the items that are conflicting and mark them
            If (lvCodes.Items.Count > 0) Then
                Codes = New HashSet(Of String)()
                Destinations = New HashSet(Of String)()

                'Find and save all dial codes and destinations
                For Each Item In lvCodes.Items
                    DialCode = Item.SubItems(CodeCol).Text
                    Destination = Item.SubItems(DestCol).Text
                    If (DialCode <> ConflictStr) Then Codes.Add(DialCode)
                    If (Destination <> ConflictStr) Then Destinations.Add(Destination)
                Next

                'Find and mark the entries that have conflicting dial codes or destinations
                For Each Item In lvCodes.Items
                    DialCode = Item.SubItems(CodeCol).Text
                    Destination = Item.SubItems(DestCol).Text

                    ' A dial code that is also some entry's destination, or a destination that is
                    ' also some dial code, is coloured on every row involved. With 100→2000 and
                    ' 2000→3000, the 2000 in both rows turns CONF_COLOR and the error icon shows.
                    ' ConflictStr placeholders are left out of both sets and keep their own
                    ' colour.
                    If (DialCode <> ConflictStr) Then
                        If (Destinations.Contains(DialCode) = True) Then
                            HasConflict = True
                            Item.SubItems(CodeCol).ForeColor = CONF_COLOR
                        Else
                            Item.SubItems(CodeCol).ForeColor = SystemColors.WindowText
                        End If
                    End If

                    If (Destination <> ConflictStr) Then
                        If (Codes.Contains(Destination) = True) Then
                            HasConflict = True
                            Item.SubItems(DestCol).ForeColor = CONF_COLOR
                        Else
                            Item.SubItems(DestCol).ForeColor = SystemColors.WindowText
                        End If
                    End If
                Next

                Codes.Clear()
                Destinations.Clear()

                If (HasConflict = True) Then
                    'Add the comment text
                    ConflictText = "Identical dial codes and destinations are not allowed."
                End If
            End If

            MarkCodeDestConflicts = Success

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            MarkCodeDestConflicts = False
        Finally
            'Add the conflict text
            ToolTip1.SetToolTip(pbError, ConflictText)
            'Verify the string
            If String.IsNullOrWhiteSpace(ConflictText) = True Then
                pbError.Visible = False
            Else
                pbError.Visible = True
            End If
        End Try
    End Function

    Private Function RefreshForClearedConflicts(ByVal KeepFields As Boolean, _
                                                ByVal ClearedItems As List(Of dbCodeItem)) As Boolean
        Dim CurDialCode As String
        Dim CurDest As String
        Dim Success As Boolean
        Dim IsConflict As Boolean

        Try
            Success = False
            IsConflict = False

            'Save the current dial code and destination
            CurDialCode = Trim(txtDialCode.Text)
            CurDest = Trim(txtDest.Text)

            'If a conflict addition has been cleared then we need to refresh the list view.
            If (ClearedItems IsNot Nothing) Then
                If (ClearedItems.Count > 0) Then
                    'Determine if any cleared entries match the entries added here.
                    For Each ClearedItem As dbCodeItem In ClearedItems
                        ' Only cleared dial code entries change what lvCodes shows, so only they
                        ' force a reload.
                        If (ClearedItem.CodeType = DeviceEnums.CodeTypes.TranslateCode) Then
                            'The entered dial code is listed in the conflicting entries
                            'Refresh the display list
                            IsConflict = True
                            Exit For
                        End If
                    Next
                End If
            End If

            If (IsConflict = True) Then
                Try
                    Me.Cursor = Cursors.WaitCursor

                    'Reload the list here
                    If (LoadData() = True) Then
                        'The data has changed so something has changed
                        Success = True

                        ' After an add the typed values are put back, so an entry for another
                        ' device can be added while a conflict is still present.
                        If (KeepFields = True) Then
                            'Restore the main entry fields in case the conflict is still present,
                            ' and the user wants to add an entry for another device to resolve the conflict.
                            txtDialCode.Text = CurDialCode
                            txtDest.Text = CurDest
                        End If
                    End If

                Catch ex As Exception
                    Trace.WriteLine(ex.ToString())
                Finally
                    Me.Cursor = Cursors.Default
                End Try
            End If

            ' This is True only when a reload was needed and succeeded; a Nothing or empty
            ' ClearedItems returns False.
            RefreshForClearedConflicts = Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            RefreshForClearedConflicts = Success
        End Try
    End Function

    ''' <summary>
    ''' This switches the form between the two heights saved in Load. Called before they are saved,
    ''' it would use heights of zero.
    ''' </summary>
    Private Function SetConflictState(ByVal ConflictState As Boolean) As Boolean
        Try
            If (ConflictState = True) Then
                lblConflicts.ForeColor = FAIL_COLOR
                lblConflicts.Visible = True
                lvConflicts.Visible = True
                cmdSelect.Visible = True
                Me.Height = ConflictsHeight
            Else
                lblConflicts.Visible = False
                lvConflicts.Visible = False
                cmdSelect.Visible = False
                Me.Height = NormalHeight
            End If

            SetConflictState = True

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            SetConflictState = False
        End Try
    End Function

    Private Sub SetFormCaption()
        Dim ErrStr As String = ""
        Dim ItemCount As Integer = 0

        Try
            ErrStr = "Code Translation"
            ItemCount = lvCodes.Items.Count
            If (ItemCount > 0) Then
                If (ItemCount = 1) Then
                    ErrStr = ErrStr & " - ( 1 entry listed )"
                Else
                    ErrStr = ErrStr & " - ( " & CStr(ItemCount) & " entries listed )"
                End If
            End If

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' The caption is set in the Finally, for example "Code Translation - ( 3 entries
            ' listed )". An empty list gets no count.
            Me.Text = ErrStr
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            If (m_Scaler.UseLargeImages) Then
                pbError.Image = My.Resources.ErrorInfoLarge
            Else
                pbError.Image = My.Resources.ErrorInfoSmall
            End If

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function SetupForSelectedCode() As Boolean
        Dim Success As Boolean
        Dim MAC As String
        Dim CurCode As String = ""
        Dim CurDest As String
        Dim IsConflict As Boolean
        Dim ConfItem As dbCodeTrans
        Dim CodeTrans As Dictionary(Of String, dbCodeTrans) = Nothing

        Try
            Success = True
            IsConflict = False
            lvConflicts.BeginUpdate()
            lvConflicts.ListViewItemSorter = Nothing
            lvConflicts.Items.Clear()

            ' With no selection the fields are cleared and both buttons disabled. Several selected
            ' rows can still be deleted but not updated.
            If (lvCodes.SelectedItems.Count = 0) Then
                txtDialCode.Text = ""
                txtDest.Text = ""
                cmdUpdate.Enabled = False
                cmdDelete.Enabled = False
            ElseIf (lvCodes.SelectedItems.Count > 1) Then
                txtDialCode.Text = ""
                txtDest.Text = ""
                cmdUpdate.Enabled = False
                cmdDelete.Enabled = True
            Else
                'Only a single item is selected
                Dim Selection As ListViewItem = lvCodes.SelectedItems(0)
                Dim CurDialCode As String = Selection.Text

                CurCode = CurDialCode

                cmdUpdate.Enabled = True
                cmdDelete.Enabled = True

                'Set the dial code textbox.
                txtDialCode.Text = CurCode

                ' ConflictStr is only a display marker, so it is never copied into the edit field.
                If (Selection.SubItems(1).Text = ConflictStr) Then
                    'Blank out the text box
                    txtDest.Text = ""
                Else
                    'Set the text value to the selected code
                    txtDest.Text = Selection.SubItems(1).Text
                End If

                'Load the conflict items list
                If (dbAccess.CodeTrans_GetByID(CodeTrans, CurCode) = False) Then
                    Success = False
                ElseIf (CodeTrans.Count > 0) Then
                    'Load any conflicting boxes (always show if any exist or else
                    ' the user won't see differing destinations for conflicts
                    CurDest = ""
                    For Each Entry As KeyValuePair(Of String, dbCodeTrans) In CodeTrans
                        ConfItem = Entry.Value
                        MAC = ConfItem.MacNum

                        ' The first entry only seeds CurDest. Any later entry whose destination
                        ' differs from the one before it sets IsConflict, so the flag is True
                        ' exactly when at least two devices disagree. For A→2000, B→2000, C→3000
                        ' it becomes True at C.
                        If (Len(CurDest) > 0 And CurDest <> ConfItem.Destination) Then IsConflict = True
                        CurDest = ConfItem.Destination

                        Dim Name As String = ""
                        If (m_BoxNames IsNot Nothing) Then
                            If (m_BoxNames.ContainsKey(MAC)) Then
                                Name = m_BoxNames.Item(MAC)
                            End If
                        End If

                        ' A device with no stored name, or any device when m_BoxNames was never
                        ' filled, is listed by its MAC.
                        If (Name = "") Then
                            Name = MAC
                        End If

                        'Add the name and the destination
                        Dim ListItem As New ListViewItem(Name)
                        ListItem.UseItemStyleForSubItems = False
                        ' By this point CurDest holds this entry's own destination.
                        ListItem.SubItems.Add(CurDest)

                        lvConflicts.Items.Add(ListItem)
                    Next

                    'Set the width of the destination column to fill the view
                    lvConflicts.Columns(1).Width = -2
                End If
            End If

            'Make sure that the list is sorted
            ConfSorter.SortListView(lvConflicts)

            'Show or hide the conflict items depending on the selection
            If (SetConflictState(IsConflict) = False) Then Success = False

            SetupForSelectedCode = Success

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            SetupForSelectedCode = False
        Finally
            lvConflicts.EndUpdate()
        End Try
    End Function
#End Region


#Region "Resizing Code"
    'This routine allows the form and it's controls to be scaled to any DPI setting
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, _
                                         ByVal specified As System.Windows.Forms.BoundsSpecified)

        Try
            ' Column widths are scaled separately, because the base scaling does not resize
            ' ListView columns.
            MyBase.ScaleControl(factor, specified)

            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()

            'Manually resize the ListView columns
            GuiScaler.ScaleListViewColumns(lvCodes, factor)
            GuiScaler.ScaleListViewColumns(lvConflicts, factor)

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region

#Region "Data Verification Code"
    ''' <summary>
    ''' The checks run in order and stop at the first failure, and the control for that failure gets
    ''' the focus. MsgShown comes back True whenever the user has already seen a message or the
    ''' conflict dialog; callers use it to avoid showing a second box. On an exception the result is
    ''' False.
    ''' </summary>
    Private Function VerifyData(ByVal CurrentCode As String, ByRef MsgShown As Boolean, ByRef ClearedItems As List(Of dbCodeItem)) As Boolean
        Dim Success As Boolean = False
        Dim ErrStr As String
        Dim DialCode As String
        Dim Destination As String
        Dim Item As Control = Nothing
        Dim IsValid As Boolean

        Dim EnteredItem As dbCodeItem
        Dim ErrForm As frmCodeErrors
        Dim CodeConflicts As List(Of dbCodeItem) = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            Success = False
            MsgShown = False
            ErrStr = ""

            'Make sure the user-input string values are valid
            DialCode = Trim(txtDialCode.Text)
            Destination = Trim(txtDest.Text)
            ' The trimmed values are written back, so callers that read the text boxes after a
            ' True result get them without spaces.
            txtDialCode.Text = DialCode
            txtDest.Text = Destination

            'Verify that the dial code is valid.
            If (ErrStr = "" And (MsgShown = False)) Then
                IsValid = False
                ' A dial code may be shorter than CURRENT_CODE_LENGTH, but the destination below
                ' must be exactly that long. Both must be digits only, which also catches text
                ' pasted past the KeyPress filter.
                If (DialCode.Length() > 0 And DialCode.Length() <= CURRENT_CODE_LENGTH) Then
                    If AllDigits(DialCode) Then
                        'Dial code is valid
                        IsValid = True
                    End If
                End If
                If (IsValid = False) Then
                    ErrStr = "A dial code containing no more than " & CURRENT_CODE_LENGTH & " digits is required."
                    Item = txtDialCode
                End If
            End If

            'Verify that the entry has a valid destination.
            If (ErrStr = "" And (MsgShown = False)) Then
                IsValid = False

                'This is a digits only field and must contain the current device code length
                If (Destination.Length() = CURRENT_CODE_LENGTH) Then
                    If AllDigits(Destination) Then
                        'String is populated with digits so it is valid
                        IsValid = True
                    End If
                End If

                'Verify the item
                If (IsValid = False) Then
                    ErrStr = "A " & CURRENT_CODE_LENGTH & " digit destination is required for this entry."
                    Item = txtDest
                ElseIf (Destination = DialCode) Then
                    ErrStr = "The destination cannot be identical to the dial code."
                    Item = txtDest
                End If
            End If

            'The dial code must not exist in our list.  Don't perform the check if we are simply saving
            ' an existing entry with no changes in the dial code.  In this case the
            ' dial code already exists in the system.
            If (ErrStr = "" And (MsgShown = False)) Then
                ' When an existing entry keeps its dial code, that code is in use by the entry
                ' itself, so the check is skipped.
                If (DialCode <> CurrentCode) Then
                    If (dbAccess.CodeTrans_CodeInUse(DialCode)) Then
                        ErrStr = "An entry for dial code '" & DialCode & "' already exists."
                        Item = txtDialCode
                    End If
                End If
            End If

            'Make sure that the dial code does not exist in the destination field.
            ' If it does, there is potential for a loop in the system call path and the user should be warned.
            If (ErrStr = "" And (MsgShown = False)) Then
                If (dbAccess.CodeTrans_DestInUse(DialCode)) Then
                    ErrStr = "The dial code may not be identical to an existing destination."
                    Item = txtDialCode
                End If
            End If

            'The destination must not exist in our list either
            If (ErrStr = "" And (MsgShown = False)) Then
                If (dbAccess.CodeTrans_CodeInUse(Destination)) Then
                    ErrStr = "The destination may not be identical to an existing dial code."
                    Item = txtDest
                End If
            End If

            'Make sure that the entered item is not in conflict with other entries
            If (ErrStr = "" And (MsgShown = False)) Then
                EnteredItem = New dbCodeItem()
                EnteredItem.DialCode = DialCode
                EnteredItem.CodeType = DeviceEnums.CodeTypes.TranslateCode
                EnteredItem.CurrentCode = CurrentCode

                'Get a list of items that conflict with this item
                If (dbAccess.DialCodes_GetItemConflicts(CodeConflicts, EnteredItem) = False) Then
                    ErrStr = "The validity of the entered dial code could not be determined."
                    Item = txtDialCode
                ElseIf (CodeConflicts.Count > 0) Then
                    'Display the error form
                    ErrForm = New frmCodeErrors()
                    ErrForm.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered
                    ErrForm.EnteredItem = EnteredItem
                    ErrForm.InvalidCodes = CodeConflicts

                    ErrForm.ShowDialog()
                    ' ClearedItems is taken whether or not the user lets the entry continue.
                    ' Callers therefore reload the list for conflicts cleared in the dialog even
                    ' when their own save is abandoned. It must be read before Dispose.
                    ClearedItems = ErrForm.ClearedItems

                    ' A cancelled dialog counts as a message already shown, so neither this
                    ' function nor the caller shows another box.
                    If (ErrForm.AllowContinue = False) Then
                        MsgShown = True
                        Item = txtDialCode
                    End If

                    ErrForm.Dispose()
                    ErrForm = Nothing
                End If
            End If

            If (ErrStr = "" And (MsgShown = False)) Then
                VerifyData = True

            Else
                'Display the message now?
                If (MsgShown = False) Then
                    MsgShown = True
                    ' The wait cursor is dropped before the message box so it does not stay over
                    ' the box.
                    Me.Cursor = Cursors.Default
                    MsgBox(ErrStr, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                'Some data entry verification failed
                'If the requested control to receive the focus is enabled then give it the focus
                If (Item IsNot Nothing) Then
                    If (Item.Enabled = True) Then
                        Item.Focus()
                    End If
                End If

                'Indicate an error
                VerifyData = False
            End If

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            VerifyData = Success
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
#End Region
End Class
