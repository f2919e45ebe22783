Imports VoipDataAccess.DataItems

''' <summary>
''' Dialog for choosing which paging groups make devices flash. Partly set groups show as
''' Indeterminate and are left untouched when saving.
''' </summary>
Friend Class frmFlashGroups

    Inherits Form

    ''' <summary>
    ''' These values are stored in cboToggle items and compared in GetToggleType and ToggleChecks.
    ''' </summary>
    Private Const MIXED_GROUPS As Integer = 1
    Private Const AVAIL_GROUPS As Integer = 2
    Private m_Scaler As GuiScaler = New GuiScaler 'Neutral factor
    Private m_IgnoreClicks As Boolean

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified) 'Let the base class do its stuff.

            'Scale the form itself
            m_Scaler.AdjustCurrentFactor(factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmFlashGroups_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Suppresses the Indeterminate-to-Checked remap in ItemCheck while LoadData sets the
            ' initial states.
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor
            Me.Icon = My.Resources.BoxGray
            FillToggleList()

            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' Setting DialogResult closes the modal form, so a failed save leaves the user's
            ' checks in place to retry or cancel.
            If (SaveData()) Then
                Me.DialogResult = DialogResult.OK
            Else
                MsgBox("The Flasher Group settings could not be saved at this time.", vbExclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            ToggleChecks(CheckState.Checked)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            ToggleChecks(CheckState.Unchecked)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub clbGroups_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles clbGroups.ItemCheck

        '-----------------------------------------------------------------------------------------------
        'This event fires off after the NewValue is assigned to the current index check state.
        'If a current indeterminate check is clicked, MS does NOT permit us to make the box totally
        'unchecked on the same click. It always hits it with the intermediate state again.
        'To get around this, we change the new state value to Checked. It works ok to click twice 
        'at that point to uncheck the item.
        '----------------------------------------------------------------------------------------------

        Try
            If Not m_IgnoreClicks Then
                If (e.CurrentValue = CheckState.Indeterminate) Then
                    ' A user click on an incomplete group always moves it to Checked. A further
                    ' click unchecks it.
                    e.NewValue = CheckState.Checked
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub clbGroups_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles clbGroups.MouseDown
        'Prevent the highlight from showing when the user clicks on the group name and the checkbox is not in reach.
        Try
            ' A negative index means the click hit empty space between columns rather than an
            ' item.
            If clbGroups.IndexFromPoint(e.Location) < 0 Then
                clbGroups.ClearSelected()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub FillToggleList()
        Try
            cboToggle.Items.Clear()
            cboToggle.Items.Add(New clsItemForList(MIXED_GROUPS, "Toggle Incomplete"))
            cboToggle.Items.Add(New clsItemForList(AVAIL_GROUPS, "Toggle All Groups"))
            ' Index 1 is AVAIL_GROUPS only because of the order of the two Adds above.
            cboToggle.SelectedIndex = 1 'Start with all groups
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function GetToggleType() As Integer
        'toggle all incomplete or all groups.
        Dim RetVal As Integer = AVAIL_GROUPS
        Try
            ' While the combo is hidden (no incomplete groups at load), every toggle applies to
            ' all groups.
            If cboToggle.Visible AndAlso (cboToggle.SelectedItem IsNot Nothing) Then
                RetVal = CType(cboToggle.SelectedItem, clsItemForList).ItemVal
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    Private Function LoadData() As Boolean
        Dim RetVal As Boolean
        Dim i As Integer
        Dim strID As String, strDesc As String
        Dim lngWork As Integer
        Dim MaxDescWidth As Integer = 0
        Dim lngUsed As Integer, lngNotUsed As Integer
        Dim lngColAdd As Integer = 20
        Dim ChkState As CheckState = CheckState.Unchecked
        Dim HasMixed As Boolean
        Dim Group As dbGroup
        Dim Groups As List(Of dbGroup) = Nothing
        Dim Counts As Dictionary(Of String, Integer) = Nothing
        Dim NotCounts As Dictionary(Of String, Integer) = Nothing

        Try
            RetVal = True

            ' Paired with EndUpdate in the Finally block so the list never stays frozen after an
            ' error.
            clbGroups.BeginUpdate()
            clbGroups.Items.Clear()

            ' Uses the factor collected in ScaleControl, so padding grows with the form's DPI or
            ' font scaling.
            lngColAdd = m_Scaler.ScaleWidthByCurrent(lngColAdd)

            'Try to get all defined groups.
            If Not dbAccess.Groups_GetAllAvail(Groups, False, False, False) Then
                RetVal = False
            ElseIf Groups.Count > 0 Then    'we got some groups!

                'Counts for how many devices use these groups.
                If Not dbAccess.FlashGroups_GetCounts(Counts, NotCounts) Then
                    ' The loop still runs after this failure so the groups are listed, but the
                    ' warning message will show.
                    RetVal = False
                End If

                For Each Group In Groups
                    Try
                        ' Reset for each group so one group's counts and state do not carry into
                        ' the next.
                        lngUsed = 0 : lngNotUsed = 0 : ChkState = CheckState.Unchecked

                        strID = Group.GroupID
                        strDesc = Group.ToString()
                        i = clbGroups.Items.Add(New clsItemForStrList(strID, strDesc))

                        ' If FlashGroups_GetCounts failed and left Counts as Nothing, this throws.
                        ' The inner Catch then marks the load as failed, but the item has already
                        ' been added unchecked.
                        If Counts.TryGetValue(strID, lngUsed) Then
                            'Default to unchecked, or indeterminate state if some on & some off.
                        End If

                        If NotCounts.TryGetValue(strID, lngNotUsed) Then
                            'Default to unchecked, or indeterminate state if some on & some off.
                        End If

                        If (lngUsed > 0) Then
                            ' Any positive count in Counts with none in NotCounts shows as
                            ' Checked. A positive count with some in NotCounts shows as
                            ' Indeterminate: for example used=1, not=3. A used count of 0 leaves
                            ' the box Unchecked whatever NotCounts holds.
                            ChkState = If(lngNotUsed = 0, CheckState.Checked,
                                                          CheckState.Indeterminate)
                            If (ChkState = CheckState.Indeterminate) Then
                                HasMixed = True
                            End If
                        End If

                        If (ChkState <> CheckState.Unchecked) Then
                            clbGroups.SetItemCheckState(i, ChkState)
                        End If

                        'Measure the column width for this item.
                        lngWork = TextRenderer.MeasureText(strDesc, clbGroups.Font).Width

                        'Finally set the max width of the largest item in the listbox.
                        If lngWork > MaxDescWidth Then
                            MaxDescWidth = lngWork
                        End If

                    Catch ex As Exception
                        RetVal = False
                        Trace.WriteLine(ex.ToString)
                    End Try
                Next Group  'Next group into the List

            End If  'Count more than 0

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The MultiColumn width is the widest description plus scaled padding. For example, a
            ' 180 px widest text with 20 px padding at the neutral factor gives 200. No items
            ' gives 0.
            clbGroups.ColumnWidth = If((MaxDescWidth > 0), MaxDescWidth + lngColAdd, 0)
            clbGroups.EndUpdate()

            ' Runs in Finally so the status message and combo state are set even when loading
            ' throws.
            SetDisplayState(RetVal, HasMixed)
        End Try

        Return RetVal

    End Function

    Private Function SaveData() As Boolean

        Dim RetVal As Boolean
        Dim i As Integer
        Dim strID As String
        Dim blnSuccess As Boolean
        Dim blnChanged As Boolean
        Dim blnSelHasChk As Boolean
        Dim CheckVal As CheckState
        Dim Transact As String = ""
        Dim GroupList As List(Of dbFlashGroup)

        Try
            blnSuccess = True
            RetVal = False

            Me.Cursor = Cursors.WaitCursor

            Dim NewGroup As dbFlashGroup  'new Item to add to the list.
            GroupList = New List(Of dbFlashGroup)

            If (blnSuccess AndAlso clbGroups.Items.Count > 0) Then

                'Clear out any persistent highlight color on selected item for better display.
                clbGroups.ClearSelected()

                'Validate and load the DeviceList collection from user's checked items.
                For i = 0 To clbGroups.Items.Count - 1

                    CheckVal = clbGroups.GetItemCheckState(i)
                    ' This is set for Checked and for Indeterminate items, even though
                    ' Indeterminate items are not written to GroupList.
                    If CheckVal <> CheckState.Unchecked Then
                        blnSelHasChk = True
                    End If

                    'edit only those with no indeterminate statuses.
                    If (CheckVal <> CheckState.Indeterminate) Then

                        strID = CType(clbGroups.Items(i), clsItemForStrList).ItemVal
                        If (Not String.IsNullOrWhiteSpace(strID)) Then

                            NewGroup = New dbFlashGroup
                            NewGroup.MacNum = "00-00-00-00-00-00"
                            NewGroup.GroupID = strID
                            NewGroup.FlashState = (CheckVal = CheckState.Checked)
                            GroupList.Add(NewGroup)

                        End If
                    End If
                Next i
            End If

            If (blnSuccess) Then
                ' When every item is Indeterminate or the list is empty, this returns True without
                ' opening a transaction or calling FlashGroups_Validate.
                If (GroupList.Count = 0) Then
                    'The same as clearing the list. 
                    RetVal = True
                ElseIf Not dbAccess.Transaction_Begin(Transact) Then
                    'Start the database transaction
                    blnSuccess = False
                Else
                    'Update Active_Groups list
                    If blnSuccess AndAlso Not dbAccess.FlashGroups_SetGroups(GroupList, blnChanged) Then
                        blnSuccess = False
                    End If
                    'generate a new XML config object and apply device settings to the DB table with it.
                    If blnSuccess AndAlso Not dbAccess.FlashGroups_Validate(blnSelHasChk, Not blnSelHasChk) Then
                        blnSuccess = False
                    End If

                    'Apply changes
                    If Not blnSuccess Then
                        dbAccess.Transaction_Rollback()
                    ElseIf Not dbAccess.Transaction_Commit() Then
                        ' RetVal stays False here, so cmdOK_Click shows the error and the dialog
                        ' stays open.
                        blnSuccess = False
                    Else
                        'Success!
                        RetVal = True
                        ' The main display refreshes only after a successful commit, and only when
                        ' FlashGroups_SetGroups reported a change.
                        If blnChanged Then frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                    End If
                End If
            End If

        Catch ex As Exception
            blnSuccess = False

            dbAccess.Transaction_Rollback(Transact)

            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return RetVal

    End Function

    Private Sub SetDisplayState(ByVal LoadResult As Boolean, ByVal AnyMixed As Boolean)
        Dim cbo As ComboBox

        Try

            cboToggle.Visible = AnyMixed
            If AnyMixed Then
                cbo = cboToggle
                SelectComboByValue(cbo, MIXED_GROUPS)   'user may click all groups but initially there are mixed.
                cboToggle = cbo
            Else
                'Toggles all groups. No need for second menu choice.
                cbo = cboToggle
                SelectComboByValue(cbo, AVAIL_GROUPS)
                cboToggle = cbo
            End If

            If Not LoadResult Then
                lblMsg.Text = "Errors occurred while loading the Flasher Groups to this display window.  " &
                              "Please verify and correct any individual group settings as needed."
                lblMsg.ForeColor = FAIL_COLOR
            ElseIf AnyMixed Then
                lblMsg.Text = "Incomplete Flasher Groups have been detected.  " &
                              "These groups should be corrected as needed to ensure consistent flashing on " &
                              "all applicable devices."
                lblMsg.ForeColor = FAIL_COLOR
            ElseIf dbAccess.Flashers_AnyUseGroups(True) Then
                'No mixed states. We should have at least one device configured to use these groups.
                lblMsg.Text = "Flashers on all configured devices will activate during pages to these groups."
                lblMsg.ForeColor = WORK_COLOR
            Else
                lblMsg.Text = "No devices are configured to use the Flasher Group settings."
                lblMsg.ForeColor = FAIL_COLOR
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub ToggleChecks(ByVal NewState As CheckState)
        Dim i As Integer
        Try
            ' SetItemCheckState raises ItemCheck. Without this flag, setting an Indeterminate item
            ' to Unchecked would be turned into Checked by clbGroups_ItemCheck, so None would not
            ' clear incomplete groups.
            m_IgnoreClicks = True

            If (clbGroups.Items.Count > 0) Then

                'Clear out any persistent highlight color on selected item for better display.
                clbGroups.ClearSelected()

                Dim ChkState As CheckState
                Dim intAllType As Integer = GetToggleType()

                For i = 0 To clbGroups.Items.Count - 1

                    'Usually only toggle the incomplete ones. Unless user wants to set them all.
                    ChkState = clbGroups.GetItemCheckState(i)
                    ' With "Toggle Incomplete" selected, only Indeterminate items change. After
                    ' one All or None no items stay Indeterminate, so later clicks change nothing
                    ' until the user picks "Toggle All Groups".
                    If (intAllType = AVAIL_GROUPS) Or (ChkState = CheckState.Indeterminate) Then
                        clbGroups.SetItemCheckState(i, NewState)
                    End If

                Next i

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

End Class
