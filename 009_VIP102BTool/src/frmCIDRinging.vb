Imports VoipDataAccess.DataItems

''' <summary>
''' CID ringing (System menu, and View All Conflicts): calls whose caller ID falls in a range ring
''' the destination dial code. The entries are kept for every device that supports CID ringing;
''' the list shows each distinct entry once. A range listed with two destinations is a conflict
''' and is shown in the failure colour; updating the range gives every device the same entry.
''' </summary>
Friend Class frmCIDRinging

    ''' <summary>
    ''' Created in Load, so column clicks and LoadData check it for Nothing and skip sorting until
    ''' then.
    ''' </summary>
    Private m_ListSorter As clsListViewSorter
    ''' <summary>
    ''' True while the list is being filled or the form is being built, so SelectedIndexChanged does
    ''' not copy a passing selection into the entry fields. LoadData sets it and clears it around
    ''' each refill.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    Public Sub New()
        ' Selection events raised while the designer code builds the controls are ignored, so they
        ' do not reach SetupForSelection.
        m_IgnoreClicks = True
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' After the base class scales the controls, the list view column widths are scaled by
            ' the same factor.
            GuiScaler.ScaleListViewColumns(lvRanges, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmCIDRinging_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            m_ListSorter = New clsListViewSorter
            ' Sorting starts ascending. LoadData applies the sorter again after each refill,
            ' because it removes the sorter while adding items.
            m_ListSorter.OrderForSort = SortOrder.Ascending

            ' The destination box holds no more characters than the exact code length that
            ' SaveEntry requires, so a typed destination can only fail that check by being too
            ' short.
            txtDest.MaxLength = CURRENT_CODE_LENGTH
            ' LoadData leaves nothing selected, so SetupForSelection disables Update and Delete
            ' when the form opens.
            LoadData()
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
            ' Passing Nothing makes SaveEntry add a new entry. On a refusal or failure it returns
            ' Nothing, and the list is left as it was.
            Dim Rec As dbCIDRinging = SaveEntry(Nothing)
            If Rec IsNot Nothing Then
                LoadData()
                ' The rebuilt items are tagged with records read back from the database, so the
                ' saved entry is found again by comparing values, not references.
                SelectEntry(Rec)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            If lvRanges.SelectedItems.Count = 0 Then Exit Sub
            ' The selected record supplies the old range, so SaveEntry replaces that range instead
            ' of adding another one.
            Dim Rec As dbCIDRinging = SaveEntry(CType(lvRanges.SelectedItems(0).Tag, dbCIDRinging))
            If Rec IsNot Nothing Then
                LoadData()
                SelectEntry(Rec)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            If lvRanges.SelectedItems.Count = 0 Then Exit Sub
            Dim Rec As dbCIDRinging = CType(lvRanges.SelectedItems(0).Tag, dbCIDRinging)

            ' The question defaults to No, so pressing Enter keeps the entry.
            If MsgBox("The caller ID range " & Rec.FromMin & " to " & Rec.FromMax & " will be removed from all devices.  Do you want to continue?", _
                      MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Delete Entry") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            ' Only the range is passed, not the destination.
            If Not DeleteEntry(Rec.FromMin, Rec.FromMax) Then
                MsgBox("The entry could not be deleted at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            ' The list is reloaded even after a failed delete, so it shows what the database
            ' actually holds.
            LoadData()
            SetupForSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvRanges_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvRanges.ColumnClick
        Try
            If m_ListSorter IsNot Nothing Then m_ListSorter.SortOnColumnClick(lvRanges, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvRanges_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRanges.SelectedIndexChanged
        Try
            If Not m_IgnoreClicks Then SetupForSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub CIDBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtFromMin.KeyPress, txtFromMax.KeyPress
        Try
            ' Digits and the dashes of ###-###-#### only.
            If e.KeyChar <> "-"c Then
                Dim KeyAscii As Integer = AscW(e.KeyChar)
                Allow_Digits_Only(KeyAscii)
                If KeyAscii = 0 Then e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If filtering throws, the key is dropped rather than let through.
            e.Handled = True
        End Try
    End Sub

    Private Sub NumBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtDest.KeyPress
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
    ''' Removes the range from every device and flags those devices for update.
    ''' </summary>
    Friend Function DeleteEntry(ByVal FromMin As String, ByVal FromMax As String) As Boolean
        Dim Success As Boolean = True
        ' Transaction_Begin fills this in. The catch block needs it to roll back.
        Dim TrxID As String = ""
        Dim MacList As List(Of String) = Nothing

        Try
            ' CIDRinging_DeleteEntries removes every entry when a bound is blank.
            If String.IsNullOrEmpty(FromMin) Or String.IsNullOrEmpty(FromMax) Then Return False

            ' The Finally block restores the cursor after every exit, including the early returns
            ' below.
            Me.Cursor = Cursors.WaitCursor
            If Not dbAccess.Transaction_Begin(TrxID) Then Return False

            ' The devices holding the range are collected before the delete, so the devices that
            ' had the entry are known afterwards.
            If Not dbAccess.CIDRinging_GetAllMacs(FromMin, FromMax, MacList) Then Success = False
            If Success AndAlso Not dbAccess.CIDRinging_DeleteEntries(FromMin, FromMax) Then Success = False
            ' A failed step skips the remaining ones. When no device is found, the flag step is
            ' skipped and only the delete is committed.
            If Success AndAlso MacList.Count > 0 AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, MacList) Then Success = False

            If Not Success Then
                dbAccess.Transaction_Rollback()
            Else
                Success = dbAccess.Transaction_Commit()
                ' The main window's list is flagged only after a successful commit, so it does not
                ' show an update that was rolled back.
                If Success AndAlso MacList.Count > 0 Then frmMaine.DefInstance.SetListUpdateRequired(True, MacList)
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

    ''' <summary>
    ''' Lists each distinct entry once; ranges with more than one destination are marked.
    ''' </summary>
    Friend Function LoadData() As Boolean
        Dim Recs As List(Of dbCIDRinging) = Nothing
        Dim Seen As New HashSet(Of String)
        ' Counts the distinct destinations for each "FromMin;FromMax" key. LoadData uses these
        ' counts to mark conflicts.
        Dim DestCount As New Dictionary(Of String, Integer)
        Dim Success As Boolean
        Dim lvItem As ListViewItem
        Dim Key As String

        Try
            m_IgnoreClicks = True
            lvRanges.BeginUpdate()
            ' With the sorter removed, each Add does not re-sort the list. The sorter is applied
            ' once after the refill.
            lvRanges.ListViewItemSorter = Nothing
            lvRanges.Items.Clear()

            Success = dbAccess.CIDRinging_GetAll(Recs, False)
            If Recs IsNot Nothing Then
                For Each Rec As dbCIDRinging In Recs
                    ' Records repeat once per device, so only the first record for each range and
                    ' destination is listed. For example, three devices mapping 200-000-0000 to
                    ' 200-000-0099 to one code, plus a fourth device mapping that range to another
                    ' code, give two rows. The count for that range key then reaches 2.
                    If Seen.Add(Rec.FromMin & ";" & Rec.FromMax & ";" & Rec.Destination) Then
                        Key = Rec.FromMin & ";" & Rec.FromMax
                        DestCount(Key) = If(DestCount.ContainsKey(Key), DestCount(Key), 0) + 1

                        lvItem = New ListViewItem(Rec.FromMin)
                        lvItem.SubItems.Add(Rec.FromMax)
                        lvItem.SubItems.Add(Rec.Destination)
                        lvItem.Tag = Rec
                        lvRanges.Items.Add(lvItem)
                    End If
                Next

                ' Colouring needs a second pass, because a range's count is only complete after
                ' all records have been read.
                For Each lvItem In lvRanges.Items
                    Dim Rec As dbCIDRinging = CType(lvItem.Tag, dbCIDRinging)
                    If DestCount(Rec.FromMin & ";" & Rec.FromMax) > 1 Then lvItem.ForeColor = FAIL_COLOR
                Next
            End If

            If m_ListSorter IsNot Nothing Then m_ListSorter.SortListView(lvRanges)
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The Finally block ends the update and re-enables clicks even when loading throws.
            lvRanges.EndUpdate()
            m_IgnoreClicks = False
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Checks the entry fields and saves them as a new entry (OldRec Nothing) or in place of
    ''' OldRec. Returns the saved entry, or Nothing when it was refused or could not be saved.
    ''' </summary>
    Friend Function SaveEntry(ByVal OldRec As dbCIDRinging) As dbCIDRinging
        Dim ErrMsg As String = ""
        Dim ErrCtrl As Control = Nothing
        Dim Rec As New dbCIDRinging
        Dim TrxID As String = ""
        Dim Success As Boolean = True
        Dim SameRange As Boolean

        Try
            Rec.MacNum = VoipDeviceInfo.DeviceConstants.DUMMY_MAC
            Rec.FromMin = Trim(txtFromMin.Text)
            Rec.FromMax = Trim(txtFromMax.Text)
            Rec.Destination = Trim(txtDest.Text)

            ' An update that keeps the same range skips the in-use check below, because that range
            ' exists as the entry being edited. This is what allows the destination alone to
            ' change.
            SameRange = (OldRec IsNot Nothing) AndAlso (OldRec.FromMin = Rec.FromMin) AndAlso (OldRec.FromMax = Rec.FromMax)

            If Not ValidCID(Rec.FromMin) Then
                ErrMsg = "A caller ID in the form ###-###-#### is required."
                ErrCtrl = txtFromMin
            ElseIf Not ValidCID(Rec.FromMax) Then
                ErrMsg = "A caller ID in the form ###-###-#### is required."
                ErrCtrl = txtFromMax
            ElseIf StrComp(Rec.FromMin, Rec.FromMax, CompareMethod.Binary) > 0 Then
                ErrMsg = "The first caller ID of the range may not be above the last."
                ErrCtrl = txtFromMax
            ElseIf Rec.Destination.Length <> CURRENT_CODE_LENGTH Or Not AllDigits(Rec.Destination) Then
                ErrMsg = "A " & CURRENT_CODE_LENGTH & " digit destination is required for this entry."
                ErrCtrl = txtDest
            ElseIf Not SameRange AndAlso dbAccess.CIDRinging_RangeInUse(Rec.FromMin, Rec.FromMax) Then
                ErrMsg = "An entry for this caller ID range already exists."
                ErrCtrl = txtFromMin
            End If

            If ErrMsg <> "" Then
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                ' Nothing is written when a check fails. Focus moves to the field named in the
                ' message.
                If ErrCtrl IsNot Nothing Then ErrCtrl.Focus()
                Return Nothing
            End If

            Me.Cursor = Cursors.WaitCursor
            ' If the transaction cannot begin, Success stays False and the user gets the same
            ' save-failure message as for a failed write.
            If Not dbAccess.Transaction_Begin(TrxID) Then
                Success = False
            Else
                ' CIDRinging_AddEdit writes the entry for every CID ringing device and flags them.
                If OldRec Is Nothing Then
                    ' Blank old bounds tell CIDRinging_AddEdit that no earlier range is being
                    ' replaced.
                    If Not dbAccess.CIDRinging_AddEdit(Rec, "", "") Then Success = False
                Else
                    If Not dbAccess.CIDRinging_AddEdit(Rec, OldRec.FromMin, OldRec.FromMax) Then Success = False
                End If

                If Not Success Then
                    dbAccess.Transaction_Rollback()
                Else
                    Success = dbAccess.Transaction_Commit()
                End If
            End If

            If Not Success Then
                Me.Cursor = Cursors.Default
                MsgBox("The entry could not be saved at this time.  Devices that support CID ringing are required.", MsgBoxStyle.Exclamation, "Data Error")
                Return Nothing
            End If

            ' The main window re-reads its update flags here, while DeleteEntry passes its device
            ' list directly.
            frmMaine.DefInstance.RefreshUpdateRequired()
            Return Rec

        Catch ex As Exception
            ' After an exception the transaction is rolled back and Nothing is returned without a
            ' message, so the caller leaves the list unchanged.
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
            Return Nothing
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub SelectEntry(ByVal Rec As dbCIDRinging)
        For Each lvItem As ListViewItem In lvRanges.Items
            Dim ItemRec As dbCIDRinging = CType(lvItem.Tag, dbCIDRinging)
            ' Range and destination must all match. If no item matches, nothing is selected and
            ' SetupForSelection disables Update and Delete.
            If ItemRec.FromMin = Rec.FromMin AndAlso ItemRec.FromMax = Rec.FromMax AndAlso ItemRec.Destination = Rec.Destination Then
                lvItem.Selected = True
                lvItem.EnsureVisible()
                Exit For
            End If
        Next
        SetupForSelection()
    End Sub

    ''' <summary>
    ''' Shows the selected entry in the fields; Update and Delete need a selection.
    ''' </summary>
    Private Sub SetupForSelection()
        Try
            ' With no selection the fields keep their text, so after a delete the removed values
            ' stay in the boxes.
            Dim HasSel As Boolean = (lvRanges.SelectedItems.Count > 0)
            cmdUpdate.Enabled = HasSel
            cmdDelete.Enabled = HasSel

            If HasSel Then
                ' Only the first selected item is used to fill the fields.
                Dim Rec As dbCIDRinging = CType(lvRanges.SelectedItems(0).Tag, dbCIDRinging)
                txtFromMin.Text = Rec.FromMin
                txtFromMax.Text = Rec.FromMax
                txtDest.Text = Rec.Destination
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
