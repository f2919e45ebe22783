' Edits the list of Nortel entries stored for one device, identified by MacNum, which must be set
' before the form loads. Load builds the grid and nine group checkboxes, then LoadData fills lv1
' from dbAccess with one row per entry: a MAC, a description and nine group cells derived from a
' bit mask kept in the row's Tag. Selecting a row copies it into the text boxes and group
' checkboxes. Add, Update, Delete and Delete All run their database change together with
' Boxes_SetUpdateRequired in one transaction, and Add and Update first validate through
' VerifyData. Only after a successful commit do they flag the device in frmMaine and change the
' grid, then SetNumEntries refreshes the count label and button states under a 50-entry cap.
Option Strict Off
Option Explicit On

Friend Class frmNortel
    Inherits System.Windows.Forms.Form

#Region "DEFINES AND MEMBER VARIABLES"
    ''' <summary>
    ''' Text written into a group cell when the entry belongs to that group. AddListItem gives these
    ''' cells the Marlett font, so it is drawn as a symbol glyph rather than a letter.
    ''' </summary>
    Private Const CheckSymbol As String = "a"
    Private Const MacCol As Integer = 0
    Private Const DescCol As Integer = 1
    ''' <summary>
    ''' Group k (zero-based) lives in subitem FirstGrpCol + k, so the nine groups fill subitems 2
    ''' through 10 after the MAC and description columns.
    ''' </summary>
    Private Const FirstGrpCol As Integer = 2

    ''' <summary>
    ''' Device key for every dbAccess call on this form and for the child dialogs. LoadData reads it
    ''' during Load, so it has to be set before the form is shown.
    ''' </summary>
    Private m_MacNum As String

    ''' <summary>
    ''' Created in Load before LoadData, because LoadData and the column-click handler sort through
    ''' it.
    ''' </summary>
    Private ListSorter As clsListViewSorter
#End Region 'DEFINES AND MEMBER VARIABLES

    Private Sub frmNortel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Order matters here. The sorter must exist before LoadData sorts, and SetupControls
            ' must create the columns and the nine group checkboxes before LoadData and the
            ' selection handler index into them.
            ListSorter = New clsListViewSorter()
            SetupControls()
            LoadData()

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

#Region "PROPERTIES"
    ''' <summary>
    ''' Device whose entries the form edits; it is passed on unchanged to the mappings and settings
    ''' dialogs.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

#End Region 'PROPERTIES

    ''' <summary>
    ''' Ticks every group checkbox. Only the editing controls change; the grid and the database are
    ''' untouched until Add or Update.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAll.Click
        Try

            Dim lvItem As ListViewItem
            For Each lvItem In lvGroups.Items
                lvItem.Checked = True
            Next
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Clears every group checkbox without touching the grid or the database.
    ''' </summary>
    Private Sub cmdNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNone.Click
        Try

            Dim lvItem As ListViewItem
            For Each lvItem In lvGroups.Items
                lvItem.Checked = False
            Next
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Opens the mappings dialog modally for the same device and disposes it once it closes.
    ''' </summary>
    Private Sub cmdMappings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMappings.Click
        Try

            Dim frmDebug As frmNortelMaps
            frmDebug = New frmNortelMaps()

            frmDebug.MacNum = m_MacNum

            frmDebug.ShowDialog()
            frmDebug.Dispose()
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Opens the device settings dialog modally for the same device. The button is only visible
    ''' when LoadData found the device type has Nortel properties.
    ''' </summary>
    Private Sub cmdSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSettings.Click
        Try

            Dim frm As frmNortelSettings
            frm = New frmNortelSettings()

            frm.MacNum = m_MacNum

            frm.ShowDialog()
            frm.Dispose()
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Adds the MAC, description and checked groups in the edit controls as a new entry.
    ''' ButtonPress records that the attempt either succeeded or was deliberately skipped, and
    ''' DupEntry records that VerifyData already showed its own message. The generic failure box in
    ''' Finally appears only when both are False.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
        Dim ButtonPress As Boolean
        Dim DupEntry As Boolean
        Dim GroupMask As Integer
        Dim DataUpdated As Boolean
        Dim TranBegin As Boolean
        Dim NextOne As Boolean
        Dim TranID As String = ""

        Try

            'Initialize.
            ButtonPress = False
            DupEntry = False
            NextOne = True

            'Validate the data input.
            If Len(Trim(txtMacNum.Text)) = 0 Then
                'If no MAC, then bail out gracefully.
                ButtonPress = True
            Else
                ' DataUpdated stays False when the MAC box is blank. That path sets ButtonPress to
                ' True, so nothing is written and no message is shown.
                DataUpdated = VerifyData(DupEntry, "")
            End If

            If DataUpdated = True Then
                'Get the data from the controls.
                Me.Cursor = Cursors.WaitCursor
                ' BuildGroupMask returns 0 on its own exception. A zero mask while boxes are
                ' checked is treated as that failure, and the generic error message is shown.
                GroupMask = BuildGroupMask()
                If GroupMask = 0 And lvGroups.CheckedItems.Count > 0 Then
                    'Bail out ungracefully.
                    ButtonPress = False
                Else

                    'Update the database.
                    Dim dbNortelItem As VoipDataAccess.DataItems.dbNortel
                    Dim dbNortelItems As New List(Of VoipDataAccess.DataItems.dbNortel)

                    ' The record is keyed by this device (MacNum) and by the entry's own MAC,
                    ' upper-cased to match the form VerifyData checked for duplicates.
                    dbNortelItem = New VoipDataAccess.DataItems.dbNortel()

                    dbNortelItem.MacNum = m_MacNum
                    dbNortelItem.ItemMac = UCase(txtMacNum.Text)
                    dbNortelItem.Description = FixStringForTool(txtDescription.Text)
                    dbNortelItem.GroupMask = GroupMask

                    dbNortelItems.Add(dbNortelItem)

                    ' The entry insert and the device's update-required flag are written in one
                    ' transaction. Each step runs only if the previous one succeeded, so a failure
                    ' at either step rolls back both.
                    TranBegin = dbAccess.Transaction_Begin(TranID)
                    If TranBegin = False Then
                        NextOne = False
                    Else
                        If NextOne = True Then
                            If dbAccess.Nortel_AddEntries(dbNortelItems) = False Then NextOne = False
                        End If

                        If NextOne = True Then
                            If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then NextOne = False
                        End If

                        If NextOne = False Then
                            'Rollback on any errors.
                            dbAccess.Transaction_Rollback()
                        Else
                            'Commit if everything worked.
                            ButtonPress = dbAccess.Transaction_Commit()

                            ' The parent form is flagged and the grid changed only after the
                            ' commit succeeds, so the screen never shows an entry the database
                            ' rejected.
                            If ButtonPress Then
                                'Set the flag in the parent form.
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                                'Save the data in the listview.
                                lv1.BeginUpdate()

                                ' AddListItem appends the row. Because LoadData had set up
                                ' ListSorter, the row takes whatever ordering the sorter applies.
                                AddListItem(dbNortelItem)

                                lv1.SelectedItems.Clear()
                                lv1.EndUpdate()

                                SetNumEntries()

                                ' Clearing the inputs readies the form for the next entry; the
                                ' group checkboxes keep their state.
                                txtMacNum.Text = ""
                                txtDescription.Text = ""
                            End If
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            ' Rollback here passes the transaction ID, unlike the normal-path rollback above.
            dbAccess.Transaction_Rollback(TranID)
            Trace.WriteLine(exc.ToString())
        Finally

            ' Finally restores the grid, the count label, the Add/Delete All states and the cursor
            ' on every path, including early bail-outs and exceptions.
            lv1.EndUpdate()
            SetNumEntries()

            Me.Cursor = Cursors.Default

            If ButtonPress = False And DupEntry = False Then
                MsgBox("The entry could not be added to the device at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected row after a Yes/No confirmation. It is also reached from the Delete key
    ''' in lv1. Having no selection or answering No counts as a handled outcome, so no error box
    ''' appears.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim Response As String
        Dim CurrItemMac As String
        Dim CurrItemDesc As String
        Dim ButtonPress As Boolean
        Dim TransBegun As Boolean
        Dim ActiveControlName As String = ""
        Dim TranID As String = ""

        Try

            'Initialize.
            ButtonPress = False
            ' The active control is captured before any dialog takes focus, so focus can be
            ' returned to the Delete button afterwards if that is where the user started.
            If Me.ActiveControl IsNot Nothing Then
                ActiveControlName = UCase(Me.ActiveControl.Name)
            End If

            'Get the required data from the form.
            If lv1.SelectedItems.Count = 0 Then
                ButtonPress = True
            Else
                Dim SelItem As ListViewItem = lv1.SelectedItems(0)
                CurrItemMac = SelItem.SubItems(0).Text
                CurrItemDesc = Trim(SelItem.SubItems(1).Text)

                ' With MAC text "M1" and description "Lobby" the prompt reads: Delete the entry
                ' for 'M1 - Lobby' from this device?; without a description the " - " part is left
                ' out.
                Response = "Delete the entry for '" & CurrItemMac
                If Len(CurrItemDesc) > 0 Then Response = Response & " - " & CurrItemDesc
                Response = Response & "' from this device?"

                'Verify the deletion of the selected item.
                If MsgBox(Response, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Delete Entry") <> MsgBoxResult.Yes Then
                    ButtonPress = True
                Else
                    'Initialize.
                    Dim DataUpdated As Boolean
                    DataUpdated = True

                    Me.Cursor = Cursors.WaitCursor

                    'Remove the item from the database.
                    TransBegun = dbAccess.Transaction_Begin(TranID)
                    If TransBegun = False Then
                        DataUpdated = False
                    Else
                        If DataUpdated = True Then
                            If dbAccess.Nortel_DeleteEntry(m_MacNum, CurrItemMac) = False Then DataUpdated = False
                        End If

                        If DataUpdated = True Then
                            If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then DataUpdated = False
                        End If

                        If DataUpdated = False Then
                            'Rollback on any errors.
                            dbAccess.Transaction_Rollback()
                        Else
                            'Commit if everything worked.
                            ButtonPress = dbAccess.Transaction_Commit()

                            If ButtonPress = True Then
                                'Set the flag in the parent form.
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                                'Save the data in the listview.
                                lv1.BeginUpdate()

                                ' After removal the focused row, if any, is reselected so keyboard
                                ' deletion can continue down the list.
                                lv1.Items.Remove(SelItem)
                                If lv1.Items.Count > 0 Then
                                    If lv1.FocusedItem IsNot Nothing Then
                                        lv1.FocusedItem.Selected = True
                                    End If
                                End If
                                ' If nothing ends up selected, the selection handler is run by
                                ' hand. It clears the text boxes and disables Update and Delete,
                                ' because the removal does not raise a selection change here.
                                If lv1.SelectedItems.Count = 0 Then
                                    lv1_SelectedIndexChanged(lv1, New System.EventArgs())
                                End If

                                lv1.EndUpdate()

                                SetNumEntries()
                            End If
                        End If
                    End If
                End If

                ' Focus returns to Delete only when it was the active control before the prompt
                ' and is still enabled after the list changed.
                If ActiveControlName = cmdDelete.Name.ToUpper() Then
                    If cmdDelete.Enabled = True Then cmdDelete.Focus()
                End If
            End If
        Catch exc As Exception
            dbAccess.Transaction_Rollback(TranID)
            Trace.WriteLine(exc.ToString())
        Finally
            lv1.EndUpdate()
            SetNumEntries()

            Me.Cursor = Cursors.Default

            If ButtonPress = False Then
                Response = "The selected entry could not be removed at this time."
                MsgBox(Response, MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes every Nortel entry for this device in one transaction and then empties the grid.
    ''' </summary>
    Private Sub cmdDeleteAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteAll.Click
        Dim response As String
        Dim ButtonPress As Boolean
        Dim NeedsSharing As Boolean
        Dim transBegun As Boolean
        Dim NextOne As Boolean
        Dim TranID As String = ""

        Try

            'Initialize.
            ButtonPress = False
            ' Both counts are checked, so the confirmation still appears when the grid is empty
            ' but the database holds entries for the device, or the reverse.
            If lv1.Items.Count = 0 And dbAccess.Nortel_GetNumEntries(m_MacNum) = 0 Then
                'Bail out if not needed.
                ButtonPress = True

            ElseIf MsgBox("Delete all the Nortel entries from this device?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "Delete All Entries") <> MsgBoxResult.Yes Then
                'Bail out on the second button.
                ButtonPress = True
            Else
                'Update the database.
                NextOne = True
                Me.Cursor = Cursors.WaitCursor
                transBegun = dbAccess.Transaction_Begin(TranID)
                If transBegun = False Then
                    NextOne = False
                Else
                    If NextOne = True Then
                        ' NeedsSharing is filled in by the data layer through its ByRef parameter.
                        If dbAccess.Nortel_DeleteAll(m_MacNum, NeedsSharing) = False Then NextOne = False
                    End If

                    If NextOne = True Then
                        If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then NextOne = False
                    End If

                    If NextOne = False Then
                        'Rollback on any errors.
                        dbAccess.Transaction_Rollback()
                    Else
                        'Commit if everything worked.
                        ButtonPress = dbAccess.Transaction_Commit()

                        If ButtonPress = True Then
                            'Set the flag in the parent form.
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                            'Save the data in the listview.
                            lv1.BeginUpdate()
                            ' Clearing the grid does not refresh the edit controls by itself, so
                            ' the selection handler is invoked to blank them and disable Update
                            ' and Delete.
                            lv1.Items.Clear()
                            lv1_SelectedIndexChanged(lv1, New System.EventArgs())
                            lv1.EndUpdate()

                            SetNumEntries()
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            dbAccess.Transaction_Rollback(TranID)
            Trace.WriteLine(exc.ToString())
        Finally
            lv1.EndUpdate()
            SetNumEntries()
            Me.Cursor = Cursors.Default

            If ButtonPress = False Then
                response = "All the entries could not be removed at this time."
                MsgBox(response, MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves the edit controls over the selected row. A change of MAC is passed with the old MAC so
    ''' the data layer can find the stored record, and an edit that changes nothing ends quietly
    ''' with the selection cleared.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdate.Click
        Dim ButtonPress As Boolean
        Dim CurrItemMac As String
        Dim CurrItemDesc As String
        Dim CurrItemGroups As Integer
        Dim NewItemGroups As Integer
        Dim ContValues As Boolean
        Dim MsgShown As Boolean
        Dim transBegun As Boolean
        Dim NextOne As Boolean
        Dim TranID As String = ""

        Try

            'Initialize.
            ButtonPress = False
            MsgShown = False
            NextOne = True

            If lv1.SelectedItems.Count = 0 Then
                'Bail out if nothing is selected.
                ButtonPress = True
            Else
                'Get the required data from the form.
                Dim lvItem As ListViewItem = lv1.SelectedItems(0)
                CurrItemMac = lvItem.SubItems(0).Text
                CurrItemDesc = lvItem.SubItems(1).Text
                ' The row's Tag holds the group mask written by SetItemGroups; Val turns it back
                ' into a number for comparison.
                CurrItemGroups = Val(lvItem.Tag)

                'Validate the data input.
                If VerifyData(MsgShown, CurrItemMac) = True Then
                    'Get the data from the controls.
                    Me.Cursor = Cursors.WaitCursor
                    NewItemGroups = BuildGroupMask()
                    If NewItemGroups = 0 And lvGroups.CheckedItems.Count > 0 Then
                        'Bail out ungracefully.
                        ButtonPress = False
                    Else

                        'Assign values to database record.
                        Dim dbItem As New VoipDataAccess.DataItems.dbNortel()

                        dbItem.MacNum = m_MacNum
                        dbItem.ItemMac = UCase(txtMacNum.Text)
                        dbItem.Description = FixStringForTool(txtDescription.Text)
                        dbItem.GroupMask = NewItemGroups

                        'Check for any changes.
                        ContValues = False
                        ' StrComp here is a binary comparison, so a change in letter case alone
                        ' counts as a change.
                        If StrComp(CurrItemMac, dbItem.ItemMac) <> 0 Then ContValues = True
                        If StrComp(CurrItemDesc, dbItem.Description) <> 0 Then ContValues = True
                        If NewItemGroups <> CurrItemGroups Then ContValues = True

                        ' For example, reselecting a row and pressing Update without edits writes
                        ' nothing and shows no message.
                        If ContValues = False Then
                            'No changes.  Bail out quietly.
                            ButtonPress = True
                            lv1.SelectedItems.Clear()
                        Else
                            transBegun = dbAccess.Transaction_Begin(TranID)
                            If transBegun = False Then
                                NextOne = False
                            Else
                                If NextOne = True Then
                                    ' CurrItemMac is the MAC the record is stored under, so the
                                    ' data layer can locate it even when dbItem carries a new MAC.
                                    If dbAccess.Nortel_UpdateEntry(dbItem, CurrItemMac) = False Then NextOne = False
                                End If

                                If NextOne = True Then
                                    If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then NextOne = False
                                End If

                                If NextOne = False Then
                                    'Rollback on any errors.
                                    dbAccess.Transaction_Rollback()
                                Else
                                    'Commit if everything worked.
                                    ButtonPress = dbAccess.Transaction_Commit()

                                    If ButtonPress Then
                                        'Set the flag in the parent form.
                                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                                        'Save the data in the listview.
                                        lv1.BeginUpdate()
                                        ' The row is edited in place and its Tag and group cells
                                        ' are rewritten through SetItemGroups. The list is then
                                        ' re-sorted because the MAC or description may have moved
                                        ' it.
                                        lvItem.SubItems(0).Text = dbItem.ItemMac
                                        lvItem.SubItems(1).Text = dbItem.Description
                                        SetItemGroups(lvItem, NewItemGroups)
                                        lv1.SelectedItems.Clear()
                                        lv1.Sort()
                                        lv1.EndUpdate()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            dbAccess.Transaction_Rollback(TranID)
            Trace.WriteLine(exc.ToString())
        Finally

            lv1.EndUpdate()
            Me.Cursor = Cursors.Default

            ' Like Add, the generic message is suppressed when VerifyData has already explained
            ' the problem.
            If ButtonPress = False And MsgShown = False Then
                MsgBox("The selected entry could not be updated at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Column-click sorting is delegated to ListSorter.
    ''' </summary>
    Private Sub lv1_ColumnClick(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try

            'Sort the listview according to which column was clicked.
            ListSorter.SortOnColumnClick(lv1, eventArgs.Column)

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking reloads the edit controls from the selected row, which drops any unsaved
    ''' edits in the text boxes and checkboxes.
    ''' </summary>
    Private Sub lv1_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lv1.DoubleClick
        Try

            lv1_SelectedIndexChanged(lv1, New System.EventArgs())
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    Private Sub lv1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lv1.KeyDown
        Try

            ' Delete on the grid reuses the Delete button's confirm-and-remove path when a row is
            ' selected.
            If e.KeyCode = Keys.Delete Then
                'Delete key.
                If lv1.SelectedItems.Count > 0 Then cmdDelete_Click(lv1, New System.EventArgs())
            End If
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the edit controls in step with the grid. It is also called directly after deletes,
    ''' loads and double-clicks to refresh them.
    ''' </summary>
    Private Sub lv1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lv1.SelectedIndexChanged
        Try

            Dim lvItem As ListViewItem
            Dim loopc As Integer

            If lv1.SelectedItems.Count = 0 Then
                'No device is selected, so clear the controls.
                cmdUpdate.Enabled = False
                cmdDelete.Enabled = False
                txtMacNum.Text = ""
                txtDescription.Text = ""

                ' Group checkboxes are reset only once the grid is empty. When the selection is
                ' merely cleared, for example after Add, they keep their state for the next entry.
                If lv1.Items.Count = 0 Then
                    For Each lvItem In lvGroups.Items
                        lvItem.Checked = False
                    Next lvItem
                End If

            Else
                'Get the device parameters from the selected item in the listview.
                cmdUpdate.Enabled = True
                cmdDelete.Enabled = True

                lvItem = lv1.SelectedItems(0)

                txtMacNum.Text = lvItem.SubItems(0).Text
                txtDescription.Text = lvItem.SubItems(1).Text

                ' Each group cell holds CheckSymbol or an empty string. Len of the text is used as
                ' the test under Option Strict Off, so any non-empty cell ticks the matching
                ' checkbox.
                For loopc = 0 To 8
                    If Len(lvItem.SubItems(FirstGrpCol + loopc).Text) Then
                        lvGroups.Items.Item(loopc).Checked = True
                    Else
                        lvGroups.Items.Item(loopc).Checked = False
                    End If
                Next loopc
            End If
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The keystroke code goes to Allow_ToolString_Only; a value of 0 afterwards means the key is
    ''' rejected and marked handled. An exception also swallows the key.
    ''' </summary>
    Private Sub txtDescription_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtDescription.KeyPress
        Try

            Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then eventArgs.Handled = True
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            eventArgs.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' MAC input is filtered the same way through Allow_MacChars_Only, using its second argument as
    ''' True.
    ''' </summary>
    Private Sub txtMacNum_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtMacNum.KeyPress
        Try

            Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
            Allow_MacChars_Only(KeyAscii, True)
            If KeyAscii = 0 Then eventArgs.Handled = True
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            eventArgs.Handled = True
        End Try
    End Sub

#Region "UTILITY FUNCTIONS"
    ''' <summary>
    ''' Builds one grid row from a record. The two text columns come first, then nine empty group
    ''' cells in the symbol font, which SetItemGroups fills from the mask. It returns False if the
    ''' cells could not be set, but the row is still added.
    ''' </summary>
    Private Function AddListItem(ByVal ListRec As VoipDataAccess.DataItems.dbNortel) As Boolean
        Dim loopc As Integer

        Try

            'Initialize.
            Dim TextFont As New System.Drawing.Font("Marlett", 10, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
            Dim lvItem As ListViewItem
            Dim OK As Boolean
            OK = True

            'Build the ListView item.
            lvItem = New ListViewItem(ListRec.ItemMac)
            ' Without this, the group cells would ignore their own font and use the row style.
            lvItem.UseItemStyleForSubItems = False
            lvItem.SubItems.Add(ListRec.Description)
            For loopc = 0 To 8
                lvItem.SubItems.Add("")
                lvItem.SubItems(FirstGrpCol + loopc).Font = TextFont
            Next loopc
            If SetItemGroups(lvItem, ListRec.GroupMask) = False Then OK = False

            'Add the listview item to the listview.
            lv1.Items.Add(lvItem)
            Return OK

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns the group checkboxes into a bit mask with checkbox i in bit i. For example, ticking
    ''' groups 1 and 3 (indices 0 and 2) gives 1 Or 4 = 5. It returns 0 when none are ticked and
    ''' also on an exception.
    ''' </summary>
    Private Function BuildGroupMask() As Integer
        Dim loopc As Integer
        Dim Mask As Integer

        Try

            'Initialize.
            Dim Value As Integer
            Mask = 0

            'Loop through all the checkboxes and build the mask.
            If lvGroups.CheckedItems.Count > 0 Then
                For loopc = 0 To lvGroups.Items.Count - 1
                    If lvGroups.Items.Item(loopc).Checked = True Then
                        ' 2 ^ loopc yields a Double, which Option Strict Off converts to Integer;
                        ' index 8 gives 256, so nine groups fit in bits 0 through 8.
                        Value = 2 ^ loopc
                        Mask = Mask Or Value
                    End If
                Next loopc
            End If

            Return Mask

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reloads the grid from the database for this device and resets the edit controls. It returns
    ''' False if fetching fails or any row cannot be built. The rows that did load are still shown,
    ''' and Finally always refreshes the count and the edit controls.
    ''' </summary>
    Public Function LoadData() As Boolean
        Dim loopc As Integer
        Dim DataLoaded As Boolean
        Dim numRecs As Integer
        Dim devType As Integer

        Dim rsDB As List(Of VoipDataAccess.DataItems.dbNortel) = Nothing

        Try

            'Initialize
            DataLoaded = True

            'Lets find out of we should see the SETTINGS button
            devType = dbAccess.Boxes_GetDeviceType(m_MacNum)
            ' The Settings button is shown or hidden according to the device type looked up for
            ' this MacNum.
            cmdSettings.Visible = DEVINFO(devType).HasNortelProps

            'Get the entries from the database.
            lv1.BeginUpdate()
            ' The sorter is removed before clearing and refilling so the grid is not re-sorted on
            ' every add; ListSorter.SortListView sorts once at the end.
            lv1.ListViewItemSorter = Nothing
            lv1.Items.Clear()

            Dim lvItem As ListViewItem
            For Each lvItem In lvGroups.Items
                lvItem.Checked = False
            Next lvItem

            ' A successful fetch may still return Nothing or an empty list, which leaves an empty
            ' grid and still counts as loaded.
            If dbAccess.Nortel_GetEntries(m_MacNum, rsDB) = False Then
                DataLoaded = False
            Else
                If Not rsDB Is Nothing Then
                    If rsDB.Count > 0 Then
                        numRecs = rsDB.Count
                        For loopc = 0 To numRecs - 1
                            If AddListItem(rsDB(loopc)) = False Then DataLoaded = False
                        Next loopc
                    End If
                End If
            End If

            'Sort and close the listview.
            ListSorter.SortListView(lv1)

            Return DataLoaded

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            Return False
        Finally
            lv1.EndUpdate()
            SetNumEntries()
            ' After the clear nothing is selected, so this blanks the text boxes, disables Update
            ' and Delete, and unticks the groups when the grid is empty.
            lv1_SelectedIndexChanged(lv1, New System.EventArgs())
        End Try
    End Function

    ''' <summary>
    ''' Writes GroupMask into the row's Tag for later change detection and renders bits 0 through 8
    ''' into the nine group cells. For example, mask 5 puts CheckSymbol in subitems 2 and 4 and
    ''' clears the rest. Bits above 8 are stored in Tag but not shown.
    ''' </summary>
    Private Function SetItemGroups(ByRef lvItem As ListViewItem, ByVal GroupMask As Integer) As Boolean
        Dim loopc As Integer

        Try

            'Initialize.
            Dim Value As Integer
            lvItem.Tag = GroupMask

            For loopc = 0 To 8
                'Loop through all the checkboxes and see if item is a member.
                Dim EntChar As String
                Value = 2 ^ loopc

                If (GroupMask And Value) <> 0 Then
                    EntChar = CheckSymbol
                Else
                    EntChar = ""
                End If

                lvItem.SubItems(FirstGrpCol + loopc).Text = EntChar
            Next loopc

            Return True

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the entry-count label and button states from the grid's row count. Add is disabled
    ''' at 50 rows to match the limit in VerifyData, and Delete All is disabled when the grid is
    ''' empty.
    ''' </summary>
    Private Sub SetNumEntries()
        Dim numEntries As Integer
        Dim EntryStr As String = ""

        Try

            'Get the number of entries.
            numEntries = lv1.Items.Count

            'Handle the Add button.
            If numEntries >= 50 Then
                cmdAdd.Enabled = False
            Else
                cmdAdd.Enabled = True
            End If

            'Handle the Delete All button.
            If numEntries = 0 Then
                cmdDeleteAll.Enabled = False
            Else
                cmdDeleteAll.Enabled = True
            End If

            'Setup the Num Entries string.
            If numEntries = 1 Then
                EntryStr = "1 entry listed"
            Else
                EntryStr = CStr(numEntries) & " entries listed"
            End If
        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
        Finally
            ' Runs in Finally so the label is always written, though after an exception it gets
            ' the empty string.
            lblNumEntries.Text = EntryStr
        End Try
    End Sub

    ''' <summary>
    ''' One-time layout for the group checkboxes and the grid's eleven columns. It runs before any
    ''' data is loaded.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Dim loopc As Integer

        Try

            'Set the appropriate maxlengths.
            txtMacNum.MaxLength = 17
            txtDescription.MaxLength = 32

            'Set up the Groups listview.
            lvGroups.CheckBoxes = True
            lvGroups.View = View.List
            lvGroups.Items.Clear()
            ' The checkboxes are labelled 1 to 9 and added in order, so item index i corresponds
            ' to mask bit i and to grid subitem FirstGrpCol + i.
            For loopc = 1 To 9
                lvGroups.Items.Add(CStr(loopc))
            Next loopc

            'Setup the column headers.
            Dim ScrollBarWidth As Integer
            Dim ColWidthFirst As Integer

            ScrollBarWidth = SystemInformation.VerticalScrollBarWidth
            ' The MAC and Description columns each get a quarter of the usable width, the width
            ' left after the vertical scroll bar.
            ColWidthFirst = (lv1.Width - ScrollBarWidth) \ 4

            lv1.Items.Clear()
            lv1.Columns.Clear()

            'Setup the listboxes.
            lv1.View = View.Details
            lv1.FullRowSelect = True
            lv1.LabelEdit = False
            lv1.GridLines = True
            lv1.HideSelection = False
            lv1.MultiSelect = False

            'Add the required columns.
            lv1.Columns.Add("MAC Address", ColWidthFirst, HorizontalAlignment.Left)
            lv1.Columns.Add("Description", ColWidthFirst, HorizontalAlignment.Left)

            ' The nine group columns share the remaining half. For example, a usable width of 403
            ' gives 403 \ 4 = 100 for each text column and 200 \ 9 = 22 for each group column.
            ColWidthFirst = ColWidthFirst * 2 \ 9
            For loopc = 1 To 9
                lv1.Columns.Add(CStr(loopc), ColWidthFirst, HorizontalAlignment.Center)
            Next loopc

            'Return success.
            Return True

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the MAC box and, for new entries (CurrItemMac empty), the 50-entry limit. It shows at
    ''' most one message box and focuses the offending control. MsgShown is ByRef so callers can
    ''' tell that the user was already told and skip their own generic error.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean, ByVal CurrItemMac As String) As Boolean
        Dim DataOK As Boolean
        Dim ErrCtrl As Control = Nothing
        Dim ErrMessage As String
        Dim ErrCaption As String

        Dim IsGoodMac As Boolean
        Dim NewMacStr As String

        Try

            'Initialize.
            Me.Cursor = Cursors.WaitCursor
            DataOK = False
            MsgShown = False
            ErrMessage = ""
            ErrCaption = ""

            'Validate the MAC Address
            If ErrMessage = "" And MsgShown = False Then
                IsGoodMac = False
                NewMacStr = UCase(Trim(txtMacNum.Text))
                ' The trimmed, upper-cased MAC is written back to the box, so later reads of
                ' txtMacNum.Text by Add and Update see the normalised form.
                txtMacNum.Text = NewMacStr
                If NewMacStr.Length > 0 AndAlso AllMacChars(NewMacStr, True) Then IsGoodMac = True

                If IsGoodMac = False Then
                    ErrMessage = "A valid MAC Address must be provided for this entry."
                    ErrCaption = "Invalid Data"
                    ErrCtrl = txtMacNum
                ElseIf StrComp(NewMacStr, CurrItemMac, CompareMethod.Text) <> 0 Then
                    If dbAccess.Nortel_EntryExists(m_MacNum, NewMacStr) = True Then
                        ErrMessage = "An entry for the MAC Address '" & NewMacStr & "' is already present in this device."
                        ErrCaption = "Duplicate Entry"
                        ErrCtrl = txtMacNum
                    End If
                End If
            End If

            'Check for a full list.
            If ErrMessage = "" And MsgShown = False Then
                If Len(CurrItemMac) = 0 Then
                    ' The limit is hit if either the database or the grid already holds 50
                    ' entries, so it still applies when the two counts differ.
                    If dbAccess.Nortel_GetNumEntries(m_MacNum) >= 50 Or lv1.Items.Count >= 50 Then
                        ErrMessage = "An individual device cannot contain more than 50 Nortel entries."
                        ErrCaption = "Max Entries Reached"
                    End If
                End If
            End If

            'Return the appropriate value.
            If ErrMessage = "" And MsgShown = False Then
                DataOK = True
            Else
                If MsgShown = False Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(ErrMessage, MsgBoxStyle.Exclamation, ErrCaption)
                End If

                'Select the text.
                If ErrCtrl IsNot Nothing Then
                    ' Focus goes to the bad field only for MAC errors; the full-list error has no
                    ' control to focus.
                    If ErrCtrl.Enabled = True Then ErrCtrl.Focus()
                End If
            End If

            Return DataOK

        Catch exc As Exception
            Trace.WriteLine(exc.ToString())
            ' An exception returns False, or True if validation had already passed, and MsgShown
            ' stays False, so the caller's generic message can appear.
            Return DataOK
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

#End Region 'UTILITY FUNCTIONS

End Class
