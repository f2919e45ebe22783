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

            ' Close the splash form now: the start is over, and a deferred close (the splash's
            ' own timer) never comes under Mono, whose live splash loop then stalls this window
            SplashManager.CloseSplash(True)

            ' Check if we need to display the startup form
            If GetBoolFromReg(REG_KEY_STARTSCREEN, REG_DEF_STARTSCREEN) Then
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
    ''' A box conflicts when any card's configured type differs from its detected type, or is Unknown,
    ''' or is missing from the box type's valid list. None with a matching detected None is never a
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

                            ' This runs before the type test, so a configured None card with a
                            ' different detected type is still a conflict.
                            If TestType <> AssignType Then
                                HasConflicts = True
                            Else
                                Select Case TestType
                                    Case VCSDevice.VCSDeviceInfo.CardTypes.None
                                        ' No need to do a test
                                    Case VCSDevice.VCSDeviceInfo.CardTypes.Unknown
                                        HasConflicts = True
                                    Case Else
                                        ' With no CardInfo for the box type, every non-None,
                                        ' non-Unknown card counts as a conflict.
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
                                    If VerifyDevices(VerifyTypes.UpdateChanged) = False Then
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
                                        If dbAccess.Boxes_GetForVerification(VerifyTypes.UpdateChanged, Nothing, False, PASS_TRACK.HideBadPasswd,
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
                                            If (Not DoCancel) AndAlso GetBoolFromReg(REG_KEY_UPDATE_CONFLICTS, REG_DEF_UPDATE_CONFLICTS) Then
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
                                If VerifyDevices(VerifyTypes.ResetUpdated) = False Then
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

    Private Const SNAPSHOT_EXT As String = "vsn"
    Private Const SNAPSHOT_FILTER As String = "Snapshot Files (*.vsn)|*.vsn|All Files (*.*)|*.*"

    ''' <summary>
    ''' Sets up the trackers, images, status bars and the device tree, then starts TimerStartup,
    ''' which closes the splash and offers the start screen once the window is up.
    ''' </summary>
    Private Sub frmMaine_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' Clicks are ignored until the tree and the lists are ready
            m_IgnoreClicks = True

            Me.Icon = My.Resources.BoxGray

            ColorVerified = SystemColors.WindowText
            ColorUnverified = SystemColors.GrayText

            ' Keys in the order their tab pages are shown
            m_TabKeys = New List(Of String)(New String() {TabSummary, TabHwOptions, TabProperties, TabNetwork, TabInformaCast,
                                                          TabTime, TabSystemProps, TabSerialCards, TabTalkback, TabChannels,
                                                          TabInputs, TabHybridInputs, TabRelays, TabVirtRelays, TabAuxInputs,
                                                          TabFlashers, TabSchedule, TabLedCtrl, TabVideo, TabSign, TabSerialProps,
                                                          TabStrobe, TabThreatLevels, TabSynApps, TabPolycom, TabCistera, TabGroups,
                                                          TabSIP, TabNortel, TabRouter, TabSupervision})
            m_TabCache = New Dictionary(Of String, TabPage)
            m_TreeNodes = New NodeTracker(treeHW)
            m_ListTracker = New clsListItemTracker(listHW)

            m_ViewSubnets = GetBoolFromReg(REG_KEY_VIEW_SUBNETS, REG_DEF_VIEW_SUBNETS)
            PASS_TRACK.HideBadPasswd = GetBoolFromReg(REG_KEY_HIDE_PASSWD, REG_DEF_HIDE_PASSWD)
            mnuHidePasswd.Checked = PASS_TRACK.HideBadPasswd

            BuildImageLists()
            SetupLegend()
            SetupMenuImages()
            SetupStatusStrips()
            SizeFromRegistry()

            ' The search box is WPF. Where it cannot be built the form opens without it, laid out
            ' as when its categories cannot be set.
            Try
                CreateSearchControl()
                InitializeSearchControl()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                ehSearch = Nothing
                SCItems.Panel2MinSize = 0
                SCItems.Panel2Collapsed = True
            End Try

            SetNetworkStatus()
            RefreshSecureComm(True)
            RefreshJobInfoBar()

            ' Show the devices held in the database
            SetupHWTree(True)
            SetupDisplayForNode("")
            RefreshUpdateRequired()

            SCMain.Visible = True

            ' Closes the splash and shows the start screen once the window is up
            TimerStartup.Enabled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try

    End Sub

    ''' <summary>
    ''' A user close first offers to save the open page and the pending update, reset and
    ''' snapshot; Cancel on any of them keeps the window open.
    ''' </summary>
    Private Sub frmMaine_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Dim Cancelled As Boolean

        Try
            If e.CloseReason = CloseReason.UserClosing Then
                If SaveCurrentFormData(Cancelled) = False And Cancelled = False Then
                    e.Cancel = True
                ElseIf Not CheckDataBeforeContinue(False, False, False) Then
                    e.Cancel = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the window placement for the next start and shuts the search box down.
    ''' </summary>
    Private Sub frmMaine_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        Try
            m_IgnoreClicks = True
            CloseCurrentForm()

            If m_FormTracker IsNot Nothing Then
                If m_FormTracker.Initialized = True Then
                    SaveStringToReg(REG_KEY_MAIN_WIDTH, CStr(m_FormTracker.Width))
                    SaveStringToReg(REG_KEY_MAIN_HEIGHT, CStr(m_FormTracker.Height))
                    SaveStringToReg(REG_KEY_MAIN_LEFT, CStr(m_FormTracker.Left))
                    SaveStringToReg(REG_KEY_MAIN_TOP, CStr(m_FormTracker.Top))
                    SaveStringToReg(REG_KEY_MAIN_STATE, CStr(CInt(m_FormTracker.WindowState)))
                    m_FormTracker.HaltTracker()
                End If
            End If

            SaveCurrentAutoScaleDimensions()
            SaveStringToReg(REG_KEY_MAIN_SPLIT_DIST, CStr(SCMain.SplitterDistance))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        ' Only reached when the search box was built
        If ehSearch IsNot Nothing Then RemoveSearchControl()

    End Sub

    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)

        Try
            MyBase.ScaleControl(factor, specified)

            ' Keep track of the scale for the images and offsets used by the form
            m_Scaler.AdjustCurrentFactor(factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub StatusLabelProtocols_Click(sender As Object, e As EventArgs) Handles StatusLabelProtocols.Click

        Try
            ' A right click opens the protocol menu in MouseUp instead
            If Not ProtocolContextMenu.Visible Then
                StatusToolTip.Hide(MainStatusStrip)
                mnuProtocolSettings_Click(sender, e)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub StatusLabel_MouseHover(sender As Object, e As EventArgs) Handles StatusLabelProtocols.MouseHover, StatusLabelSecure.MouseHover

        Try
            ShowStatusToolTip(CType(sender, ToolStripStatusLabel))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub StatusLabel_MouseLeave(sender As Object, e As EventArgs) Handles StatusLabelProtocols.MouseLeave, StatusLabelSecure.MouseLeave

        Try
            StatusToolTip.Hide(MainStatusStrip)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub StatusLabelSecure_Click(sender As Object, e As EventArgs) Handles StatusLabelSecure.Click

        Try
            StatusToolTip.Hide(MainStatusStrip)
            mnuSecureComm_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the label's ToolTipText just above the status strip (the strip itself shows no item
    ''' tooltips).
    ''' </summary>
    Private Sub ShowStatusToolTip(ByVal Label As ToolStripStatusLabel)

        Dim Margin As Integer

        If Len(Label.ToolTipText) > 0 Then
            Margin = m_Scaler.ScaleHeightByCurrent(20)
            StatusToolTip.Show(Label.ToolTipText, MainStatusStrip, Label.Bounds.Left, Label.Bounds.Top - Margin)
        End If

    End Sub

    Private Sub cmdJobClear_Click(sender As Object, e As EventArgs) Handles cmdJobClear.Click

        Dim sTrans As String = ""
        Dim AllOK As Boolean

        Try
            If MsgBox("Clear the current job information?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2,
                      "Clear Job Information") <> MsgBoxResult.Yes Then Exit Sub

            Cursor = Cursors.WaitCursor
            AllOK = dbAccess.Transaction_Begin(sTrans)
            If AllOK Then
                If Not dbAccess.JobInfo_DeleteAll() Then AllOK = False
                If AllOK AndAlso Not dbAccess.JobContacts_DeleteAll() Then AllOK = False
                If AllOK Then
                    AllOK = dbAccess.Transaction_Commit(sTrans)
                Else
                    dbAccess.Transaction_Rollback(sTrans)
                End If
            End If

            If AllOK Then SetSaveRequired(True)
            RefreshJobInfoBar()
            Cursor = Cursors.Default

            If Not AllOK Then
                MsgBox("The job information could not be cleared at this time.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        Catch ex As Exception
            dbAccess.Transaction_Rollback(sTrans)
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub lblJobInfo_Click(sender As Object, e As EventArgs) Handles lblJobInfo.Click

        Try
            mnuJobInfo_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Opens or folds the legend below the tree; the choice is kept for the next start.
    ''' </summary>
    Private Sub cmdLegend_Click(sender As Object, e As EventArgs) Handles cmdLegend.Click

        Try
            ShowLegend(SCLegend.Panel2Collapsed)
            SaveBoolToReg(REG_KEY_LEGEND_STATE, Not SCLegend.Panel2Collapsed)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub lvLegend_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvLegend.SelectedIndexChanged

        Try
            ' The legend only explains the tree, so nothing stays selected in it
            If lvLegend.SelectedItems.Count > 0 Then lvLegend.SelectedItems.Clear()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuExpandNode_Click(sender As Object, e As EventArgs) Handles mnuExpandNode.Click

        Try
            If treeHW.SelectedNode IsNot Nothing Then treeHW.SelectedNode.ExpandAll()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuCollapseNode_Click(sender As Object, e As EventArgs) Handles mnuCollapseNode.Click

        Try
            If treeHW.SelectedNode IsNot Nothing Then treeHW.SelectedNode.Collapse()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuCollapseChildren_Click(sender As Object, e As EventArgs) Handles mnuCollapseChildren.Click

        Try
            ' The node stays open and only its children fold up
            If treeHW.SelectedNode IsNot Nothing Then
                treeHW.BeginUpdate()
                For Each ChildNode As TreeNode In treeHW.SelectedNode.Nodes
                    ChildNode.Collapse()
                Next
                treeHW.SelectedNode.Expand()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            treeHW.EndUpdate()
        End Try

    End Sub

    Private Sub mnuExpandTree_Click(sender As Object, e As EventArgs) Handles mnuExpandTree.Click

        Try
            treeHW.ExpandAll()
            If treeHW.SelectedNode IsNot Nothing Then treeHW.SelectedNode.EnsureVisible()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuCollapseTree_Click(sender As Object, e As EventArgs) Handles mnuCollapseTree.Click

        Try
            treeHW.CollapseAll()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Switches the top level of the tree between the subnets and one Miscellaneous node.
    ''' </summary>
    Private Sub mnuViewSubnets_Click(sender As Object, e As EventArgs) Handles mnuViewSubnets.Click

        Dim Cancelled As Boolean

        Try
            If SaveCurrentFormData(Cancelled) Or Cancelled Then
                m_ViewSubnets = Not m_ViewSubnets
                mnuViewSubnets.Checked = m_ViewSubnets
                SaveBoolToReg(REG_KEY_VIEW_SUBNETS, m_ViewSubnets)

                ClearSubnetLookup()
                RefreshDisplay(True, True, False, True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuRebuildTree_Click(sender As Object, e As EventArgs) Handles mnuRebuildTree.Click

        Dim Cancelled As Boolean

        Try
            If SaveCurrentFormData(Cancelled) Or Cancelled Then
                Cursor = Cursors.WaitCursor
                ClearSubnetLookup()
                RefreshDisplay(True, True, True, True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Clears the devices and the data they share (the auto-cleared local tool data too) for a new
    ''' job. With CheckData, unsaved work is offered for saving first; False means nothing was
    ''' cleared because the user cancelled, or clearing failed.
    ''' </summary>
    Private Function PerformNewFile(CheckData As Boolean) As Boolean

        Dim Cancelled As Boolean
        Dim AllOK As Boolean
        Dim sTrans As String = ""
        Dim StoreIgnore As Boolean = m_IgnoreClicks

        Try
            If CheckData Then
                If SaveCurrentFormData(Cancelled) = False And Cancelled = False Then Return False
                If Not CheckDataBeforeContinue(False, True, True) Then Return False
            End If

            Cursor = Cursors.WaitCursor
            m_IgnoreClicks = True
            CloseCurrentForm()

            AllOK = dbAccess.Transaction_Begin(sTrans)
            If AllOK Then
                If Not dbAccess.Boxes_DeleteAll(True) Then AllOK = False
                If Not ClearLocalToolData() Then AllOK = False
                If AllOK Then
                    AllOK = dbAccess.Transaction_Commit(sTrans)
                Else
                    dbAccess.Transaction_Rollback(sTrans)
                End If
            End If

            ' The job starts without a snapshot file
            m_SnapshotFile = ""
            m_SnapshotVers = ""
            m_SnapshotProvider = VoipDataAccess.DataCommon.DataProviders.SQLite
            m_UpdateRequired = False
            m_ResetRequired = False
            SetSaveRequired(False)

            ClearSubnetLookup()
            RefreshDisplay(True, True, True, True)
            RefreshJobInfoBar()
            RefreshSecureComm(True)

            If Not AllOK Then
                Cursor = Cursors.Default
                MsgBox("The current data could not be completely cleared.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If

            Return AllOK
        Catch ex As Exception
            dbAccess.Transaction_Rollback(sTrans)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_IgnoreClicks = StoreIgnore
            Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Loads a snapshot file (asked for when FilePath is empty) in place of the current data: the
    ''' file is converted into a copy of the default database, which then replaces the system
    ''' database. With CheckData, unsaved work is offered for saving first.
    ''' </summary>
    Private Function PerformOpenFile(CheckData As Boolean, FilePath As String) As Boolean

        Dim Cancelled As Boolean
        Dim Loaded As Boolean
        Dim ErrMsg As String = ""
        Dim TmpFile As String = ""
        Dim Provider As VoipDataAccess.DataCommon.DataProviders
        Dim StoreIgnore As Boolean = m_IgnoreClicks

        Try
            If CheckData Then
                If SaveCurrentFormData(Cancelled) = False And Cancelled = False Then Return False
                If Not CheckDataBeforeContinue(False, True, True) Then Return False
            End If

            If Len(FilePath) = 0 Then
                Using OFD As New OpenFileDialog
                    OFD.Title = "Open Snapshot"
                    OFD.Filter = SNAPSHOT_FILTER
                    OFD.InitialDirectory = GetFilePathFromReg(REG_KEY_SNAP_PATH, PATH_DOCS)
                    If OFD.ShowDialog(Me) <> DialogResult.OK Then Return False
                    FilePath = OFD.FileName
                End Using
                SaveFilePathToReg(REG_KEY_SNAP_PATH, FilePath)
            End If

            Cursor = Cursors.WaitCursor
            m_IgnoreClicks = True

            Provider = GetSnapshotProvider(FilePath)
            TmpFile = IO.Path.GetTempFileName

            Using Converter As New VoipDataAccess.DBConvert(DEVINFO, ALLOW_SECURITY)
                Loaded = Converter.ConvertDB(FilePath, Provider, TmpFile, DEFAULT_DB, DB_PASSWD,
                                             New HashSet(Of VoipDataAccess.DBConvert.DataFlags),
                                             Threading.CancellationToken.None, ErrMsg)
            End Using

            If Loaded Then
                CloseCurrentForm()

                ' The open connection keeps the tool-active flag; it is set again on the new file
                dbAccess.Disconnect(False)
                Loaded = FileControl.CopyFile(TmpFile, SYSTEM_DB)
                If Not dbAccess.Connect() Then
                    Loaded = False
                    ErrMsg = "Unable to connect to the system database."
                Else
                    dbAccess.DBInfo_SetToolActive(True)
                End If

                If Loaded Then
                    m_SnapshotFile = FilePath
                    m_SnapshotProvider = Provider
                    m_UpdateRequired = False
                    m_ResetRequired = False
                    SetSaveRequired(False)
                End If

                ClearSubnetLookup()
                RefreshDisplay(True, True, True, True)
                RefreshJobInfoBar()
                RefreshSecureComm(True)
            End If

            If Not Loaded Then
                Cursor = Cursors.Default
                If Len(ErrMsg) = 0 Then ErrMsg = "The file could not be read."
                MsgBox("The snapshot file could not be opened." & vbCrLf & vbCrLf & ErrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Open Error")
            End If

            Return Loaded
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Len(TmpFile) > 0 Then FileControl.RemoveFile(TmpFile)
            m_IgnoreClicks = StoreIgnore
            Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Writes the current data to the snapshot file: the open one, or one chosen by the user for
    ''' Save As, a new job, or a snapshot opened from the older (Access) format. Cancelled is set
    ''' when the user closes the file dialog; SnapshotPath returns the file written to.
    ''' </summary>
    Private Function PerformSaveSnapshot(SaveAs As Boolean, ByRef Cancelled As Boolean, ByRef SnapshotPath As String) As Boolean

        Dim Saved As Boolean

        Try
            Cancelled = False
            SnapshotPath = m_SnapshotFile

            If SaveAs OrElse Len(SnapshotPath) = 0 OrElse m_SnapshotProvider <> VoipDataAccess.DataCommon.DataProviders.SQLite Then
                SFD1.Title = "Save Snapshot"
                SFD1.Filter = SNAPSHOT_FILTER
                SFD1.DefaultExt = SNAPSHOT_EXT
                SFD1.OverwritePrompt = True
                SFD1.InitialDirectory = GetFilePathFromReg(REG_KEY_SNAP_PATH, PATH_DOCS)
                SFD1.FileName = ""
                If Len(SnapshotPath) > 0 Then SFD1.FileName = IO.Path.GetFileNameWithoutExtension(SnapshotPath)

                If SFD1.ShowDialog(Me) <> DialogResult.OK Then
                    Cancelled = True
                    Return False
                End If

                SnapshotPath = SFD1.FileName
                SaveFilePathToReg(REG_KEY_SNAP_PATH, SnapshotPath)
            End If

            If FileControl.FileIsReadOnly(SnapshotPath) Then Return False

            Cursor = Cursors.WaitCursor

            ' Closing the connection writes its journal into the database file, so the copy holds
            ' every change
            dbAccess.Disconnect(False)
            Try
                Saved = FileControl.CopyFile(SYSTEM_DB, SnapshotPath)
            Finally
                If Not dbAccess.Connect() Then Saved = False
            End Try

            If Saved Then
                m_SnapshotFile = SnapshotPath
                m_SnapshotProvider = VoipDataAccess.DataCommon.DataProviders.SQLite
                m_SnapshotVers = WhoAmIVers.ToString
                SetSaveRequired(False)
            End If

            Return Saved
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Snapshots written by this tool are SQLite files; any other file is an older Access one.
    ''' </summary>
    Private Function GetSnapshotProvider(FilePath As String) As VoipDataAccess.DataCommon.DataProviders

        Dim Header(15) As Byte

        Try
            Using fs As New IO.FileStream(FilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                If fs.Read(Header, 0, Header.Length) = Header.Length AndAlso
                   System.Text.Encoding.ASCII.GetString(Header, 0, 15) = "SQLite format 3" Then
                    Return VoipDataAccess.DataCommon.DataProviders.SQLite
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return VoipDataAccess.DataCommon.DataProviders.MSAccess

    End Function

    ''' <summary>
    ''' Sends the stored settings to the devices of UpdateType: those with changes, all, or the
    ''' SelectedMacs. Unless SkipChecks (the caller already saved, verified and checked
    ''' conflicts), the open page is saved, the devices are verified, conflicts are checked and the
    ''' user confirms. With AskReset, devices left needing a reset are offered one afterwards
    ''' (ResetShown). DoCancel is set when the user cancelled, SaveStopped when the update did not
    ''' complete. Returns True when the update ran to completion.
    ''' </summary>
    Private Function PerformSystemUpdate(UpdateType As UpdateTypes, SelectedMacs As HashSet(Of String), SkipChecks As Boolean,
                                         ShowReplace As Boolean, AskReset As Boolean, ByRef DoCancel As Boolean,
                                         ByRef SaveStopped As Boolean, ByRef ResetShown As Boolean) As Boolean

        Dim Cancelled As Boolean
        Dim HasConflicts As Boolean
        Dim Updated As Boolean
        Dim VerifyType As VerifyTypes

        Try
            DoCancel = False
            SaveStopped = False
            ResetShown = False

            Select Case UpdateType
                Case UpdateTypes.UpdateAll
                    VerifyType = VerifyTypes.UpdateAll
                Case UpdateTypes.UpdateSelected
                    VerifyType = VerifyTypes.UpdateSelected
                Case Else
                    VerifyType = VerifyTypes.UpdateChanged
            End Select

            If Not SkipChecks Then
                If SaveCurrentFormData(Cancelled) = False And Cancelled = False Then
                    DoCancel = True
                    Return False
                End If
                RefreshDisplay(False, False, False, True)

                If Not VerifyDevices(VerifyType, SelectedMacs) Then
                    DoCancel = True
                    Return False
                End If

                If GetBoolFromReg(REG_KEY_UPDATE_CONFLICTS, REG_DEF_UPDATE_CONFLICTS) Then
                    Cursor = Cursors.WaitCursor
                    CheckForAllConflicts(Me, True, False, HasConflicts)
                    Cursor = Cursors.Default
                    If HasConflicts Then
                        If MsgBox("Conflicts exist that should be resolved before performing an update.  Continue to update " &
                                  "without resolving the conflicts?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or
                                  MsgBoxStyle.DefaultButton2, "Update Despite Conflicts") <> MsgBoxResult.Yes Then
                            DoCancel = True
                            Return False
                        End If
                    End If
                End If

                If GetBoolFromReg(REG_KEY_UPDATE_CONFIRM, REG_DEF_UPDATE_CONFIRM) Then
                    If MsgBox("Send the settings to the devices now?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                              "Confirm Update") <> MsgBoxResult.Yes Then
                        DoCancel = True
                        Return False
                    End If
                End If
            End If

            Dim UpdateForm As New frmUpdate With {.ShowReplace = ShowReplace}
            UpdateForm.SetUpdateType(VerifyType, SelectedMacs)
            UpdateForm.ShowDialog()
            DoCancel = UpdateForm.Canceled
            Updated = UpdateForm.UpdateResult
            UpdateForm.Dispose()

            If Not Updated Then SaveStopped = True

            If Updated AndAlso AskReset AndAlso dbAccess.Boxes_AnyRequireReset(True, True) Then
                If MsgBox("Updated devices require a reset.  Reset these devices now?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                          "Reset Required") = MsgBoxResult.Yes Then
                    ResetShown = True
                    Dim ResetForm As New frmReset With {.ShowReplace = ShowReplace}
                    ResetForm.SetResetUpdated()
                    ResetForm.ShowDialog()
                    ResetForm.Dispose()
                End If
            End If

            Return Updated
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Opens the replacement of devices, for MacNum alone when given. Replaced devices are shown
    ''' again and, when the form asks for it, the changed devices are updated.
    ''' </summary>
    Private Function PerformReplaceDevices(MacNum As String) As Boolean

        Dim Replaced As Boolean
        Dim UpdateAll As Boolean
        Dim DoCancel As Boolean, SaveStopped As Boolean, ResetShown As Boolean

        Try
            Cursor = Cursors.Default

            Dim ReplaceForm As New frmReplaceDevices
            ReplaceForm.SingleMac = MacNum
            ReplaceForm.ShowDialog()
            Replaced = (ReplaceForm.ReplaceMacs IsNot Nothing AndAlso ReplaceForm.ReplaceMacs.Count > 0)
            UpdateAll = ReplaceForm.UpdateAllChanged
            ReplaceForm.Dispose()

            If Replaced Then
                SetSaveRequired(True)
                RefreshDisplay(True, True, True, True)

                If UpdateAll AndAlso dbAccess.Boxes_AnyRequireUpdate(False, True) Then
                    PerformSystemUpdate(UpdateTypes.UpdateChanged, Nothing, False, True, True, DoCancel, SaveStopped, ResetShown)
                    RefreshDisplay(False, True, True, True)
                End If
            End If

            Return Replaced
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

End Class
