''' <summary>
''' Shows the stored encryption keys in a grid and lets the user switch each key's retain flag, then
''' writes back only the rows whose flag changed. LoadData fills the grid from the database, putting
''' the key ID in each row's Tag and the loaded retain value in that cell's Tag. Any cell edit sets
''' a shared changed flag, and SaveData writes nothing unless that flag is set. SaveData makes all
''' its updates inside one transaction and rolls them all back if any update fails. OK closes the
''' dialog only when SaveData succeeds, and Cancel closes it without saving.
''' </summary>
Friend Class frmEncryptEdit

    ''' <summary>
    ''' Set by any cell value change and cleared after each load.
    ''' </summary>
    Private m_InfoChanged As Boolean

    Private Sub frmEncryptEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Me.Icon = My.Resources.LockIcon

            Call LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try

            ' On failure DialogResult stays unset, so the dialog remains open for another try.
            If Not SaveData() Then
                MsgBox("The encryption key settings could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dg1.CellValueChanged
        Try

            m_InfoChanged = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function LoadData() As Boolean
        Dim ReturnVal As Boolean = True
        Dim Data As List(Of VoipDataAccess.DataItems.dbEncryptCache) = Nothing
        Try

            dg1.SuspendLayout()
            dg1.Rows.Clear()

            Dim s As New DataGridViewCellStyle()
            s.Alignment = DataGridViewContentAlignment.MiddleCenter
            Me.colRetainKey.HeaderCell.Style = s

            ' EncryptCache_GetAll fills Data through its argument; a False result leaves the grid
            ' empty and LoadData returns False.
            If Not modVIPTool.dbAccess.EncryptCache_GetAll(Data) Then
                ReturnVal = False
            ElseIf Data.Count > 0 Then

                Dim newRows As New List(Of DataGridViewRow)

                For Each e As VoipDataAccess.DataItems.dbEncryptCache In Data
                    Dim newRow As New DataGridViewRow()
                    newRow.CreateCells(dg1)

                    ' The key ID kept here is what SaveData uses to address the database record.
                    newRow.Tag = e.KeyID

                    newRow.Cells(colKeyGroup.Index).Value = e.EncryptGroup

                    newRow.Cells(colRetainKey.Index).Value = e.RetainKey
                    ' The loaded value kept in the Tag is compared with the edited Value on save;
                    ' e.g. loaded True, unchecked to False, gives one update for this key.
                    newRow.Cells(colRetainKey.Index).Tag = e.RetainKey

                    newRows.Add(newRow)
                Next

                If newRows.Count > 0 Then
                    Dim dgRows As DataGridViewRow()
                    dgRows = newRows.ToArray

                    'add the rows to the grid
                    dg1.Rows.AddRange(dgRows)

                End If


            End If

        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            dg1.ResumeLayout()
            ' Cleared after filling, so only edits made afterwards mark the data as changed.
            m_InfoChanged = False
        End Try
        Return ReturnVal
    End Function

    Private Function SaveData() As Boolean
        Dim ReturnVal As Boolean = True
        Dim tid As String = ""
        Try

            ' Input stays blocked while saving; the Finally block restores it even after an
            ' exception.
            Me.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            If dg1.Rows.Count > 0 And dg1.Columns.Count > 0 Then

                Dim DoCommit As DataGridViewDataErrorContexts
                ' Pushes a checkbox edit still in progress into the cell value, so the comparison
                ' below sees it.
                dg1.CommitEdit(DoCommit)

                If m_InfoChanged Then
                    If Not DirectCast(dbAccess, VoipDataAccess.AccessHost).Transaction_Begin(tid) Then
                        ReturnVal = False
                    Else
                        For Each r As DataGridViewRow In dg1.Rows
                            Dim id As Integer = CInt(r.Tag)
                            ' Rows whose ID is not positive are never written.
                            If id > 0 Then
                                Dim oldVal As Boolean = CBool(r.Cells(colRetainKey.Index).Tag)
                                Dim newVal As Boolean = CBool(r.Cells(colRetainKey.Index).Value)

                                If (oldVal <> newVal) Then
                                    ' A failed update does not stop the loop; later rows are still
                                    ' sent but then rolled back with the rest.
                                    If Not dbAccess.EncryptCache_SetRetainKey(id, newVal) Then
                                        ReturnVal = False
                                    End If
                                End If
                            End If
                        Next

                        If Not ReturnVal Then
                            DirectCast(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback()
                        ElseIf Not DirectCast(dbAccess, VoipDataAccess.AccessHost).Transaction_Commit Then
                            ReturnVal = False
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            ReturnVal = False
            ' On an exception the rollback uses the ID returned by Transaction_Begin.
            DirectCast(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback(tid)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            Me.Enabled = True
        End Try
        Return ReturnVal
    End Function

End Class
