' Lets the user assign a numeric endpoint to each loaded LSS device and writes the changes back to
' the database. Load reads the stored endpoints into m_CurrentVals, lists the matching devices in
' dg1 and highlights rows whose endpoint is zero or shared. While the user edits, the key filter,
' the cell validator and the CellEnter redirect keep input in the endpoint column and limit it to
' positive digit strings. On OK, GetValuesForUpdate checks every row and collects only changed
' values. SaveData then commits each changed device in its own transaction and folds each commit
' back into m_CurrentVals.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataItemsLss
Imports VoipDeviceInfo.DeviceEnums
Friend Class frmEndpointNum
    ''' <summary>
    ''' True only while the form loads; the grid event handlers check it, so filling and sorting the
    ''' grid triggers no cell redirection or validation.
    ''' </summary>
    Private m_FormLoading As Boolean
    ''' <summary>
    ''' MAC number to endpoint, as last read from or committed to the database; Nothing when the
    ''' read failed or has not yet run. GetValuesForUpdate compares against it so unchanged rows are
    ''' not saved again.
    ''' </summary>
    Private m_CurrentVals As Dictionary(Of String, Integer) = Nothing

    Private Sub frmEndpointNum_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Set before LoadData and cleared in Finally, so the grid handlers come back on even
            ' if an exception occurs.
            m_FormLoading = True

            ' Cleared so LoadData fills it fresh and a failed read leaves nothing from an earlier
            ' load.
            m_CurrentVals = Nothing

            Me.Icon = My.Resources.BoxGray
            If LoadData() Then
                colEndpoint.ReadOnly = False
                lblMsg.ForeColor = WORK_COLOR
                lblMsg.Text = "Please enter a unique endpoint number for all available devices."
            Else
                ' A read-only endpoint column also makes OK close the form without saving.
                colEndpoint.ReadOnly = True
                lblMsg.ForeColor = FAIL_COLOR
                lblMsg.Text = "Errors occurred and the endpoint numbers cannot be modified at this time."
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_FormLoading = False
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim bMsgShown As Boolean
        Dim msg As String

        Try
            If colEndpoint.ReadOnly Then
                'just close
                Me.Close()
            Else
                ' SaveData returns False either after showing its own validation message
                ' (bMsgShown True) or after a database failure; only the database failure gets the
                ' generic message here. In both cases the form stays open. Committed rows are
                ' already in m_CurrentVals, so a retry resends only the rows that still differ.
                If SaveData(bMsgShown) Then
                    'success, close
                    Me.Close()
                ElseIf Not bMsgShown Then
                    'not success, msg not shown
                    msg = "Endpoint numbers could not be saved for all the available devices."
                    MsgBox(msg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellEnter
        Try
            ' Any cell entered outside the endpoint column is redirected to the endpoint cell of
            ' the same row.
            If Not m_FormLoading Then
                If e.ColumnIndex <> colEndpoint.Index Then
                    ' Deferred with BeginInvoke so CurrentCell changes after CellEnter finishes;
                    ' changing it inside the handler would be a reentrant call.
                    dg1.BeginInvoke(New SetCurrentCellDelegate(AddressOf SetCurrentCell), e.RowIndex, colEndpoint.Index)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dg1.CellValidating
        Dim value As String
        Dim intVal As Integer

        Try
            If Not m_FormLoading Then
                'end of edit - only do for endpoint number
                If e.ColumnIndex = colEndpoint.Index Then
                    ' Rejected input is reverted with CancelEdit rather than e.Cancel, so the cell
                    ' leaves edit mode holding its previous value. For example, typing 0 or
                    ' clearing the cell restores the old number.
                    value = Trim$(e.FormattedValue)
                    If Len(value) = 0 Then
                        dg1.CancelEdit()
                    ElseIf Not AllDigits(value) Then
                        dg1.CancelEdit()
                    Else
                        ' The four-character input limit and the digit check keep this within
                        ' Integer range.
                        intVal = CInt(value)
                        If intVal = 0 Then
                            dg1.CancelEdit()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dg1.EditingControlShowing
        Dim txt As TextBox

        Try
            ' The cast fails for an editing control that is not a TextBox; the exception is only
            ' logged and no key filter is attached.
            txt = CType(e.Control, TextBox)

            'only care about keypress
            RemoveHandler txt.KeyPress, AddressOf txtEdit_Keypress
            ' The editing TextBox is reused across cells, so the handler is removed before it is
            ' added, which keeps a single subscription.
            AddHandler txt.KeyPress, AddressOf txtEdit_Keypress

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtEdit_Keypress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim addKey As Integer

        Try
            addKey = AscW(e.KeyChar)
            Allow_Digits_Only(addKey)
            ' A code of 0 after Allow_Digits_Only means the key is swallowed; an exception
            ' swallows it too.
            If addKey = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Checks every grid row and returns True with NewVals holding only the MAC-to-endpoint pairs
    ''' that differ from m_CurrentVals, or returns False with NewVals empty at the first bad row. A
    ''' blank or 0 endpoint is accepted only for a device with no stored endpoint; non-digit text
    ''' and a number repeated in another row are rejected. Example: rows A=5 (stored 5), B=7 (none
    ''' stored), C=5 give A recorded but not saved, B saved, then C duplicates 5, so the result is
    ''' False and NewVals is cleared.
    ''' </summary>
    Private Function GetValuesForUpdate(ByRef NewVals As Dictionary(Of String, Integer)) As Boolean
        Dim bRes As Boolean
        Dim lstEps As List(Of Integer)
        Dim currentKey, tmpEp As Integer
        Dim bInvalid As Boolean
        Dim row As DataGridViewRow
        Dim macNum, value As String

        Try
            bRes = True
            lstEps = New List(Of Integer)
            NewVals = New Dictionary(Of String, Integer)

            For Each row In dg1.Rows
                currentKey = 0
                bInvalid = False
                macNum = CStr(row.Cells(colMacNum.Index).Value)
                value = Trim$(CStr(row.Cells(colEndpoint.Index).Value))
                ' A missing dictionary or MAC counts as a stored endpoint of 0.
                If Not m_CurrentVals Is Nothing Then
                    If m_CurrentVals.ContainsKey(macNum) Then
                        currentKey = m_CurrentVals(macNum)
                    End If
                End If

                If Len(value) = 0 Then
                    If currentKey > 0 Then
                        bInvalid = True
                    End If
                ElseIf Not AllDigits(value) Then
                    bInvalid = True
                Else
                    'integer will never be too large (Integer is Int32, 9999 max number < Int32.MaxValue)
                    tmpEp = CInt(value)
                    If tmpEp = 0 Then
                        'value too small
                        If currentKey > 0 Then
                            bInvalid = True
                        End If
                    ElseIf lstEps.Contains(tmpEp) Then
                        'duplicate in list
                        bInvalid = True
                    Else
                        'valid
                        lstEps.Add(tmpEp)
                        ' Unchanged values were still added to lstEps, so a new value cannot reuse
                        ' another device's current endpoint.
                        If tmpEp <> currentKey Then
                            NewVals.Add(macNum, tmpEp)
                        End If
                    End If
                End If

                If bInvalid Then
                    'stop
                    bRes = False
                    Exit For
                End If
            Next

            Return bRes

        Catch ex As Exception
            bRes = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Covers both the early Exit For and the exception path, so callers never act on a
            ' partial list.
            If Not bRes Then
                'make sure return values are ok
                NewVals.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored endpoints into m_CurrentVals, then adds one grid row per loaded LSS device,
    ''' showing its stored endpoint or 0. Returns False if either database read fails or an
    ''' exception occurs. Without an exception, the grid is still sorted even when a read fails.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim deviceList As List(Of dbBox) = Nothing
        Dim lstEndpoints, lstDupes As List(Of Integer)
        Dim cs As DataGridViewCellStyle
        Dim conds As DataSupport.BoxConditions
        Dim i, row, currEp As Integer
        Dim currMac As String
        Dim row1 As DataGridViewRow
        Dim bSuccess As Boolean
        Dim ex As Exception

        Try
            bSuccess = True

            lstEndpoints = New List(Of Integer)
            lstDupes = New List(Of Integer)

            dg1.Rows.Clear()
            ' Len of an Integer gives its storage size, 4, which matches the four digits of 9999.
            colEndpoint.MaxInputLength = Len(9999)
            cs = New DataGridViewCellStyle(dg1.RowsDefaultCellStyle)
            ' cs marks rows that need attention: no endpoint yet, or an endpoint shared with
            ' another device.
            cs.ForeColor = CONF_COLOR

            If Not dbAccess.LssModuleNum_GetEndpoints(m_CurrentVals) Then
                bSuccess = False
            Else
                conds = New DataSupport.BoxConditions
                conds.UseScanState = True
                conds.ScanState = ScanStates.StateLoaded
                conds.DevCondition = DevConditionTypes.LSSDevice
                If Not dbAccess.Boxes_GetAll(deviceList, conds) Then
                    bSuccess = False
                ElseIf deviceList.Count > 0 Then
                    For row = 0 To deviceList.Count - 1
                        currEp = 0
                        currMac = deviceList(row).MacNum
                        If m_CurrentVals IsNot Nothing AndAlso m_CurrentVals.ContainsKey(currMac) Then
                            currEp = m_CurrentVals(currMac)
                        End If

                        row1 = New DataGridViewRow
                        row1.CreateCells(dg1)
                        row1.Cells(colMacNum.Index).Value = currMac
                        row1.Cells(colDevice.Index).Value = deviceList(row).ToString
                        row1.Cells(colEndpoint.Index).Value = currEp

                        If currEp = 0 Then
                            row1.DefaultCellStyle = cs
                        Else
                            ' Only the second and later rows with a value are caught here; the
                            ' first holder is restyled in the pass below.
                            If lstEndpoints.Contains(currEp) Then
                                'duplicate in the DB
                                lstDupes.Add(currEp)
                                row1.DefaultCellStyle = cs
                            Else
                                lstEndpoints.Add(currEp)
                            End If
                        End If

                        dg1.Rows.Add(row1)
                    Next

                    ' Example: endpoints 3, 8, 3 put 3 in lstDupes on the third row, and this pass
                    ' then styles both rows showing 3.
                    If lstDupes.Count > 0 Then
                        For Each row1 In dg1.Rows
                            i = CInt(row1.Cells(colEndpoint.Index).Value)
                            If lstDupes.Contains(i) Then
                                row1.DefaultCellStyle = cs
                            End If
                        Next
                    End If
                End If
            End If

            ' Sorting by endpoint puts rows showing 0 first and groups duplicates together.
            ' Clearing the current cell leaves no row selected when the form opens.
            dg1.Sort(colEndpoint, System.ComponentModel.ListSortDirection.Ascending)
            dg1.CurrentCell = Nothing
            dg1.ClearSelection()

            Return bSuccess

        Catch ex1 As Exception
            bSuccess = False
            ex = ex1
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Validates with GetValuesForUpdate, then handles each row whose MAC has a changed endpoint in
    ''' a transaction that stores the endpoint, syncs resource and dial codes and flags the box for
    ''' update. bRes is a failure flag: any failed row sets it, the loop goes on to the remaining
    ''' rows, and the function returns Not bRes, so False can follow partial success. MsgShown is
    ''' True only when the validation message was shown.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim bRes As Boolean
        Dim bSuccess As Boolean
        Dim row As DataGridViewRow
        Dim macNum As String
        Dim newEp As Integer
        Dim defStuff As dbLSSModuleNum
        Dim msg As String
        Dim newEndpoints As Dictionary(Of String, Integer) = Nothing
        Dim bDidTrans As Boolean
        Dim bDidUpdate As Boolean
        Dim lstSTPs As List(Of String) = Nothing

        Try
            MsgShown = False
            bRes = False
            ' The form is disabled with a wait cursor for the whole save; Finally restores both on
            ' every path.
            Me.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            ' Created here so the commits below can record their values even when the load read
            ' returned none.
            If m_CurrentVals Is Nothing Then m_CurrentVals = New Dictionary(Of String, Integer)

            If Not GetValuesForUpdate(newEndpoints) Then
                MsgShown = True
                bRes = True
                msg = "Please enter unique values for all endpoint numbers."
                MsgBox(msg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Endpoints")
            ElseIf Not newEndpoints Is Nothing AndAlso newEndpoints.Count > 0 Then
                For Each row In dg1.Rows
                    Try
                        bSuccess = True
                        bDidTrans = False
                        macNum = CStr(row.Cells(colMacNum.Index).Value)
                        If newEndpoints.ContainsKey(macNum) Then
                            newEp = newEndpoints(macNum)

                            defStuff = New dbLSSModuleNum
                            defStuff.MacNum = macNum
                            defStuff.EndPointNum = newEp

                            ' Each device gets its own transaction, so a failure rolls back only
                            ' that device's four steps.
                            If Not dbAccess.Transaction_Begin Then
                                bSuccess = False
                                bRes = True
                            Else
                                bDidTrans = True

                                If bSuccess Then
                                    If Not dbAccess.LssModuleNum_AddEdit(defStuff) Then
                                        bSuccess = False
                                    End If
                                End If

                                If bSuccess Then
                                    If Not dbAccess.LssModuleNum_SynchResourceCodes(macNum, bDidUpdate) Then
                                        bSuccess = False
                                    End If
                                End If

                                If bSuccess Then
                                    ' lstSTPs is filled here and later passed to the main form so
                                    ' the affected entries are flagged.
                                    If Not dbAccess.ScenarioEntrys_SynchDialCodes(macNum, lstSTPs) Then
                                        bSuccess = False
                                    End If
                                End If

                                If bSuccess Then
                                    If Not dbAccess.Boxes_SetUpdateRequired(True, macNum) Then
                                        bSuccess = False
                                    End If
                                End If

                                ' A failed step rolls back the whole device and marks the save as
                                ' failed, without stopping the loop.
                                If Not bSuccess Then
                                    dbAccess.Transaction_Rollback()
                                    bDidTrans = False
                                    bRes = True
                                Else
                                    dbAccess.Transaction_Commit()
                                    bDidTrans = False

                                    ' Recording the committed value means a retry after a later
                                    ' failure will not resend this device.
                                    If m_CurrentVals.ContainsKey(macNum) Then
                                        m_CurrentVals(macNum) = newEp
                                    Else
                                        m_CurrentVals.Add(macNum, newEp)
                                    End If

                                    ' Main form flags are set only after a commit, so they never
                                    ' refer to rolled-back data.
                                    frmMaine.DefInstance.SetUpdateRequired(True, macNum)
                                    frmMaine.DefInstance.SetListUpdateRequired(True, lstSTPs)
                                End If
                            End If
                        End If

                    Catch ex1 As Exception
                        'setup return values
                        bSuccess = False
                        bRes = True
                        ' bDidTrans is True only between a successful begin and the commit or
                        ' rollback, and that state is passed to this rollback.
                        dbAccess.Transaction_Rollback(bDidTrans)
                        Trace.WriteLine(ex1.ToString)
                    End Try
                Next
            End If

            Return Not bRes

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.Cursor = Cursors.Default
            Me.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' Runs through BeginInvoke from dg1_CellEnter; an invalid row index, such as one left after
    ''' the rows change, is only logged.
    ''' </summary>
    Private Sub SetCurrentCell(ByVal RowIndex As Integer, ByVal ColIndex As Integer)
        Try
            dg1.CurrentCell = dg1.Rows(RowIndex).Cells(ColIndex)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The signature matches SetCurrentCell so that call can be queued with BeginInvoke.
    ''' </summary>
    Private Delegate Sub SetCurrentCellDelegate(ByVal RowIndex As Integer, ByVal ColIndex As Integer)
End Class
