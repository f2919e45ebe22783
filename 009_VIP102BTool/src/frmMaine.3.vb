Option Strict On
Option Explicit On
Option Infer Off

Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmMaine
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each toolbar button forwards to its matching menu handler with the toolbar item as sender.
    ''' Errors are only traced.
    ''' </summary>
    Private Sub tsButtonAssignIP_Click(sender As Object, e As EventArgs) Handles tsButtonAssignIP.Click

        Try
            mnuAssignIP_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonCleanup_Click(sender As Object, e As EventArgs) Handles tsButtonCleanup.Click

        Try
            mnuDeviceCleanup_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonConflicts_Click(sender As Object, e As EventArgs) Handles tsButtonConflicts.Click

        Try
            mnuAllConflicts_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonControlGroups_Click(sender As Object, e As EventArgs) Handles tsButtonControlGroups.Click

        Try
            mnuControlGroups_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonGroupCache_Click(sender As Object, e As EventArgs) Handles tsButtonGroupCache.Click

        Try
            mnuGroupCache_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonGroupMember_Click(sender As Object, e As EventArgs) Handles tsButtonGroupMember.Click

        Try
            mnuGroupMember_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonJobInfo_Click(sender As Object, e As EventArgs) Handles tsButtonJobInfo.Click

        Try
            mnuJobInfo_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonNetworks_Click(sender As Object, e As EventArgs) Handles tsButtonNetworks.Click

        Try
            mnuNetworks_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonReset_Click(sender As Object, e As EventArgs) Handles tsButtonReset.Click

        Try
            mnuResetUpdated_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonSave_Click(sender As Object, e As EventArgs) Handles tsButtonSave.Click

        Try
            mnuSave_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonScan_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles tsButtonScan.DropDownItemClicked

        Try
            ' Update the splitbutton on the toolstrip by setting the default button
            ' clicked on the dropdown menu to display as the current option
            tsButtonScan.DefaultItem = e.ClickedItem
            tsButtonScan.Image = e.ClickedItem.Image
            tsButtonScan.ToolTipText = e.ClickedItem.ToolTipText
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonSecurity_Click(sender As Object, e As EventArgs) Handles tsButtonSecurity.Click

        Try
            mnuSecurePermissions_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuTSScanAll_Click(sender As Object, e As EventArgs) Handles mnuTSScanAll.Click

        Try
            mnuScanAll_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuTSScanMissing_Click(sender As Object, e As EventArgs) Handles mnuTSScanMissing.Click

        Try
            mnuScanMissing_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonStaticCache_Click(sender As Object, e As EventArgs) Handles tsButtonStaticCache.Click

        Try
            mnuStaticCache_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tsButtonUpdate_Click(sender As Object, e As EventArgs) Handles tsButtonUpdate.Click

        Try
            mnuUpdateChanged_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub listHW_DoubleClick(sender As Object, e As EventArgs) Handles listHW.DoubleClick

        Try
            DoListSelect()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub listHW_KeyDown(sender As Object, e As KeyEventArgs) Handles listHW.KeyDown

        Try
            If e.KeyCode = Keys.Enter Then
                DoListSelect()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub listHW_MouseUp(sender As Object, e As MouseEventArgs) Handles listHW.MouseUp

        Dim Key As String, MacNum As String, SelItem As ListViewItem

        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                SelItem = listHW.GetItemAt(e.X, e.Y)
                If SelItem IsNot Nothing Then
                    ' Get the selected item
                    Key = SelItem.Name

                    If IsBoxNode(Key) = True Then
                        ' Build context menu for the box
                        MacNum = ExtractBoxMac(Key)
                        ' The list passes False here, where the tree menu passes True.
                        SetupBoxContextMenu(MacNum, False)

                        ' Display the context menu
                        BoxContextMenu.Show(listHW, New Point(e.X, e.Y))
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub StatusLabelNetwork_Click(sender As Object, e As EventArgs) Handles StatusLabelNetwork.Click

        Dim Info As frmNetworkInterface

        Try
            Info = New frmNetworkInterface

            Info.ShowDialog()
            ' The status labels change only when the dialog returns OK.
            If Info.DialogResult = Windows.Forms.DialogResult.OK Then
                ' Set the labels to indicate the current net adapter being used
                SetNetworkStatus()
            End If

            Info.Dispose()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub StatusLabelProtocols_MouseUp(sender As Object, e As MouseEventArgs) Handles StatusLabelProtocols.MouseUp

        Dim Left As Integer, Top As Integer, Margin As Integer

        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' The tooltip is hidden first so it does not sit over the menu.
                StatusToolTip.Hide(MainStatusStrip)

                ' A 2-unit gap, scaled for the current display by m_Scaler, opens the menu just
                ' above the label.
                Margin = m_Scaler.ScaleHeightByCurrent(2)
                Left = StatusLabelProtocols.Bounds.Left
                Top = StatusLabelProtocols.Bounds.Top - Margin

                ProtocolContextMenu.Show(MainStatusStrip, New Point(Left, Top), ToolStripDropDownDirection.AboveRight)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub treeHW_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles treeHW.BeforeSelect

        Dim Cancelled As Boolean

        Try
            ' When m_IgnoreClicks is set, a selection change is not guarded by a save. Otherwise
            ' the move is blocked only when the save fails without the user cancelling.
            If m_IgnoreClicks = False Then
                ' Save data entered for a prior selection
                If SaveCurrentFormData(Cancelled) = False And Cancelled = False Then
                    ' Could not save data
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub treeHW_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeHW.AfterSelect

        Dim NodeKey As String = "", TreeHasFocus As Boolean

        Try
            If m_IgnoreClicks = False Then
                ' Check if the treeview has focus
                TreeHasFocus = treeHW.Focused

                ' With no event or node, NodeKey stays "", and SetupDisplayForNode still runs with
                ' it.
                If e Is Nothing = False Then
                    ' Get key from node directly from the event
                    If e.Node Is Nothing = False Then
                        NodeKey = e.Node.Name
                    End If
                End If

                ' Build treeview hardware and setup the form to handle update for selected item
                SetupDisplayForNode(NodeKey)

                ' If the treeview had focus before, give it focus
                ' again since it may lose focus during the update
                ' process after SetupDisplayForNode() is called
                Try
                    If TreeHasFocus AndAlso treeHW.Focused = False Then
                        treeHW.Focus()
                    End If
                Catch ex As Exception
                    ' We've done our best...
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub treeHW_MouseUp(sender As Object, e As MouseEventArgs) Handles treeHW.MouseUp

        Dim HasNodes As Boolean, Key As String, MacNum As String, ShowDefault As Boolean

        Dim IsSubnet As Boolean, IsDevice As Boolean, CancelAction As Boolean

        Dim SelNode As TreeNode = Nothing

        Try
            ShowDefault = False
            IsSubnet = False
            IsDevice = False

            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' Compare node under the pointer to the selected node
                SelNode = treeHW.GetNodeAt(e.X, e.Y)

                If SelNode Is Nothing Then
                    ' Unselect treeview items
                    If SaveCurrentFormData(CancelAction, False) = True Or CancelAction = True Then
                        ShowDefault = True
                    End If
                Else
                    ' Select the node
                    treeHW.SelectedNode = SelNode

                    ' Only allow display of context menu if selection changed is allowed
                    If treeHW.SelectedNode.Name = SelNode.Name Then
                        ' Get the selected node
                        Key = SelNode.Name

                        If IsBoxNode(Key) Then
                            ' Build context menu for the box
                            MacNum = ExtractBoxMac(Key)
                            SetupBoxContextMenu(MacNum, True)

                            ' Display the context menu
                            BoxContextMenu.Show(treeHW, New Point(e.X, e.Y))
                        Else
                            ShowDefault = True
                            ' Level 0 nodes are top-level nodes. A node counts as a device node
                            ' when it has children.
                            IsSubnet = (SelNode.Level = 0)
                            IsDevice = (SelNode.Nodes.Count > 0)
                        End If
                    End If
                End If

                If ShowDefault Then
                    ' Build the default context menu
                    mnuViewSubnets.Checked = m_ViewSubnets

                    HasNodes = (treeHW.Nodes.Count > 0)
                    mnuExpandTree.Enabled = HasNodes
                    mnuCollapseTree.Enabled = HasNodes
                    mnuExpandNode.Visible = IsDevice
                    mnuCollapseNode.Visible = IsDevice
                    ' Collapse Children is offered only for a top-level node that has children.
                    mnuCollapseChildren.Visible = IsDevice And IsSubnet
                    mnuDefaultContextBar1.Visible = IsDevice

                    ' Show the context menu
                    DefaultContextMenu.Show(treeHW, New Point(e.X, e.Y))
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub MainTabControl_Deselecting(sender As Object, e As TabControlCancelEventArgs) Handles MainTabControl.Deselecting

        Dim Cancelled As Boolean

        Try
            If m_IgnoreClicks = False Then
                ' Save data entered for a prior selection
                If SaveCurrentFormData(Cancelled) = False And Cancelled = False Then
                    ' Could not save data
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub MainTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MainTabControl.SelectedIndexChanged

        Try
            ' Skipped while m_IgnoreClicks is set. Otherwise the info for the current node is
            ' rebuilt for the newly selected tab.
            If m_IgnoreClicks = False Then
                ' Process update affecting the form
                SetupInfoForBox(m_CurrNodeKey)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TimerStartup_Tick(sender As Object, e As EventArgs) Handles TimerStartup.Tick

        Dim ShowSplash As Boolean, UserResult As frmStartup.StartupOptions

        Try
            ' Only execute once
            TimerStartup.Enabled = False

            ' Close the splash form
            SplashManager.CloseSplash()

            ' Check if we need to display the startup form
            If GetBoolFromReg("StartScreen", True) Then
                Dim StartupForm As frmStartup = New frmStartup

                StartupForm.ShowDialog()
                ShowSplash = StartupForm.SavedAdapter
                UserResult = StartupForm.SelectedOption
                StartupForm.Dispose()

                ' Update the status labels if an interface was selected
                If ShowSplash Then SetNetworkStatus()

                ' Perform the requested option
                Select Case UserResult
                    Case frmStartup.StartupOptions.PerformScan
                        ' The menu item is passed as sender so the handler sees the same sender as
                        ' a real menu click.
                        mnuScanAll_Click(mnuScanAll, New EventArgs)

                    Case frmStartup.StartupOptions.EditNetworks
                        mnuNetworks_Click(mnuNetworks, New EventArgs)

                    Case frmStartup.StartupOptions.NewScan
                        ' Create a new file
                        If PerformNewFile(False) = True Then
                            ' Start the scan
                            mnuScanAll_Click(mnuScanAll, New EventArgs)
                        End If
                    Case frmStartup.StartupOptions.OpenSnapshot
                        ' Open a snapshot
                        PerformOpenFile(False, "")
                    Case frmStartup.StartupOptions.AddSampleDevices
                        mnuAddSampleDevices_Click(mnuAddSampleDevices, New EventArgs)
                    Case Else
                        ' Do nothing
                End Select
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Offers only the snapshot save; no update or reset prompts, since AskSaveOnly is True.
    ''' Returns True when the caller may continue, and False on an error.
    ''' </summary>
    Private Function AskSaveBeforeContinue() As Boolean

        Dim HasChanges As Boolean = False

        Try
            ' Check if current data needs to be saved before continuing
            HasChanges = CheckDataBeforeContinue(True, False, False)

            ' Return with the result
            Return HasChanges
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return HasChanges
        End Try

    End Function

    ''' <summary>
    ''' A box conflicts when any card's configured type differs from its detected type, or is Mixed,
    ''' or is missing from the box type's valid list. Auto with a matching detected Auto is never a
    ''' conflict. A box type without serial cards, a failed card query or an error all return False.
    ''' </summary>
    Private Function BoxHasSerialCardConflicts(MacNum As String, DevType As Integer) As Boolean

        Dim TestType As Integer, AssignType As Integer, ValidTypes As List(Of VCSDevice.VCSDeviceInfo.CardTypes) = Nothing

        Dim HasConflicts As Boolean

        Dim CardList As List(Of dbSerialCard) = Nothing

        Try
            ' Assume no conflicts until one is found
            HasConflicts = False

            ' Check if the box type supports serial cards
            If DEVINFO(DevType).HasSerialCards Then
                ' Get all cards for the specified box
                If (dbAccess.SerialCards_GetAllForBox(MacNum, CardList) = True) Then
                    ' Check if any cards were returned
                    If CardList.Count > 0 Then
                        ' Get the types of cards the box type supports
                        If DEVINFO(DevType).CardInfo IsNot Nothing Then
                            ValidTypes = DEVINFO(DevType).CardInfo.GetValidTypes
                        End If

                        ' Compare the valid cards to the assigned cards
                        For Each SerialSQL As dbSerialCard In CardList
                            TestType = SerialSQL.CardType
                            AssignType = SerialSQL.DetectedType

                            ' This runs before the type test, so a configured Auto card with a
                            ' different detected type is still a conflict.
                            If TestType <> AssignType Then
                                HasConflicts = True
                            Else
                                Select Case TestType
                                    Case VCSDevice.VCSDeviceInfo.CardTypes.Auto
                                        ' No need to do a test
                                    Case VCSDevice.VCSDeviceInfo.CardTypes.Mixed
                                        HasConflicts = True
                                    Case Else
                                        ' With no CardInfo for the box type, every non-Auto,
                                        ' non-Mixed card counts as a conflict.
                                        If (ValidTypes Is Nothing) Then
                                            HasConflicts = True
                                        ElseIf Not ValidTypes.Contains(CType(TestType, VCSDevice.VCSDeviceInfo.CardTypes)) Then
                                            HasConflicts = True
                                        End If
                                End Select
                            End If

                            ' Don't need to continue if already identified a conflict
                            If HasConflicts Then Exit For
                        Next
                    End If
                End If
            End If

            ' Return with the result
            Return HasConflicts
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The prefix "B" marks box keys; IsBoxNode and ExtractBoxMac are used on these keys.
    ''' </summary>
    Private Function BuildBoxKey(MacNum As String) As String

        Return ("B" & MacNum)

    End Function

    ''' <summary>
    ''' Example: BuildDeviceKey(5, "S3", flag) gives "D5:" &amp; BoolToString(flag) &amp; ":S3".
    ''' Same type and subnet with a different flag gives a different key.
    ''' </summary>
    Private Function BuildDeviceKey(DevType As Integer, SubnetKey As String, OneWayFlag As Boolean) As String

        ' Key is for device type and subnet used
        Return ("D" & CStr(DevType) & ":" & BoolToString(OneWayFlag) & ":" & SubnetKey)

    End Function

    ''' <summary>
    ''' Example: SubnetID 3 gives "S3".
    ''' </summary>
    Private Function BuildSubnetKey(SubnetID As Integer) As String

        Return ("S" & CStr(SubnetID))

    End Function

    ''' <summary>
    ''' Returns True when the caller may go on. Order matters: pending updates are offered first,
    ''' then resets, then a snapshot save, so a saved snapshot reflects what was sent. Any Cancel,
    ''' failed save or failed verification returns False. An exception also returns False.
    ''' </summary>
    Private Function CheckDataBeforeContinue(AskSaveOnly As Boolean, RemovingAll As Boolean, AlwaysRefresh As Boolean) As Boolean

        Dim AskSave As Boolean, AskUpdate As Boolean, DoCancel As Boolean, AskMsg As String
        Dim CanResync As Boolean, HasConflicts As Boolean, UpdateDeclined As Boolean
        Dim ReplaceColl As Dictionary(Of String, dbBoxBasic) = Nothing
        Dim MacNum As String, UserResponse As MsgBoxResult, SnapshotPath As String = ""
        Dim DataRefresh As Boolean, DataRefreshed As Boolean
        Dim DoReset As Boolean, CanResetAgain As Boolean, SnapshotCancelled As Boolean
        Dim SaveCancelled As Boolean, SaveStopped As Boolean, CheckForUnsavedChange As Boolean

        Try
            ' Assume that no data will be saved and that nothing prevents continuing by default
            AskUpdate = False
            DoReset = False
            AskSave = False
            DoCancel = False
            CanResync = False
            CanResetAgain = False
            HasConflicts = False
            DataRefresh = False
            DataRefreshed = False
            SnapshotCancelled = False
            SaveCancelled = False
            SaveStopped = False
            UpdateDeclined = False
            CheckForUnsavedChange = False

            If AskSaveOnly = False Then
                ' Check for updates first since after updates have been sent that often
                ' makes a better snapshot
                If (m_UpdateRequired Or m_ChangesPending) Then
                    ' Reset on every call so an earlier value cannot carry over into the checks
                    ' below.
                    AskUpdate = False

                    If AskUpdate = False And m_UpdateRequired Then
                        ' Check if any devices still need an update
                        If dbAccess.Boxes_AnyRequireUpdate(False, True) = True Then
                            AskUpdate = True
                        End If
                    End If

                    If AskUpdate = False And m_ChangesPending Then
                        If IsBoxNode(m_CurrNodeKey) Then
                            ' Check if current box has changes since the last save
                            MacNum = ExtractBoxMac(m_CurrNodeKey)
                            ' Sample devices never trigger the update prompt, and neither does an
                            ' empty MAC.
                            If (Len(MacNum) > 0 AndAlso DeviceInfo.IsSampleDevice(MacNum) = False) Then
                                AskUpdate = True
                            End If
                        End If
                    End If

                    If AskUpdate Then
                        AskMsg = "An update is required or changes may be lost." &
                             "  Do you want to perform an update now?"
                        UserResponse = CType(MsgBox(AskMsg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Update Required"), MsgBoxResult)

                        If UserResponse = MsgBoxResult.Cancel Then
                            ' Continue canceled, do nothing
                            DoCancel = True
                        ElseIf UserResponse = MsgBoxResult.No Then
                            ' Continue without updating
                            UpdateDeclined = True
                        ElseIf UserResponse = MsgBoxResult.Yes Then
                            ' A save is needed to prepare for the update
                            If SaveCurrentFormData(SaveCancelled) = True Or SaveCancelled Then
                                DataRefreshed = True
                                RefreshDisplay(False, False, False, True)

                                ' Verify all devices that require an update activity
                                If dbAccess.Boxes_AnyRequireUpdate(False, True) Then
                                    If VerifyDevices(VerifyTypes.Changed) = False Then
                                        ' Did not verify devices
                                        DoCancel = True
                                    Else
                                        ' Check if any changes made were saved to the database
                                        CanResync = True
                                        ' Read after verification: True only if devices that still
                                        ' need an update remain once verification is done. This
                                        ' value gates both the conflict check and the update
                                        ' itself.
                                        CanResetAgain = dbAccess.Boxes_AnyRequireUpdate(True, True)

                                        ' Check if devices are still not verified
                                        If dbAccess.Boxes_GetForVerification(VerifyTypes.Changed, Nothing, False, PASS_TRACK.HideBadPasswd,
                                                                ReplaceColl) Then
                                            If (Not ReplaceColl Is Nothing) Then
                                                If (ReplaceColl.Count > 0) Then
                                                    ' Some devices were not verified
                                                    AskMsg = "Devices still exist that require an update but have"
                                                    AskMsg = AskMsg & " not been verified.  "
                                                    ' The question depends on whether any verified
                                                    ' devices are left to update. Either way, No cancels
                                                    ' continuing.
                                                    If CanResetAgain Then
                                                        AskMsg = AskMsg & "Do you want to update the " &
                                                                 "remaining verified devices and continue?"

                                                        UserResponse = CType(MsgBox(AskMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo,
                                                                         "Update and Continue"), MsgBoxResult)
                                                    Else
                                                        AskMsg = AskMsg &
                                                                 "Do you want to continue even though changes may be lost?"

                                                        UserResponse = CType(MsgBox(AskMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo,
                                                                         "Continue"), MsgBoxResult)
                                                    End If

                                                    If UserResponse = MsgBoxResult.No Then
                                                        ' User selected to not continue without verifying changes
                                                        DoCancel = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If CanResetAgain Then
                                            ' Check for conflicts before performing the update
                                            If (Not DoCancel) AndAlso GetBoolFromReg("UpdateConflicts", True) Then
                                                Cursor = Cursors.WaitCursor
                                                CheckForAllConflicts(Me, True, False, HasConflicts)
                                                Cursor = Cursors.Default
                                                If (HasConflicts) Then
                                                    AskMsg = "Conflicts exist that should be resolved before performing" &
                                                              " an update.  Continue to update changed devices without " &
                                                              "resolving the conflicts?"

                                                    ' DefaultButton2 makes No the default, so pressing
                                                    ' Enter does not update over known conflicts.
                                                    UserResponse = CType(MsgBox(AskMsg, MsgBoxStyle.Exclamation Or
                                                                        MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2,
                                                                        "Update Despite Conflicts"), MsgBoxResult)

                                                    If (UserResponse = MsgBoxResult.No) Then
                                                        DoCancel = True
                                                    End If
                                                End If
                                            End If
                                        End If


                                        ' DoCancel, SaveStopped and CheckForUnsavedChange are
                                        ' handed to PerformSystemUpdate and read afterwards. A
                                        ' SaveStopped result skips the reset step below.
                                        If (CanResetAgain And (Not DoCancel)) Then
                                            DataRefresh = True
                                            If PerformSystemUpdate(UpdateTypes.UpdateChanged, Nothing, True, False, False,
                                                                   DoCancel, SaveStopped, CheckForUnsavedChange) = False Then
                                                DoCancel = True
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Could not save the changes
                                DoCancel = True
                            End If
                        End If
                    End If
                End If

                ' Check if a reset is needed
                If (Not DoCancel) And m_ResetRequired And (Not SaveStopped) And (Not UpdateDeclined) Then
                    ' Check if any devices still need to be reset
                    If dbAccess.Boxes_AnyRequireReset(False, True) = True Then
                        AskMsg = "Devices that require a reset exist.  Reset these devices now?"
                        UserResponse = CType(MsgBox(AskMsg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Reset Required"), MsgBoxResult)

                        If UserResponse = MsgBoxResult.Cancel Then
                            ' Continue canceled, do nothing
                            DoCancel = True
                        ElseIf UserResponse = MsgBoxResult.Yes Then
                            ' Verification for resets runs only when no update verification ran in
                            ' this call, or when no verified device needs a reset. Otherwise the
                            ' verification already done for the update is reused.
                            If (CanResync = False) Or (dbAccess.Boxes_AnyRequireReset(True, True) = False) Then
                                ' Only reset changes since verified
                                If VerifyDevices(VerifyTypes.AutoResetDevices) = False Then
                                    ' Did not verify devices
                                    DoCancel = True
                                End If
                            End If

                            If (Not DoCancel) Then
                                If dbAccess.Boxes_AnyRequireReset(True, True) Then
                                    DoReset = False
                                    ' Setting this makes the Finally block refresh the display if
                                    ' the caller ends up cancelling.
                                    CheckForUnsavedChange = True
                                    Dim frmResetDevice As frmReset = New frmReset With {.ShowReplace = False}


                                    frmResetDevice.SetResetUpdated()
                                    frmResetDevice.ShowDialog()
                                    DoCancel = frmResetDevice.Canceled
                                    DoReset = frmResetDevice.ResetResult
                                    frmResetDevice.Dispose()

                                    ' Closing the dialog without resetting counts as a cancel,
                                    ' even when Canceled is False.
                                    If (Not DoReset) Then
                                        DoCancel = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If (Not DoCancel) Then
                ' Check if a save is needed
                AskSave = False

                ' A save is offered only when there is something to lose. The checks run from
                ' cheapest to broadest: tree nodes, then working boxes, then global data, then
                ' local tool data.
                If AskSave = False And (m_SaveRequired Or m_ChangesPending) Then
                    If treeHW.GetNodeCount(True) > 0 Then
                        AskSave = True
                    ElseIf dbAccess.Boxes_GetNumWorking() > 0 Then
                        AskSave = True
                    Else
                        AskSave = GlobalDataPresent()
                    End If
                End If

                If AskSave = False And (m_SaveRequired Or m_ChangesPending) Then
                    ' When RemovingAll is True, False is passed here.
                    AskSave = HasLocalToolData(Not RemovingAll)
                End If

                If AskSave Then
                    If Len(m_SnapshotFile) > 0 Then
                        AskMsg = "Save changes to snapshot file before continuing?"
                    Else
                        AskMsg = "Save snapshot of current data and settings before continuing?"
                    End If


                    UserResponse = CType(MsgBox(AskMsg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Save Snapshot"), MsgBoxResult)

                    If UserResponse = MsgBoxResult.Cancel Then
                        ' No save requested
                        DoCancel = True
                    ElseIf UserResponse = MsgBoxResult.Yes Then
                        ' Skipped if the form data was already saved and refreshed during the
                        ' update step, so the same data is not saved twice.
                        If DataRefreshed = False Then
                            ' Save current changes
                            If SaveCurrentFormData(SaveCancelled) = True Or SaveCancelled Then
                                DataRefreshed = True
                                RefreshDisplay(False, False, False, True)
                            Else
                                ' Could not save current data
                                DoCancel = True
                            End If
                        End If


                        If (Not DoCancel) Then
                            ' A snapshot dialog the user cancelled stops continuing. A real save
                            ' failure instead lets the user discard changes, with No as the
                            ' default answer.
                            If PerformSaveSnapshot(False, SnapshotCancelled, SnapshotPath) = False Then
                                If SnapshotCancelled Then
                                    DoCancel = True
                                Else
                                    AskMsg = "The snapshot file could not be saved."
                                    If FileControl.FileIsReadOnly(SnapshotPath) Then
                                        AskMsg = AskMsg & vbCrLf & "The destination file is read-only."
                                    End If
                                    AskMsg = AskMsg & vbCrLf & "Do you want to discard changes and continue?"

                                    UserResponse = CType(MsgBox(AskMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or
                                                         MsgBoxStyle.DefaultButton2, "Save Error"), MsgBoxResult)

                                    If (UserResponse = MsgBoxResult.No) Then
                                        ' Save error and do not continue
                                        DoCancel = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Return the result
            Return Not DoCancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Error occured trying to save
            Return False
        Finally
            Try
                ' The refresh runs only when an update was attempted or the reset dialog was
                ' shown, and only if continuing was cancelled or the caller passed AlwaysRefresh.
                ' The inner Try keeps an error here from replacing the value being returned.
                If (DataRefresh Or CheckForUnsavedChange) And (DoCancel Or AlwaysRefresh) Then
                    RefreshDisplay(False, True, True, True)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            ' Revert to the default cursor
            Cursor = Cursors.Default
        End Try

    End Function

    Public Sub ClearSubnetLookup()

        Try
            ' Afterwards m_SubnetLookup is Nothing, not an empty collection.
            If (Not m_SubnetLookup Is Nothing) Then
                m_SubnetLookup.Clear()
                m_SubnetLookup = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

End Class
