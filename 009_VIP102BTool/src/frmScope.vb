Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Global scope definitions (System menu, and View All Conflicts for scope conflicts). A scope
''' names an audio and a control multicast address and port; the definitions are kept as master
''' records in SCOPEITEMS and sent to every device. Each address and port may belong to one scope
''' only. Saving a scope replaces any device copies that differ, which clears scope conflicts.
''' </summary>
Friend Class frmScope

    ''' <summary>
    ''' Created in the Load handler. LoadData detaches it from the list before refilling and calls
    ''' SortListView afterwards, so the chosen sort survives each reload.
    ''' </summary>
    Private m_ListSorter As clsListViewSorter
    ''' <summary>
    ''' While True, SelectedIndexChanged does nothing. It is set during InitializeComponent and
    ''' during LoadData's refill, so clearing and rebuilding rows does not call SetupForSelection
    ''' part way through and overwrite the entry fields.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    Public Sub New()
        ' Set before InitializeComponent so any selection event raised while the designer builds
        ' the list is ignored.
        m_IgnoreClicks = True
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' Column widths are scaled by the same factor as the form, after the base class has
            ' scaled the controls.
            GuiScaler.ScaleListViewColumns(lvScopes, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmScope_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            m_ListSorter = New clsListViewSorter
            m_ListSorter.OrderForSort = SortOrder.Ascending
            ' Rows start in ascending order; the numeric setting lets IDs sort by value, e.g. 2
            ' before 10.
            m_ListSorter.IsNumericColumn = True

            LoadData()
            ' Nothing is selected right after loading, so this turns Update and Delete off.
            SetupForSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            ' An ID of 0 asks SaveScope for a new scope. A result of 0 means the entry was refused
            ' or not saved; the list is then left as is and the typed values stay in the fields
            ' for correction.
            Dim NewID As Integer = SaveScope(0)
            If NewID > 0 Then
                LoadData()
                SelectScope(NewID)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            Dim ScopeID As Integer = GetSelectedID()
            ' GetSelectedID returns 0 when no row is selected, so nothing is saved.
            If ScopeID <= 0 Then Exit Sub
            ' The selected ID is passed to SaveScope, which hands it to the in-use checks and to
            ' ScopeItems_AddEdit.
            If SaveScope(ScopeID) > 0 Then
                LoadData()
                SelectScope(ScopeID)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim ScopeID As Integer = GetSelectedID()
            If ScopeID <= 0 Then Exit Sub

            ' DefaultButton2 makes No the default, so pressing Enter does not delete.
            If MsgBox("The selected scope will be removed from all devices.  Do you want to continue?", _
                      MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Delete Scope") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            If Not DeleteScope(ScopeID) Then
                MsgBox("The scope could not be deleted at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            ' The list is reloaded even after a failed delete. Clearing the rows drops the
            ' selection, so SetupForSelection then disables Update and Delete. The fields keep
            ' their old text, because SetupForSelection writes them only when a row is selected.
            LoadData()
            SetupForSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvScopes_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvScopes.ColumnClick
        Try
            ' The third argument is True only for column 0, which holds the scope ID.
            If m_ListSorter IsNot Nothing Then m_ListSorter.SortOnColumnClick(lvScopes, e.Column, (e.Column = 0))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvScopes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvScopes.SelectedIndexChanged
        Try
            ' Skipped while the constructor or LoadData is running.
            If Not m_IgnoreClicks Then SetupForSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub IPBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtAddr1.KeyPress, txtAddr2.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' The check below treats a KeyAscii of 0 after this call as a refused key; setting
            ' Handled keeps the character out of the box.
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If the check throws, the key is also kept out of the box.
            e.Handled = True
        End Try
    End Sub

    Private Sub NumBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtPort1.KeyPress, txtPort2.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Removes the scope (master and device records) and flags the devices that use scopes.
    ''' </summary>
    Friend Function DeleteScope(ByVal ScopeID As Integer) As Boolean
        Dim Success As Boolean = True
        ' Filled by Transaction_Begin. The Catch block passes it to Transaction_Rollback.
        Dim TrxID As String = ""
        ' Filled by Boxes_SetUpdateRequiredForDevCondition with the devices it flagged.
        Dim MacList As List(Of String) = Nothing

        Try
            ' ScopeItems_Delete removes every scope for an ID of 0, so only a real ID is passed on.
            If ScopeID <= 0 Then Return False

            ' The Finally block restores the cursor on every path, including the early return when
            ' the transaction cannot begin.
            Me.Cursor = Cursors.WaitCursor
            If Not dbAccess.Transaction_Begin(TrxID) Then Return False

            If Not dbAccess.ScopeItems_Delete(ScopeID) Then Success = False
            ' Runs only after the delete succeeds. Both steps share one transaction, so either
            ' both are committed or neither is.
            If Success AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ScopeDefs, MacList) Then Success = False

            If Not Success Then
                dbAccess.Transaction_Rollback()
            Else
                ' The commit result becomes the return value. The main list flags devices only
                ' after a successful commit, so a failed commit marks no device.
                Success = dbAccess.Transaction_Commit()
                If Success AndAlso MacList IsNot Nothing AndAlso MacList.Count > 0 Then
                    frmMaine.DefInstance.SetListUpdateRequired(True, MacList)
                End If
            End If
        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return Success
    End Function

    Private Function GetSelectedID() As Integer
        If lvScopes.SelectedItems.Count = 0 Then Return 0
        ' Tag holds the dbScopeItem that LoadData stored for the row.
        Return CType(lvScopes.SelectedItems(0).Tag, dbScopeItem).ScopeID
    End Function

    ''' <summary>
    ''' Lists one row per scope.
    ''' </summary>
    Friend Function LoadData() As Boolean
        Dim Recs As List(Of dbScopeItem) = Nothing
        Dim Success As Boolean
        Dim lvItem As ListViewItem

        Try
            ' Set before Clear, so removing the selected row does not call SetupForSelection.
            m_IgnoreClicks = True
            lvScopes.BeginUpdate()
            ' With the sorter detached, rows are not re-sorted one insert at a time.
            lvScopes.ListViewItemSorter = Nothing
            lvScopes.Items.Clear()

            ' Only AudioCtrl scopes are listed. When no records come back, the list stays empty
            ' and the call's result is returned.
            Success = dbAccess.ScopeItems_GetAllAvail(CInt(ScopeTypes.AudioCtrl), Recs)
            If Recs IsNot Nothing Then
                For Each Rec As dbScopeItem In Recs
                    lvItem = New ListViewItem(CStr(Rec.ScopeID))
                    lvItem.SubItems.Add(Rec.Description)
                    ' The address and port share one column, e.g. an address with port 5000 shows
                    ' as "<address> : 5000".
                    lvItem.SubItems.Add(Rec.Address1 & " : " & Rec.Port1)
                    lvItem.SubItems.Add(Rec.Address2 & " : " & Rec.Port2)
                    lvItem.Tag = Rec
                    lvScopes.Items.Add(lvItem)
                Next
            End If

            If m_ListSorter IsNot Nothing Then m_ListSorter.SortListView(lvScopes)
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs in Finally, so the list is repainted and selection events resume even if
            ' loading throws.
            lvScopes.EndUpdate()
            m_IgnoreClicks = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Checks the entry fields and saves them as scope ScopeID, or as a new scope when ScopeID is
    ''' 0. Returns the saved scope's ID, or 0 when the entry was refused or could not be saved.
    ''' </summary>
    Friend Function SaveScope(ByVal ScopeID As Integer) As Integer
        Dim ErrMsg As String = ""
        Dim ErrCtrl As Control = Nothing
        Dim Rec As New dbScopeItem
        Dim TrxID As String = ""
        Dim Success As Boolean = True
        Dim MacList As List(Of String) = Nothing

        Try
            ' The record carries the DUMMY_MAC constant instead of a device's MacNum.
            Rec.MacNum = VoipDeviceInfo.DeviceConstants.DUMMY_MAC
            Rec.ScopeType = CInt(ScopeTypes.AudioCtrl)
            Rec.Description = FixStringForTool(Trim(txtDesc.Text))
            Rec.Address1 = Trim(txtAddr1.Text)
            Rec.Address2 = Trim(txtAddr2.Text)
            ' The cleaned description is written back, so the field shows exactly what will be
            ' saved.
            txtDesc.Text = Rec.Description

            ' Fields are checked in screen order and only the first failure is reported. For
            ' example, an empty description and a bad audio address report only the description.
            If Rec.Description.Length = 0 Then
                ErrMsg = "A description is required for the scope."
                ErrCtrl = txtDesc
            ElseIf Not ValidMulticast(Rec.Address1) Then
                ErrMsg = "A valid multicast address is required for the audio."
                ErrCtrl = txtAddr1
            ElseIf Not ValidPort(Trim(txtPort1.Text)) Then
                ErrMsg = "A port between 1024 and 65535 is required for the audio."
                ErrCtrl = txtPort1
            ElseIf Not ValidMulticast(Rec.Address2) Then
                ErrMsg = "A valid multicast address is required for the control messages."
                ErrCtrl = txtAddr2
            ElseIf Not ValidPort(Trim(txtPort2.Text)) Then
                ErrMsg = "A port between 1024 and 65535 is required for the control messages."
                ErrCtrl = txtPort2
            End If

            If ErrMsg = "" Then
                ' CInt runs only after ValidPort accepted both port texts.
                Rec.Port1 = CInt(Trim(txtPort1.Text))
                Rec.Port2 = CInt(Trim(txtPort2.Text))

                ' Addresses are compared as trimmed text; ports are compared as integers.
                If Rec.Address1 = Rec.Address2 Then
                    ErrMsg = "The audio and control addresses must be different."
                    ErrCtrl = txtAddr2
                ElseIf Rec.Port1 = Rec.Port2 Then
                    ErrMsg = "The audio and control ports must be different."
                    ErrCtrl = txtPort2
                ElseIf dbAccess.ScopeItems_MulticastAddrInUse(Rec.Address1, ScopeID) Then
                    ErrMsg = "The address '" & Rec.Address1 & "' is already used by another scope."
                    ErrCtrl = txtAddr1
                ElseIf dbAccess.ScopeItems_MulticastAddrInUse(Rec.Address2, ScopeID) Then
                    ErrMsg = "The address '" & Rec.Address2 & "' is already used by another scope."
                    ErrCtrl = txtAddr2
                ElseIf dbAccess.ScopeItems_MulticastPortInUse(Rec.Port1, ScopeID) Then
                    ErrMsg = "The port " & Rec.Port1 & " is already used by another scope."
                    ErrCtrl = txtPort1
                ElseIf dbAccess.ScopeItems_MulticastPortInUse(Rec.Port2, ScopeID) Then
                    ErrMsg = "The port " & Rec.Port2 & " is already used by another scope."
                    ErrCtrl = txtPort2
                End If
            End If

            If ErrMsg <> "" Then
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If ErrCtrl IsNot Nothing Then ErrCtrl.Focus()
                ' Returning 0 makes the Add and Update handlers skip the reload, so the user's
                ' entry stays on screen.
                Return 0
            End If

            If ScopeID > 0 Then
                Rec.ScopeID = ScopeID
            Else
                Rec.ScopeID = dbAccess.ScopeItems_GetNextID()
                ' A non-positive ID skips the transaction and leads to the "could not be saved"
                ' message.
                If Rec.ScopeID <= 0 Then Success = False
            End If

            Me.Cursor = Cursors.WaitCursor
            If Success Then
                If Not dbAccess.Transaction_Begin(TrxID) Then
                    Success = False
                Else
                    ' Every device that takes scope definitions gets the changed list.
                    If Not dbAccess.ScopeItems_AddEdit(Rec, ScopeID) Then Success = False
                    ' Runs only after ScopeItems_AddEdit succeeds, inside the same transaction as
                    ' the save.
                    If Success AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ScopeDefs, MacList) Then Success = False

                    If Not Success Then
                        dbAccess.Transaction_Rollback()
                    Else
                        Success = dbAccess.Transaction_Commit()
                    End If
                End If
            End If

            If Success Then
                ' The main list is told which devices need an update only after the commit
                ' succeeded.
                If MacList IsNot Nothing AndAlso MacList.Count > 0 Then frmMaine.DefInstance.SetListUpdateRequired(True, MacList)
            Else
                ' The cursor is reset before the message box, so the message is not shown under
                ' the wait cursor.
                Me.Cursor = Cursors.Default
                MsgBox("The scope could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Return 0
            End If

            ' For an update this is the ID that was passed in; for an add it is the ID from
            ' ScopeItems_GetNextID.
            Return Rec.ScopeID

        Catch ex As Exception
            ' Undoes any open transaction when a step throws. The error is traced and 0 is
            ' returned.
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
            Return 0
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub SelectScope(ByVal ScopeID As Integer)
        For Each lvItem As ListViewItem In lvScopes.Items
            ' Rows are matched by the ScopeID of the record in each Tag; the search stops at the
            ' first match.
            If CType(lvItem.Tag, dbScopeItem).ScopeID = ScopeID Then
                lvItem.Selected = True
                lvItem.EnsureVisible()
                Exit For
            End If
        Next
        ' Called even when no row matched, so the buttons always follow the actual selection.
        SetupForSelection()
    End Sub

    ''' <summary>
    ''' Shows the selected scope in the entry fields; Update and Delete need a selection.
    ''' </summary>
    Private Sub SetupForSelection()
        Try
            ' Only the first selected row is used.
            Dim HasSel As Boolean = (lvScopes.SelectedItems.Count > 0)
            cmdUpdate.Enabled = HasSel
            cmdDelete.Enabled = HasSel

            ' With no selection the fields keep their text, so a new scope can be typed starting
            ' from the last values shown.
            If HasSel Then
                Dim Rec As dbScopeItem = CType(lvScopes.SelectedItems(0).Tag, dbScopeItem)
                txtDesc.Text = Rec.Description
                txtAddr1.Text = Rec.Address1
                txtPort1.Text = CStr(Rec.Port1)
                txtAddr2.Text = Rec.Address2
                txtPort2.Text = CStr(Rec.Port2)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
