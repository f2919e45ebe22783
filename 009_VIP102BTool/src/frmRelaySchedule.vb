' Shows and edits the relay schedule events stored for one device, keyed by m_MacNum, using the
' grid dg1 and the editor controls beside it. On load, the device record and its feature set
' supply the relay count, relay style and event limit. The relay and delete-type combo boxes are
' filled first, and then the grid is built from the database. The add, update, delete and
' enable/disable handlers each write inside one transaction, flag the device as needing an update
' in the Boxes table and on the main form, then patch the grid or rebuild it with FillEventList.
' m_IgnoreClicks suppresses selection handling while code changes the grid.
Imports System.Text.RegularExpressions
Imports VoipDataAccess.DataItems           'VoipDataAccess.dll
Imports VoipDeviceInfo                     'VoipDeviceInfo.dll

Friend Class frmRelaySchedule

    ''' <summary>
    ''' Item value of the "Selected Events" entry in cboDeleteType. Relay entries carry 0-based
    ''' relay numbers, so -1 cannot collide with any relay, and cmdDelete_Click tells the two cases
    ''' apart by this value alone.
    ''' </summary>
    Private Const DELETE_SELECTED As Integer = -1
    ''' <summary>
    ''' Sentinel kept in m_ScheduleFunction until FillRelayControls finds a scheduleable relay.
    ''' While it holds, SetButtonStates keeps Enable and Disable off, so ToggleEnableState is never
    ''' reached with this value from the buttons.
    ''' </summary>
    Private Const NO_SCHEDULE_FUNCTION As Integer = -1
    ''' <summary>
    ''' Used for relays that are not scheduleable in two places: inside the relay combo label, and
    ''' as the ErrorText of the relay cell for any event on such a relay.
    ''' </summary>
    Private Const NON_SCHEDULE_TEXT As String = "Non-Schedule Relay"

    ''' <summary>
    ''' Colours copied into m_DisabledStyle by InitControls. SetRowValues applies that style to
    ''' every row whose relay is not in m_EnabledRelays.
    ''' </summary>
    Private ReadOnly DISABLED_FORECOLOR As Color = Color.DimGray
    Private ReadOnly DISABLED_BACKCOLOR As Color = Color.Gainsboro

    ''' <summary>
    ''' Device key passed to every dbAccess call and to frmSchedTransfer. It must be set through
    ''' MacNum before the form loads, because the Load handler reads the device record with it.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' Mirror of chk24Hour, read from and saved to the registry. It selects the dtpStartTime format
    ''' and whether grid rows show 12-hour start times.
    ''' </summary>
    Private m_Show24 As Boolean
    ''' <summary>
    ''' Raised around programmatic row adds, removals, sorts and selections, and during Load. That
    ''' way SelectionChanged, CellMouseDoubleClick and chk24Hour's handler do not reload the editor
    ''' or save settings halfway through an operation.
    ''' </summary>
    Private m_IgnoreClicks As Boolean           'Skip standard processing when selecting events from the grid
    ''' <summary>
    ''' Replaced in LoadData by the RelaySched_Events feature value when the device supports it. It
    ''' limits cmdAdd (both the enable state and the count check) and appears in lblNumEvents.
    ''' </summary>
    Private m_MaxEvents As Integer = 100        'Default -- updated if the feature is found

    'Variables for tracking enable / disable ability and state
    Private m_ScheduleFunction As Integer = NO_SCHEDULE_FUNCTION
    ''' <summary>
    ''' Holds 0-based relay numbers, rebuilt by every FillRelayControls call. SetRowValues marks
    ''' events on relays outside this set with NON_SCHEDULE_TEXT.
    ''' </summary>
    Private m_ScheduleRelays As HashSet(Of Integer) 'SCHEDULE / SPECIAL SCHEDULE relays
    ''' <summary>
    ''' Subset of m_ScheduleRelays whose relay record has ScheduleEnable set. Rows for these relays
    ''' get the normal grid style; all other rows get m_DisabledStyle.
    ''' </summary>
    Private m_EnabledRelays As HashSet(Of Integer)  'Schedule relays with at least one enabled event
    ''' <summary>
    ''' Built from a copy of dg1.DefaultCellStyle, so changing its colours leaves the grid default
    ''' untouched. It is only assigned to rows, never modified afterwards.
    ''' </summary>
    Private m_DisabledStyle As DataGridViewCellStyle


    '==============================================================================
    Private Sub frmRelaySchedule_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Load order matters here. InitControls creates m_DisabledStyle before any row is
            ' styled, and InitializeTimeFormats sets m_Show24 before LoadData formats start times.
            ' The raised flag also stops the chk24Hour.Checked assignment from re-saving the
            ' registry value and rebuilding the list.
            m_IgnoreClicks = True

            'Light initialization
            InitControls()
            InitializeTimeFormats()
            LoadData(InitDevice:=True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Cleared even when initialisation throws, so the form still reacts to user clicks
            ' afterwards.
            m_IgnoreClicks = False
        End Try
    End Sub


    '==============================================================================
    Public Property MacNum As String
        Get
            Return m_MacNum
        End Get
        Set(value As String)
            m_MacNum = value
        End Set
    End Property


    '==============================================================================
    Private Sub chk24Hour_CheckedChanged(sender As Object, e As EventArgs) Handles chk24Hour.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                ' Saves the choice at once. FillEventList then rebuilds every row so the
                ' start-time text follows the new format; this also clears the selection and
                ' resets the editor controls.
                m_Show24 = chk24Hour.Checked
                SaveBoolToReg(REG_KEY_RELAY_SCHEDULE_24, m_Show24)

                SetTimeFormats()
                FillEventList()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim ErrMsg As String = ""       'Used with transactions
        Dim Success, MsgShown, ReloadData As Boolean
        Dim NewRow As DataGridViewRow   'Added to grid

        Try
            Success = True
            MsgShown = False

            Me.Cursor = Cursors.WaitCursor

            'No special verification will take place at the DB level.
            'Value limits can be achieved with combo boxes.
            'Relay availability and time range won't be considered.

            'Check the max number of events
            If (dbAccess.RelaySchedule_GetNumEvents(m_MacNum) >= m_MaxEvents) Or (dg1.RowCount >= m_MaxEvents) Then
                Success = False
                MsgShown = True
                MsgBox("The max number of events has been reached.", vbOKOnly Or vbExclamation, "Schedule Full")

            Else
                '---------- Read in and validate the data, then add it to the database ----------

                Dim NewEvent As dbRelaySchedule = GetControlValues()

                'Verify the data
                If Not VerifyData(NewEvent, False, MsgShown) Then
                    Success = False
                Else
                    'Generate an ID for the new event
                    NewEvent.EventID = dbAccess.RelaySchedule_GetNextID(m_MacNum)
                    If (NewEvent.EventID = 0) Then
                        Success = False
                        MsgShown = True
                        MsgBox("The next event ID could not be determined.", vbOKOnly Or vbExclamation, "Data Error")

                    'Add the new event using a transaction
                    ElseIf Not dbAccess.Transaction_Begin(ErrMsg) Then
                        Success = False

                    Else
                        '---------- The data regions are valid, insert it as a new record ----------

                        If Success Then
                            ' The insert and the Boxes update-required flag share one transaction,
                            ' so either both persist or the rollback below discards both.
                            If Not dbAccess.RelaySchedule_Add(NewEvent) Then Success = False
                        End If

                        'Update Boxes table
                        If Success Then
                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Success = False
                        End If

                        'Commit or rollback -- DO NOT ROLLBACK AFTER COMMIT
                        If Not Success Then
                            dbAccess.Transaction_Rollback()
                        ElseIf Not dbAccess.Transaction_Commit() Then
                            Success = False

                            '---------- The event was created, add it to the grid ----------
                        Else
                            Try
                                m_IgnoreClicks = True

                                ' The row is built detached with CreateCells so its cells match
                                ' dg1's columns. SetRowValues fills it before it joins the grid.
                                NewRow = New DataGridViewRow()
                                NewRow.CreateCells(dg1)

                                ' If the row cannot be filled, ReloadData rebuilds the whole grid
                                ' from the database, which already holds the committed event.
                                If Not SetRowValues(NewRow, NewEvent) Then
                                    ReloadData = True
                                Else
                                    dg1.Rows.Add(NewRow) 'Automatically selected? -- more cleanup is done in the Finally block
                                    ' Sorting on the hidden chSort column keeps rows ordered by
                                    ' start time, then relay, then duration. The new row therefore
                                    ' lands in its proper place rather than at the bottom.
                                    dg1.Sort(chSort, ComponentModel.ListSortDirection.Ascending)
                                    dg1.ClearSelection() 'Disables selection progression when DELETING rows
                                    ' Leaving exactly one row selected lets SetButtonStates enable
                                    ' Update and keeps the editor showing the event just added.
                                    NewRow.Selected = True
                                    ' Scrolls only when the new row is off screen. The Index check
                                    ' skips a row that did not end up in the grid.
                                    If (Not NewRow.Displayed) AndAlso (NewRow.Index >= 0) Then dg1.FirstDisplayedScrollingRowIndex = NewRow.Index
                                    SetNumEventsLabel()
                                    ' ForSelectChange False re-evaluates Add, the delete controls,
                                    ' Transfer and Enable/Disable against the new row count, not
                                    ' just Update.
                                    SetButtonStates(ForSelectChange:=False)
                                End If

                            Catch ex As Exception
                                ReloadData = True
                            Finally
                                m_IgnoreClicks = False
                                ' Runs in Finally because the database commit has already
                                ' happened. The main form must learn of the change even if
                                ' patching the grid fails.
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                If ReloadData Then
                                    If Not FillEventList() Then Success = False
                                End If
                            End Try
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Success = False
            ' Any exception escaping the database steps lands here. The rollback is attempted with
            ' ErrMsg, and Success False makes Finally report the generic error.
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            ' The generic message appears only when no more specific message (limit reached, no
            ' ID, VerifyData) was already shown.
            If (Not Success) And (Not MsgShown) Then
                MsgBox("Errors occurred while adding the event.", vbOKOnly Or vbExclamation, "Data Error")
            End If
        End Try
    End Sub


    '==============================================================================
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Try
            Dim RelayNum As Integer = -1
            ' Falls back to -1 when nothing is selected, which equals DELETE_SELECTED and so also
            ' routes to deleting the selected rows.
            If cboDeleteType.SelectedItem IsNot Nothing Then RelayNum = DirectCast(cboDeleteType.SelectedItem, clsItemForList).ItemVal

            'The selected option, based on the created list, matches the relay number requirement
            If (RelayNum = DELETE_SELECTED) Then        'Delete individually selected entries
                ' NoneWarning True makes a button click with no selected rows explain how to
                ' select events, instead of doing nothing silently.
                DeleteSelectedEvents(NoneWarning:=True)
            Else                                        'Delete events for an entire relay
                DeleteRelayEvents(RelayNum)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub cmdDeleteAll_Click(sender As Object, e As EventArgs) Handles cmdDeleteAll.Click
        Dim ErrMsg As String = ""       'Used with transactions
        Dim Success, DataAltered, MsgShown As Boolean
        Dim ans As MsgBoxResult

        Try
            Success = True

            ' vbDefaultButton2 makes No the default button, so pressing Enter does not wipe the
            ' schedule.
            ans = MsgBox("ALL events will be deleted.  Do you want to continue?", vbYesNo Or vbCritical Or vbQuestion Or vbDefaultButton2, "Delete All Events")
            If (ans = MsgBoxResult.Yes) Then
                ' Set only after the user confirms. Here MsgShown means an attempt was made, and
                ' Finally shows the error text only in that case.
                MsgShown = True
                Me.Cursor = Cursors.WaitCursor

                'Delete all records
                If Not dbAccess.Transaction_Begin(ErrMsg) Then
                    Success = False
                Else
                    If Success Then
                        ' DataAltered reports whether any event was removed. When the schedule was
                        ' already empty, the Boxes flag, the main-form flag and the grid reload
                        ' are all skipped.
                        If Not dbAccess.RelaySchedule_Delete(m_MacNum, DataAltered) Then Success = False
                    End If

                    If Success Then
                        If DataAltered AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Success = False
                    End If

                    'Commit or rollback -- DO NOT ROLLBACK AFTER COMMIT
                    If Not Success Then
                        dbAccess.Transaction_Rollback()
                    ElseIf Not dbAccess.Transaction_Commit() Then
                        Success = False
                    ElseIf DataAltered Then
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        If Not FillEventList() Then Success = False 'Fills list -- clears selection
                        ' Resets the delete-type combo to "Selected Events" after the wipe.
                        RestoreDeleteType(AlwaysRestore:=True)
                    End If
                End If
            End If

        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            If MsgShown And Not Success Then
                MsgBox("Errors occurred while deleting all events.", vbOKOnly Or vbExclamation, "Data Error")
            End If

        End Try
    End Sub


    '==============================================================================
    Private Sub cmdDisable_Click(sender As Object, e As EventArgs) Handles cmdDisable.Click
        Try
            'Optional confirmation
            Dim ans As MsgBoxResult = MsgBox("All schedule events will be disabled.  Do you want to continue?",
                                             vbYesNo Or vbCritical Or vbQuestion, "Disable All Events")

            If ans = MsgBoxResult.Yes Then
                ' ToggleEnableState performs the database update, the device flagging and the full
                ' reload. This handler only confirms the action and reports failure.
                If Not ToggleEnableState(IsEnabled:=False) Then
                    MsgBox("Errors occurred while disabling all events.", vbOKOnly Or vbExclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub cmdEnable_Click(sender As Object, e As EventArgs) Handles cmdEnable.Click
        Try
            'Optional confirmation
            Dim ans As MsgBoxResult = MsgBox("All schedule events on properly configured relays will be enabled.  Do you want to continue?",
                                             vbYesNo Or vbCritical Or vbQuestion, "Enable All Events")

            If ans = MsgBoxResult.Yes Then
                If Not ToggleEnableState(IsEnabled:=True) Then
                    MsgBox("Errors occurred while enabling all events.", vbOKOnly Or vbExclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub cmdTransfer_Click(sender As Object, e As EventArgs) Handles cmdTransfer.Click
        ' Open the copy dialog
        Try
            ' Opened modally for this device. The grid is rebuilt only when the dialog reports
            ' AnyChanged, and the form is disposed explicitly because ShowDialog does not dispose
            ' it.
            Dim TransferForm As New frmSchedTransfer()

            TransferForm.MacNum = m_MacNum
            TransferForm.ShowDialog()

            If TransferForm.AnyChanged Then FillEventList()

            TransferForm.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        Dim ErrMsg As String = ""       'Used with transactions
        Dim Success, MsgShown, ReloadData, StateOnly As Boolean
        Dim RowToUpdate As DataGridViewRow

        Try
            Success = True
            MsgShown = False

            Me.Cursor = Cursors.WaitCursor

            'If an event is selected, pull the ID from the selection tag
            If dg1.SelectedRows.Count = 1 Then
                RowToUpdate = dg1.SelectedRows.Item(0)      'The row is tagged with the EventID

                ' Original values come from the row and cell tags written by SetRowValues, not
                ' from the displayed text. A 12-hour display therefore does not affect the
                ' comparison.
                Dim OriginalData As dbRelaySchedule = GetRowValues(RowToUpdate)
                Dim NewData As dbRelaySchedule = GetControlValues()

                If (OriginalData Is Nothing) Or (NewData Is Nothing) Then
                    Success = False
                Else
                    'Retrieve the event ID associated with the clicked row
                    NewData.EventID = OriginalData.EventID
                    ' If nothing differs, the update is a no-op: there is no transaction, no
                    ' flagging and no message.
                    If NewData.SettingsMatch(OriginalData, False) Then
                        'Do nothing -- settings have not been altered from the existing data
                    Else
                        'Check to see if only the ENABLE state is being changed
                        If NewData.SettingsMatch(OriginalData, True) Then StateOnly = True

                        'Abort if the ID is invalid.
                        If NewData.EventID <= 0 Then
                            Success = False
                        Else
                            'Verify data
                            If Not VerifyData(NewData, StateOnly, MsgShown) Then
                                Success = False

                            '---------- The data is valid, update the database ----------

                            'Update event and Boxes table using a transaction
                            ElseIf Not dbAccess.Transaction_Begin(ErrMsg) Then
                                Success = False

                            Else
                                If Success Then
                                    If Not dbAccess.RelaySchedule_Update(NewData) Then Success = False
                                End If

                                If Success Then
                                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Success = False
                                End If

                                If Not Success Then
                                    dbAccess.Transaction_Rollback()
                                ElseIf Not dbAccess.Transaction_Commit() Then
                                    Success = False

                                    '---------- The event was updated, edit it in the grid ----------
                                Else
                                    Try
                                        m_IgnoreClicks = True

                                        ' The existing row is rewritten in place and then
                                        ' re-sorted, because a changed start time, relay or
                                        ' duration changes its sort key.
                                        If Not SetRowValues(RowToUpdate, NewData) Then
                                            ReloadData = True
                                        Else
                                            dg1.Sort(chSort, ComponentModel.ListSortDirection.Ascending)
                                            ' After sorting, the row may sit at a different index,
                                            ' so the scroll target is read from its current Index.
                                            If (Not RowToUpdate.Displayed) AndAlso (RowToUpdate.Index >= 0) Then _
                                                dg1.FirstDisplayedScrollingRowIndex = RowToUpdate.Index
                                            SetNumEventsLabel()
                                            SetButtonStates(ForSelectChange:=False)
                                        End If

                                    Catch ex As Exception
                                        ReloadData = True
                                    Finally
                                        m_IgnoreClicks = False
                                        ' Flagged in Finally for the same reason as in
                                        ' cmdAdd_Click: the database commit has already happened.
                                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                        If ReloadData Then
                                            If Not FillEventList() Then Success = False
                                        End If
                                    End Try
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Success = False
            ' Same fallback as in cmdAdd_Click. A rollback is attempted, and Finally shows the
            ' generic message unless VerifyData already spoke.
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            If (Not Success) And (Not MsgShown) Then
                MsgBox("Errors occurred while updating the event.", vbOKOnly Or vbExclamation, "Data Error")
            End If
        End Try
    End Sub


    '==============================================================================
    Private Sub dg1_CellMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dg1.CellMouseDoubleClick
        Try
            ' A double click repeats the selection handling, which reloads the editor from the row
            ' even when the selection itself did not change.
            If Not m_IgnoreClicks Then
                SetButtonStates(ForSelectChange:=True)
                SetupForSelectedEvent()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub dg1_KeyDown(sender As Object, e As KeyEventArgs) Handles dg1.KeyDown
        Try
            ' Deletion is driven through the database here because AllowUserToDeleteRows is off.
            ' NoneWarning False keeps the Delete key silent when no rows are selected.
            If e.KeyCode = Keys.Delete Then DeleteSelectedEvents(NoneWarning:=False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub dg1_MouseUp(sender As Object, e As MouseEventArgs) Handles dg1.MouseUp
        Try
            'Clear selection if empty space below the rows is clicked
            If e.Button = MouseButtons.Left Then
                ' HitTest type None means the point is on no cell or header, such as the blank
                ' area under the last row. Clearing the selection there resets the editor through
                ' SelectionChanged.
                If dg1.HitTest(e.X, e.Y).Type = DataGridViewHitTestType.None Then
                    dg1.ClearSelection()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub dg1_SelectionChanged(sender As Object, e As EventArgs) Handles dg1.SelectionChanged
        Try
            ' When active, this only toggles Update (ForSelectChange True). SetupForSelectedEvent
            ' then loads the single selected row into the editor, or resets the editor to
            ' defaults.
            If Not m_IgnoreClicks Then
                SetButtonStates(ForSelectChange:=True)
                SetupForSelectedEvent()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Sub DeleteRelayEvents(RelayNum As Integer)
        Dim ErrMsg As String = ""       'Used with transactions
        Dim Success, MsgShown, DataAltered As Boolean
        Dim ans As MsgBoxResult

        Try
            ' RelayNum is the 0-based value from cboDeleteType. Negative values skip everything
            ' without a message. The prompt shows RelayNum + 1, so index 2 reads "Relay 3".
            Success = True

            'Proceed if a valid relay number is being passed
            If RelayNum >= 0 Then

                'Have a  confirmation
                ans = MsgBox($"All Relay {RelayNum + 1} events will be deleted.  Do you want to continue?",
                             vbYesNo Or vbCritical Or vbQuestion Or vbDefaultButton2, "Delete Relay Events")
                If ans = MsgBoxResult.Yes Then
                    MsgShown = True
                    Me.Cursor = Cursors.WaitCursor

                    'Delete all records
                    If Not dbAccess.Transaction_Begin(ErrMsg) Then
                        Success = False
                    Else
                        If Success Then
                            ' Removes every event of that relay for this device. DataAltered comes
                            ' back False when the relay had none.
                            If Not dbAccess.RelaySchedule_DeleteRelay(m_MacNum, RelayNum, DataAltered) Then Success = False
                        End If

                        If Success Then
                            If DataAltered AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Success = False
                        End If

                        'Commit or rollback -- DO NOT ROLLBACK AFTER COMMIT
                        If Not Success Then
                            dbAccess.Transaction_Rollback()
                        ElseIf Not dbAccess.Transaction_Commit() Then
                            Success = False

                        Else
                            ' The delete type is reset after any successful commit, even when
                            ' nothing was deleted. The grid is reloaded only when rows were
                            ' actually removed.
                            RestoreDeleteType(AlwaysRestore:=True)

                            If DataAltered Then
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                If Not FillEventList() Then Success = False 'Fills list -- clears selection
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            If MsgShown And Not Success Then
                MsgBox("Errors occurred while deleting the events.", vbOKOnly Or vbExclamation, "Data Error")
            End If
        End Try
    End Sub


    '==============================================================================
    ' NoneWarning controls a message for when no events are selected
    '==============================================================================
    Private Sub DeleteSelectedEvents(NoneWarning As Boolean)
        Dim ErrMsg As String = ""           'Used with transactions
        Dim Success, MsgShown, DataAltered, RowDeleted As Boolean
        Dim RowCount, RelayNum As Integer
        Dim DeleteRow As DataGridViewRow
        Dim DeleteRows As List(Of DataGridViewRow)
        Dim MsgText, MsgTitle As String

        Try
            Success = True
            ' The count decides three things: the early exit, whether the confirmation is worded
            ' singular or plural, and, through NoneWarning, whether the "Selection Required" hint
            ' is shown.
            RowCount = dg1.SelectedRows.Count

            'Verify data precursors
            If RowCount = 0 Then
                If NoneWarning Then
                    MsgText = "Click on individual events to select them for deletion."
                    MsgBox(MsgText, vbOKOnly Or vbExclamation, "Selection Required")
                End If
                Exit Sub
            End If

            'Confirmation
            If RowCount = 1 Then
                MsgText = "The selected event will be deleted.  Do you want to continue?"
                MsgTitle = "Delete Selected Event"
            Else
                MsgText = "All selected events will be deleted.  Do you want to continue?"
                MsgTitle = "Delete Selected Events"
            End If

            If MsgBox(MsgText, vbYesNo Or vbCritical Or vbQuestion, MsgTitle) = MsgBoxResult.Yes Then
                MsgShown = True
                Me.Cursor = Cursors.WaitCursor

                If Not dbAccess.Transaction_Begin(ErrMsg) Then
                    Success = False
                Else
                    'Delete the data -- SetUpdateRequired only needs to be tripped once
                    DeleteRows = New List(Of DataGridViewRow)
                    ' Selected rows are collected in DeleteRows rather than removed here. Removing
                    ' them from dg1.Rows while enumerating would alter the collection being looped
                    ' over, and they must stay until the commit succeeds.
                    For Each DeleteRow In dg1.Rows
                        If DeleteRow.Selected Then
                            ' The row tag holds the event ID that SetRowValues stored. It is
                            ' passed with the MAC to RelaySchedule_Delete as the key of the record
                            ' to remove.
                            RelayNum = CInt(DeleteRow.Tag)
                            ' The first failure stops the loop. The rollback below then undoes the
                            ' deletes already made in this batch.
                            If Not dbAccess.RelaySchedule_Delete(m_MacNum, RelayNum, RowDeleted) Then
                                Success = False
                                Exit For
                            Else
                                DeleteRows.Add(DeleteRow)
                                ' DataAltered becomes True once any row was really deleted. The
                                ' Boxes flag is then written once for the whole batch, not once
                                ' per row.
                                If RowDeleted Then DataAltered = True
                            End If
                        End If
                    Next

                    If Success Then
                        If DataAltered AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Success = False
                    End If

                    If Not Success Then
                        dbAccess.Transaction_Rollback()
                    ElseIf Not dbAccess.Transaction_Commit() Then
                        Success = False
                    ElseIf DataAltered Then
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        Try
                            m_IgnoreClicks = True

                            For Each DeleteRow In DeleteRows
                                ' Grid rows are removed only after the commit, so the grid never
                                ' drops rows that are still in the database.
                                dg1.Rows.Remove(DeleteRow)
                            Next

                            SetNumEventsLabel()
                            SetButtonStates(ForSelectChange:=False)
                            ' Because the selection is gone, the editor is reset to its default
                            ' values.
                            SetupForSelectedEvent()

                        Catch ex As Exception
                            ' If patching the grid throws, the list is rebuilt from the database
                            ' instead.
                            If Not FillEventList() Then Success = False
                        Finally
                            ' Restored in Finally so the delete type returns to "Selected Events"
                            ' whether the removal went smoothly or needed a reload.
                            RestoreDeleteType(AlwaysRestore:=True)
                            m_IgnoreClicks = False
                        End Try
                    End If
                End If
            End If

        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

            If MsgShown And Not Success Then
                MsgText = "Errors occurred while deleting the events."
                MsgBox(MsgText, vbOKOnly Or vbExclamation, "Data Error")
            End If
        End Try
    End Sub


    '==============================================================================
    Private Function FillDeleteType(NumRelays As Integer) As Boolean
        Dim RelayNum As Integer

        Try
            ' Returns False only if populating the combo throws. EndUpdate runs in either case.
            FillDeleteType = True

            cboDeleteType.BeginUpdate()
            cboDeleteType.Items.Clear()

            'Insert the option to delete selected events
            cboDeleteType.Items.Add(New clsItemForList(DELETE_SELECTED, "Selected Events"))
            ' Preselected before the relay entries are added, so "Selected Events" is the default
            ' delete type after every reload.
            cboDeleteType.SelectedIndex = 0  'Preselect the first entry

            'Load the configured relays
            If NumRelays > 0 Then
                ' For example, NumRelays = 3 produces the item values -1, 0, 1 and 2, with the
                ' labels "Selected Events" and "Relay 1 Events" through "Relay 3 Events".
                For RelayNum = 1 To NumRelays
                    cboDeleteType.Items.Add(New clsItemForList(RelayNum - 1, $"Relay {RelayNum} Events"))
                Next
            End If

        Catch ex As Exception
            FillDeleteType = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboDeleteType.EndUpdate()
        End Try
    End Function


    '==============================================================================
    Private Function FillEventList() As Boolean
        Dim SchedEvents As List(Of dbRelaySchedule) = Nothing 'List of schedule events
        Dim Success As Boolean
        Dim StartState As Boolean

        Try
            Success = True
            ' The caller's flag is saved so that calls from cmdAdd_Click or cmdUpdate_Click, which
            ' already raised it, still see it raised on return. Load and the checkbox handler see
            ' it lowered.
            StartState = m_IgnoreClicks
            m_IgnoreClicks = True

            ' Layout is suspended while rows are cleared and re-added, so the grid does not redraw
            ' once per row.
            dg1.SuspendLayout()
            dg1.Rows.Clear()

            '---------- Load the events ----------
            If Not dbAccess.RelaySchedule_GetAll(MacNum, SchedEvents) Then
                ' On a read failure the grid stays empty, but the Finally block still resets the
                ' label, buttons and editor.
                Success = False
            Else
                Dim RowList As New List(Of DataGridViewRow)()
                ' Rows are built detached and added in one AddRange call instead of being added to
                ' the grid one by one.
                For Each AnEvent As dbRelaySchedule In SchedEvents
                    'Configure the row display
                    Dim NewRow As New DataGridViewRow()
                    NewRow.CreateCells(dg1)

                    If SetRowValues(NewRow, AnEvent) Then
                        RowList.Add(NewRow)
                    Else
                        ' A row that fails to fill is skipped while the rest still load. Success
                        ' is then False so the caller can report it.
                        Success = False
                    End If
                Next

                'Create the list in the grid
                If RowList.Count > 0 Then
                    Dim NewRows() As DataGridViewRow = RowList.ToArray
                    dg1.Rows.AddRange(NewRows)
                End If
            End If

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The Finally block always runs this reset, even after a failure, so the label,
            ' buttons and editor match whatever rows did load.
            dg1.ResumeLayout()

            'Clear selection and init the buttons and label
            dg1.ClearSelection()
            SetNumEventsLabel()
            ' False performs the full refresh of Add, delete, Transfer and Enable/Disable, not
            ' only Update.
            SetButtonStates(False)
            SetupForSelectedEvent() 'Clear the info controls
            m_IgnoreClicks = StartState
        End Try

        Return Success
    End Function


    '==============================================================================
    Private Function FillRelayControls(NumRelays As Integer, RelayStyle As DeviceEnums.RelayStyles) As Boolean
        Dim RelayNum As Integer
        Dim RelayDescription As String
        Dim TempRelay As dbRelay
        Dim RelayDict As Dictionary(Of Integer, dbRelay) = Nothing

        Try
            ' Returns False if the relay read fails or anything throws. Items are still added for
            ' each relay number either way.
            FillRelayControls = True

            cboRelay.BeginUpdate()
            cboRelay.Items.Clear()

            ' Reset on every call so a function found in an earlier load cannot outlive a reload
            ' that finds no scheduleable relay.
            m_ScheduleFunction = NO_SCHEDULE_FUNCTION

            'Sanity guard if data reloads
            If m_ScheduleRelays Is Nothing Then
                ' The sets are cleared rather than replaced when they already exist. SetRowValues
                ' always reads the current instances.
                m_ScheduleRelays = New HashSet(Of Integer)
            Else
                m_ScheduleRelays.Clear()
            End If

            If m_EnabledRelays Is Nothing Then
                m_EnabledRelays = New HashSet(Of Integer)
            Else
                m_EnabledRelays.Clear()
            End If

            'Load the configured relays
            If NumRelays > 0 Then
                'Pull the info in bulk and match it to the loaded relay COUNT
                If Not dbAccess.Relays_GetAll(RelayDict, m_MacNum) Then FillRelayControls = False

                'Refresh the scheduleable relays
                For RelayNum = 1 To NumRelays
                    'No relay object match -- set a generic label
                    TempRelay = Nothing
                    ' This default label covers relays missing from the dictionary and relays
                    ' whose function is not scheduleable for this relay style.
                    RelayDescription = $"( {NON_SCHEDULE_TEXT} )"

                    'Check if the relay is scheduleable
                    If (RelayDict IsNot Nothing) AndAlso
                       (RelayDict.TryGetValue(RelayNum - 1, TempRelay)) AndAlso
                       (DeviceInfo.IsScheduleRelay(RelayStyle, TempRelay.RelayFunction)) Then
                        'Set the function for all scheduleable relays -- used to enable/disable
                        m_ScheduleFunction = TempRelay.RelayFunction
                        ' Relays are keyed 0-based, so display number RelayNum maps to RelayNum -
                        ' 1. m_ScheduleFunction is overwritten on each match and ends holding the
                        ' function of the last scheduleable relay in the loop.
                        m_ScheduleRelays.Add(RelayNum - 1)
                        If TempRelay.ScheduleEnable Then m_EnabledRelays.Add(RelayNum - 1)

                        'Retrieve the active relay's description
                        If String.IsNullOrWhiteSpace(TempRelay.Description) Then
                            ' A blank description clears the text entirely, so the label below
                            ' becomes the bare relay number.
                            RelayDescription = String.Empty
                        Else
                            RelayDescription = $"( {TempRelay.Description} )"
                        End If
                    End If

                    'Build the list string
                    If String.IsNullOrWhiteSpace(RelayDescription) Then
                        RelayDescription = CStr(RelayNum)
                    Else
                        ' For relay 3, this gives "3 - ( Bell )" when the description is "Bell",
                        ' "3" when the description is blank, or "3 - ( Non-Schedule Relay )" when
                        ' the relay is not scheduleable.
                        RelayDescription = $"{RelayNum} - {RelayDescription}"
                    End If

                    ' Item values are 0-based. GetControlValues and SelectComboByValue rely on
                    ' them matching dbRelaySchedule.RelayNum.
                    cboRelay.Items.Add(New clsItemForList(RelayNum - 1, RelayDescription))
                Next
            End If

        Catch ex As Exception
            FillRelayControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboRelay.EndUpdate()
            ' The first relay is selected even after an error, so the editor always starts with a
            ' relay chosen when any exist.
            If cboRelay.Items.Count > 0 Then cboRelay.SelectedIndex = 0
        End Try
    End Function


    '==============================================================================
    Private Function GetDurationString(Duration As Integer) As String
        Dim DurHour, DurMin, DurSec As Integer
        Dim DurHStr, DurMStr, DurSStr, Result As String
        Result = ""

        Try
            ' A zero or negative duration leaves all three parts at 0, giving "00:00:00".
            If (Duration > 0) Then
                ' Worked example: 3725 seconds gives TotMin = 125, DurHour = 1, DurMin = 2 and
                ' DurSec = 5, so the result is "01:02:05". The 86400 maximum set in InitControls
                ' shows as "24:00:00".
                Dim TotMin As Integer = Duration Mod 3600   'Minutes + seconds
                DurHour = Duration \ 3600                   'Total hour difference
                DurMin = TotMin \ 60
                DurSec = TotMin Mod 60
            End If

            ' D2 pads each part to two digits. This fixed width also lets the chSort text compare
            ' correctly as a string.
            DurHStr = DurHour.ToString("D2")
            DurMStr = DurMin.ToString("D2")
            DurSStr = DurSec.ToString("D2")
            Result = $"{DurHStr}:{DurMStr}:{DurSStr}"

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result
    End Function


    '==============================================================================
    Private Function GetControlValues() As dbRelaySchedule
        Dim Rec As dbRelaySchedule

        Try
            Rec = New dbRelaySchedule(True)

            Rec.MacNum = m_MacNum
            ' The start time is always stored in 24-hour HH:mm:ss form, whatever format the picker
            ' displays. The escaped colons stay literal instead of taking the culture's time
            ' separator.
            Rec.StartTime = String.Format("{0:HH\:mm\:ss}", dtpStartTime.Value)
            ' Duration is copied only when positive. Otherwise the record keeps the value the
            ' constructor gave it, and VerifyData decides whether that is acceptable.
            If dpDuration.Duration > 0 Then Rec.Duration = dpDuration.Duration
            ' With no relay selected, RelayNum keeps its constructor value. VerifyData rejects the
            ' record if that value is negative.
            If cboRelay.SelectedItem IsNot Nothing Then Rec.RelayNum = DirectCast(cboRelay.SelectedItem, clsItemForList).ItemVal
            ' The comment is trimmed before storage. The grid and the duplicate check therefore
            ' see the trimmed text.
            Rec.Comment = Trim(txtComment.Text)

        Catch ex As Exception
            ' Returning Nothing leads VerifyData to report "An error occurred building the event."
            ' cmdUpdate_Click treats Nothing as a plain failure.
            Rec = Nothing
            Trace.WriteLine(ex.ToString)
        End Try

        Return Rec
    End Function


    '==============================================================================
    Private Function GetRowValues(dgRow As DataGridViewRow) As dbRelaySchedule
        Dim Rec As dbRelaySchedule = Nothing

        Try
            If dgRow IsNot Nothing Then
                ' The record is rebuilt from tags written by SetRowValues: the raw 24-hour start
                ' time, the 0-based relay and the duration in seconds. Only the comment is taken
                ' from the displayed value.
                Rec = New dbRelaySchedule
                Rec.MacNum = m_MacNum
                Rec.EventID = CInt(dgRow.Tag)
                Rec.StartTime = CStr(dgRow.Cells(chStartTime.Index).Tag)
                Rec.RelayNum = CInt(dgRow.Cells(chRelay.Index).Tag)
                Rec.Duration = CInt(dgRow.Cells(chDuration.Index).Tag)
                Rec.Comment = CStr(dgRow.Cells(chComment.Index).Value)
            End If

        Catch ex As Exception
            Rec = Nothing
            Trace.WriteLine(ex.ToString)
        End Try

        Return Rec
    End Function


    '==============================================================================
    Private Function GetTime12Hour(TimeStr24 As String) As String
        Dim Result As DateTime
        Dim Str12 As String = String.Empty

        Try
            ' Returns an empty string when the text is not a valid HH:mm:ss time. SetRowValues
            ' then keeps the 24-hour text.
            If TryParse24HourTime(TimeStr24, Result) Then
                ' For example, "13:05:00" becomes "01:05:00 PM" under a culture that uses AM/PM
                ' designators.
                Str12 = String.Format("{0:hh\:mm\:ss tt}", Result)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Str12
    End Function


    '==============================================================================
    Private Function InitControls() As Boolean

        Try
            'Remember to set the GUI fonts with the designer!

            'Disabled event styling -- set the background color manually for now
            m_DisabledStyle = New DataGridViewCellStyle(dg1.DefaultCellStyle)
            ' Only the colours differ from the grid default, so disabled rows keep the font and
            ' alignment of normal rows.
            m_DisabledStyle.ForeColor = DISABLED_FORECOLOR
            m_DisabledStyle.BackColor = DISABLED_BACKCOLOR

            ' Limits the comment to 30 characters at entry time. Nothing checks the length again
            ' before saving.
            txtComment.MaxLength = 30
            dpDuration.MinValue = 0
            ' 86400 seconds is 24 hours, the longest duration the picker allows.
            dpDuration.MaxValue = 86400
            dpDuration.Duration = 0
            ' Midnight of the current day, the same default SetupForSelectedEvent uses when no
            ' event is selected.
            dtpStartTime.Value = DateTime.Now.Date

            dg1.AutoGenerateColumns = False
            dg1.AllowUserToResizeRows = False
            dg1.AllowUserToAddRows = False
            dg1.AllowUserToDeleteRows = False
            dg1.MultiSelect = True
            dg1.RowHeadersVisible = False
            dg1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dg1.EnableHeadersVisualStyles = False 'Ensures column header backgrounds don't change on resort

            ' Header selection colours equal the normal header colours, so a selected column
            ' header does not appear highlighted.
            dg1.ColumnHeadersDefaultCellStyle.SelectionBackColor = dg1.ColumnHeadersDefaultCellStyle.BackColor
            dg1.ColumnHeadersDefaultCellStyle.SelectionForeColor = dg1.ColumnHeadersDefaultCellStyle.ForeColor
            dg1.ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 1, 0, 1)

            InitControls = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            InitControls = False
        End Try
    End Function


    '==============================================================================
    Private Function InitializeTimeFormats() As Boolean

        Try
            ' Falls back to REG_DEF_RELAY_SCHEDULE_24 when the registry holds no saved choice.
            m_Show24 = GetBoolFromReg(REG_KEY_RELAY_SCHEDULE_24, REG_DEF_RELAY_SCHEDULE_24)
            ' This raises CheckedChanged, but during Load m_IgnoreClicks is set, so the value is
            ' not written back to the registry.
            chk24Hour.Checked = m_Show24
            SetTimeFormats()
            InitializeTimeFormats = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            InitializeTimeFormats = False
        End Try
    End Function


    '==============================================================================
    Public Function LoadData(InitDevice As Boolean) As Boolean
        Dim DeviceType, NumRelays As Integer
        Dim RelayStyle As DeviceEnums.RelayStyles
        Dim MyFeats As FeatureSet = Nothing
        Dim BoxRec As dbBox = Nothing

        Try
            ' Returns False when any step fails, but continues through the later steps so the form
            ' is populated as far as possible.
            LoadData = True

            If InitDevice Then
                'Retrieve the maximum number of events the device supports
                m_MaxEvents = 100           'Preset a factory default value
                ' Relay style 0 is used if the device record cannot be read.
                RelayStyle = CType(0, DeviceEnums.RelayStyles)

                ' If the device record is missing, NumRelays stays 0. The delete-type combo then
                ' holds only "Selected Events", and the relay combo is empty.
                If Not dbAccess.Boxes_GetItem(BoxRec, m_MacNum) Then
                    LoadData = False
                Else
                    DeviceType = BoxRec.DevType
                    NumRelays = BoxRec.Relays
                    ' Relay style comes from the per-device-type table DEVINFO. It decides which
                    ' relay functions DeviceInfo.IsScheduleRelay accepts.
                    RelayStyle = DEVINFO(DeviceType).RelayStyle

                    'Read all events in database if the feature is present
                    Dim MyFeatures As List(Of DeviceEnums.FeatureTypes) = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.RelaySchedule)

                    If Not dbAccess.Features_GetDeviceSet(MyFeats, m_MacNum, MyFeatures, False) Then
                        LoadData = False
                    Else
                        'Set control values
                        If (MyFeats IsNot Nothing) AndAlso (MyFeats.Supports(DeviceEnums.FeatureTypes.RelaySched_Events)) Then
                            ' FeatData becomes the new event limit. Without the feature, the
                            ' factory value of 100 set above remains.
                            m_MaxEvents = MyFeats.Item(DeviceEnums.FeatureTypes.RelaySched_Events).FeatData
                        End If
                    End If
                End If

                'Initialize GUI items
                If Not FillDeleteType(NumRelays) Then LoadData = False
                ' These combos are refreshed only when InitDevice is True. FillRelayControls must
                ' run before FillEventList, because SetRowValues styles rows from the relay sets
                ' it rebuilds.
                If Not FillRelayControls(NumRelays, RelayStyle) Then LoadData = False 'Populate the list of configured relays
            End If

            'Fill the event list
            If Not FillEventList() Then LoadData = False

        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function


    '==============================================================================
    Private Sub RestoreDeleteType(AlwaysRestore As Boolean)
        Try
            'Reset the delete type if the list is empty and another relay type was selectected
            If (AlwaysRestore Or (dg1.RowCount = 0)) AndAlso (cboDeleteType.Items.Count > 0) Then
                ' With AlwaysRestore False, the combo is reset only once the grid is empty. That
                ' way a relay choice left pointing at an empty list returns to "Selected Events".
                cboDeleteType.SelectedIndex = 0
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean

        'Nothing to save between devices dynamically -- all IDs linked to commands
        'Return true to avoid the "errors on save" message
        MsgShown = False
        ' Always reports success with no message, since every edit on this form is committed when
        ' it is made.
        Return True
    End Function


    '==============================================================================
    Private Function SetButtonStates(ForSelectChange As Boolean) As Boolean

        Try
            SetButtonStates = True

            Dim EventCount As Integer = dg1.RowCount
            ' Update needs a non-empty grid and exactly one selected row, matching the guard in
            ' cmdUpdate_Click.
            If (EventCount > 0) And (dg1.SelectedRows.Count = 1) Then
                cmdUpdate.Enabled = True
            Else
                cmdUpdate.Enabled = False
            End If

            ' A selection change does not alter the event count, so with ForSelectChange True only
            ' Update is re-evaluated.
            If Not ForSelectChange Then
                ' A limit of 0 read from the device feature keeps Add disabled even when the grid
                ' is empty.
                If (m_MaxEvents > 0) And (EventCount < m_MaxEvents) Then
                    cmdAdd.Enabled = True
                Else
                    cmdAdd.Enabled = False
                End If

                If EventCount > 0 Then
                    cmdDelete.Enabled = True
                    cmdDeleteAll.Enabled = True
                    cboDeleteType.Enabled = True
                    cmdTransfer.Enabled = True

                    'Enable/disable based on existence of enabled/disabled relays
                    If (m_ScheduleRelays IsNot Nothing) AndAlso (m_ScheduleRelays.Count > 0) AndAlso (m_ScheduleFunction <> NO_SCHEDULE_FUNCTION) Then
                        cmdEnable.Enabled = True
                        cmdDisable.Enabled = True
                    Else
                        cmdEnable.Enabled = False
                        cmdDisable.Enabled = False
                    End If
                Else
                    cmdDelete.Enabled = False
                    cmdDeleteAll.Enabled = False
                    cboDeleteType.Enabled = False
                    cmdTransfer.Enabled = False
                    cmdEnable.Enabled = False
                    cmdDisable.Enabled = False
                End If
            End If

        Catch ex As Exception
            SetButtonStates = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function


    '==============================================================================
    Private Sub SetNumEventsLabel()

        Try
            ' For example, "12 Events, 100 Max". The count shown is the grid row count, not a
            ' database count.
            lblNumEvents.Text = $"{dg1.RowCount} Events, {m_MaxEvents} Max"

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Function SetRowValues(dgRow As DataGridViewRow, Rec As dbRelaySchedule) As Boolean
        Dim Time12Str, Time24Str As String
        Dim RowReadOnly As Boolean
        Dim ErrString As String = Nothing

        Try
            ' Returns False when either argument is Nothing or a cell assignment throws. Callers
            ' then skip the row or reload the list.
            SetRowValues = True

            If (dgRow Is Nothing) Or (Rec Is Nothing) Then
                SetRowValues = False
            Else
                '---------- Indicate if any cell in the row should be read only ----------
                If (m_ScheduleRelays IsNot Nothing) AndAlso (Not m_ScheduleRelays.Contains(Rec.RelayNum)) Then
                    ErrString = NON_SCHEDULE_TEXT
                End If

                If (m_EnabledRelays IsNot Nothing) AndAlso (m_EnabledRelays.Contains(Rec.RelayNum)) Then RowReadOnly = True

                ' Rows for relays with schedule enable set use the grid default style. Rows for
                ' every other relay, including non-scheduleable ones, are greyed with
                ' m_DisabledStyle, or fall back to the default if that style does not exist.
                If (RowReadOnly) Or (m_DisabledStyle Is Nothing) Then
                    dgRow.DefaultCellStyle = dg1.DefaultCellStyle
                Else
                    dgRow.DefaultCellStyle = m_DisabledStyle
                End If

                '---------- Set the start time and sorting text based on the 12/24-Hour display setting ----------
                Time24Str = Rec.StartTime

                ' 12-hour text replaces the stored time only when the conversion succeeds. A
                ' malformed stored time is shown as it is.
                If Not m_Show24 Then
                    Time12Str = GetTime12Hour(Time24Str)
                    If Not String.IsNullOrWhiteSpace(Time12Str) Then Time24Str = Time12Str
                End If

                '---------- Write the data to the row ----------
                dgRow.Tag = Rec.EventID     'The keeping the row dimentionally constant, store the DB-ID in the row tag
                dgRow.Cells(chStartTime.Index).Value = Time24Str
                ' Tags keep the raw stored values so GetRowValues can rebuild the record no matter
                ' how the cells are displayed.
                dgRow.Cells(chStartTime.Index).Tag = Rec.StartTime
                ' The relay is displayed 1-based and tagged 0-based, so relay index 0 shows as 1.
                dgRow.Cells(chRelay.Index).Value = Rec.RelayNum + 1
                dgRow.Cells(chRelay.Index).Tag = Rec.RelayNum
                ' A non-empty ErrorText lets the grid flag the relay cell with its error icon and
                ' tooltip. Nothing clears it for scheduleable relays.
                dgRow.Cells(chRelay.Index).ErrorText = ErrString

                Dim DurationString As String = GetDurationString(Rec.Duration)
                dgRow.Cells(chDuration.Index).Value = DurationString
                dgRow.Cells(chDuration.Index).Tag = Rec.Duration
                dgRow.Cells(chComment.Index).Value = Rec.Comment

                '---------- Hidden sort column ----------
                Dim SortCell As String
                Dim RelayCell As String = Rec.RelayNum.ToString("D2")
                ' For example, start "07:30:00", relay index 3 and 600 seconds give
                ' "07:30:00;03;00:10:00". Because the time is always 24-hour and the relay is
                ' zero-padded, string order matches chronological order, and relay 10 sorts after
                ' relay 9.
                SortCell = $"{Rec.StartTime};{RelayCell};{DurationString}"
                dgRow.Cells(chSort.Index).Value = SortCell
            End If

        Catch ex As Exception
            SetRowValues = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function


    '==============================================================================
    Private Sub SetTimeFormats()

        Try
            If m_Show24 Then
                ' The picker format follows m_Show24. GetControlValues still stores the value in
                ' 24-hour form.
                dtpStartTime.CustomFormat = "HH:mm:ss"
            Else
                dtpStartTime.CustomFormat = "hh:mm:ss tt"
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    '==============================================================================
    Private Function SetupForSelectedEvent() As Boolean
        Dim Time24 As DateTime
        Dim clickRow As DataGridViewRow
        Dim Rec As dbRelaySchedule = Nothing

        Try
            SetupForSelectedEvent = True

            'Click an individual (only) selected row to obtain its info and plug it into the controls
            If dg1.SelectedRows.Count = 1 Then
                clickRow = dg1.SelectedRows.Item(0)
                Rec = GetRowValues(clickRow)
            End If

            ' Defaults are midnight today, zero duration, an empty comment and the first relay.
            ' This is the state after every FillEventList call.
            If Rec Is Nothing Then
                dtpStartTime.Value = DateTime.Now.Date
                dpDuration.Duration = 0
                txtComment.Text = String.Empty

                'Set a sensible default
                If cboRelay.Items.Count > 0 Then cboRelay.SelectedIndex = 0
            Else
                ' A stored time that does not parse leaves the picker at midnight today, so
                ' opening the row does not throw.
                If TryParse24HourTime(Rec.StartTime, Time24) Then
                    dtpStartTime.Value = Time24
                Else
                    dtpStartTime.Value = DateTime.Now.Date
                End If

                ' If no relay item carries the stored number, the combo is cleared. An update then
                ' keeps GetControlValues' constructor value for RelayNum.
                If Not SelectComboByValue(cboRelay, Rec.RelayNum) Then cboRelay.SelectedIndex = -1
                dpDuration.Duration = Rec.Duration
                txtComment.Text = Rec.Comment
            End If

        Catch ex As Exception
            SetupForSelectedEvent = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function


    '==============================================================================
    Private Function ToggleEnableState(IsEnabled As Boolean) As Boolean
        Dim ErrMsg As String = ""       'Used with transactions
        Dim DataAltered As Boolean

        Try
            ToggleEnableState = True
            ' Returns False if the transaction cannot start, the database update fails, the commit
            ' fails or the reload fails.
            Me.Cursor = Cursors.WaitCursor

            'Update the database if applicable
            If Not dbAccess.Transaction_Begin(ErrMsg) Then
                ToggleEnableState = False
            Else
                If ToggleEnableState Then
                    ' Sends m_ScheduleFunction and the requested state for this device.
                    ' DataAltered reports whether any relay record changed.
                    If Not dbAccess.Relays_SetScheduleEnable(m_MacNum, m_ScheduleFunction, IsEnabled, DataAltered) Then
                        ToggleEnableState = False
                    End If
                End If

                If ToggleEnableState Then
                    If DataAltered AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then ToggleEnableState = False
                End If

                'Commit or rollback -- DO NOT ROLLBACK AFTER COMMIT
                If Not ToggleEnableState Then
                    dbAccess.Transaction_Rollback()
                ElseIf Not dbAccess.Transaction_Commit() Then
                    ToggleEnableState = False
                Else
                    If DataAltered Then
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        ' A full reload with InitDevice True re-reads relay records into
                        ' m_EnabledRelays, so row greying matches the new state.
                        If Not LoadData(InitDevice:=True) Then ToggleEnableState = False 'Sets enables, recreates list
                    End If
                End If
            End If

        Catch ex As Exception
            ToggleEnableState = False
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function


    '==============================================================================
    Private Function TryParse24HourTime(TimeStr24 As String, ByRef ResultValue As DateTime) As Boolean
        Dim Hour, Min, Sec As Integer
        Dim tempVal As DateTime

        Try
            ' The result stays DateTime.MinValue on every failure path, and the function's default
            ' return value is False.
            ResultValue = DateTime.MinValue

            If String.IsNullOrWhiteSpace(TimeStr24) Then Exit Function
            ' The whole string must be exactly two digits, colon, two digits, colon, two digits.
            ' So "7:30:00" and "07:30" fail before any conversion.
            If Not New Regex("\A\d{2}\:\d{2}\:\d{2}\z").Match(TimeStr24).Success Then Exit Function

            Dim TimeStrs() As String = Split(TimeStr24, ":")
            If TimeStrs.Length = 3 Then
                Hour = CInt(TimeStrs(0))
                Min = CInt(TimeStrs(1))
                Sec = CInt(TimeStrs(2))
                ' The time is placed on today's date, which is what dtpStartTime receives.
                tempVal = DateTime.Now

                ' Values such as "25:00:00" pass the pattern but make the DateTime constructor
                ' throw. The Catch block then leaves the result False.
                ResultValue = New DateTime(tempVal.Year, tempVal.Month, tempVal.Day, Hour, Min, Sec)
                TryParse24HourTime = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function


    '==============================================================================
    Private Function VerifyData(Rec As dbRelaySchedule, IgnoreDuplicates As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim ErrString As String = ""

        Try
            ' MsgShown is reset on entry, so a value left by an earlier call cannot suppress this
            ' call's message.
            MsgShown = False

            ' Checks run in order and stop at the first failure. For example, a record with a
            ' blank time and zero duration reports only the start time.
            If (Rec Is Nothing) Then
                ErrString = "An error occurred building the event."
            ElseIf String.IsNullOrWhiteSpace(Rec.StartTime) Then
                ErrString = "A valid Start Time must be entered."
            ElseIf (Rec.Duration <= 0) Then
                ErrString = "A valid Duration must be entered."
            ElseIf (Rec.RelayNum < 0) Then
                ErrString = "A valid Relay must be selected."
            End If

            'No errors identified by explicit checks -- verify that the time block isn't a duplicate if requested
            If String.IsNullOrWhiteSpace(ErrString) And (Not MsgShown) AndAlso
               (Not IgnoreDuplicates) AndAlso (dbAccess.RelaySchedule_EventExists(Rec)) Then
                ' The duplicate check queries the database only when every explicit check passed
                ' and IgnoreDuplicates is False.
                ErrString = "An event with these settings already exists."
            End If

            'Consolodate and display messages
            If String.IsNullOrWhiteSpace(ErrString) And (Not MsgShown) Then
                ' This is the only path that returns True. Every error, including an exception,
                ' leaves the default False.
                VerifyData = True
            ElseIf (ErrString.Length > 0) And (Not MsgShown) Then
                MsgShown = True
                ' The cursor is reset before the message box, because callers set the wait cursor
                ' before verifying.
                Me.Cursor = Cursors.Default
                MsgBox(ErrString, vbOKOnly Or vbExclamation, "Invalid Data")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
End Class
