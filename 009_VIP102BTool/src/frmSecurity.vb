Imports Nortavio.Common
Imports VoipShell
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

''' <summary>
''' Dialog for turning system security on or off and for editing the security defaults, secure users
''' and leftover device and group settings. Every database change runs inside one transaction, and
''' the main window is refreshed once when the dialog closes.
''' </summary>
Friend Class frmSecurity

    ''' <summary>
    ''' List item keys for users are this prefix plus the SecureID. For example, SecureID 17 gives
    ''' the key "U17". ExtractSecureID reverses this, so both must use the same prefix.
    ''' </summary>
    Private Const UserPrefix As String = "U"

    ''' <summary>
    ''' Records the direction of the last length change the user confirmed. A second change in the
    ''' same direction is then accepted without asking again.
    ''' </summary>
    Private Enum LengthMsgTypes As Integer
        None = 0
        Increase = 1
        Decrease = 2
    End Enum

    ''' <summary>
    ''' Set while code fills controls itself, so the change handlers do not treat programmatic
    ''' selections as user edits or raise length prompts.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Raised by any edit on the Defaults tab. It is cleared only by SetDefaultsTabNotChanged, so
    ''' toggling a box back to its old value still counts as a change.
    ''' </summary>
    Private m_DefaultsChanged As Boolean
    Private m_PinLengthChanged As Boolean
    Private m_PasswdLengthChanged As Boolean
    Private m_MainNeedsRefresh As Boolean      'true if a change was made that affects the main page
    ''' <summary>
    ''' These hold the lengths last read from or saved to the database. The length prompts compare
    ''' new selections against these values, not against the previous selection.
    ''' </summary>
    Private m_CurrPinLength As Integer
    Private m_CurrPasswdLength As Integer
    Private m_LastPinMsg As LengthMsgTypes
    Private m_LastPasswdMsg As LengthMsgTypes
    Private m_Scaler As New GuiScaler
    Private m_UsersSorter As clsListViewSorter = Nothing
    Private m_DeviceSorter As clsListViewSorter = Nothing
    ''' <summary>
    ''' Shared so the selected tab is remembered across instances of the dialog and restored the
    ''' next time it opens.
    ''' </summary>
    Private Shared m_LastTabName As String = ""

    ''' <summary>
    ''' This can run before Load. The image list built here is reused by Load, which only builds one
    ''' when SmallImageList is still Nothing.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        'Overridden to scale the form and it's contents by the appropriate scaling factor.
        Try
            'Scale for the current DPI.  (Response and Cancel will automatically be included)
            MyBase.ScaleControl(factor, specified)
            ' Record the factor before BuildImageList below, which scales the icons by the
            ' scaler's current factor.
            m_Scaler.AdjustCurrentFactor(factor)
            'Scale the users sub-tab
            GuiScaler.ScaleListViewColumns(lvUsers, factor)
            'Scale the residential devices tab
            GuiScaler.ScaleListViewColumns(lvDevice, factor)
            'Scale the residential groups tab
            GuiScaler.ScaleListViewColumns(lvGroups, factor)
            'Scale the Tab Control itself
            GuiScaler.ScaleTabControlPadding(TabControl1, factor)
            'Build the image list we need to populate the Listview
            BuildImageList()
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmSecurity_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Suppress change handlers while the combos are filled and the stored settings are
            ' loaded.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.LockIcon
            ' Baseline of 4 matches the value FillCombos preselects. LoadDefaultSettings replaces
            ' it with the stored length.
            m_CurrPinLength = 4
            m_CurrPasswdLength = 4
            m_LastPinMsg = LengthMsgTypes.None
            m_LastPasswdMsg = LengthMsgTypes.None
            ' Users are sorted by description, ascending, until a column header is clicked.
            m_UsersSorter = New clsListViewSorter(chDesc.Index, SortOrder.Ascending, False, False)
            m_DeviceSorter = New clsListViewSorter

            If lvUsers.SmallImageList Is Nothing Then
                'Build the image list we need to populate the Listview
                BuildImageList()
            End If

            'Check for firmware support
            CheckForSupportingDevices()

            'Fill the combo boxes
            FillCombos()
            'Load the data
            LoadData()
            'Select the last selected tab
            SelectLastTab()

        Catch ex As Exception
            ' Load errors are only traced. The form still opens with whatever was loaded.
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            'Initialize tab change states
            SetDefaultsTabNotChanged()
            ' Cleared in Finally even after a failure, so closing the form does not offer to save
            ' defaults the user never touched.
            m_IgnoreClicks = False
        End Try

    End Sub

    Private Sub frmSecurity_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Asks about unsaved defaults. Cancel, or declining to continue after a failed save,
            ' keeps the form open.
            If Not (CheckSaveDefaults(True, True)) Then
                e.Cancel = True
            ElseIf m_MainNeedsRefresh Then
                'Any previous update requires a refresh so do it one time now
                Me.Cursor = Cursors.WaitCursor
                ' The main window is refreshed once here for every change made in the dialog,
                ' rather than after each change.
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'Button: Close Form 
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            ' Pending defaults are saved without asking. FormClosing then finds the flags cleared
            ' and does not ask a second time.
            If CheckSaveDefaults(False, True) Then
                Me.Close()
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Button: Add a secure user
    Private Sub cmdAddUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddUser.Click
        Dim UserDlg As frmUser
        Dim UserRec As dbSecureUser
        Try

            Me.Cursor = Cursors.WaitCursor
            UserDlg = New frmUser
            ' Edit passes the existing record here, while add passes Nothing. After OK, SecureUser
            ' is read back as the result.
            UserDlg.SecureUser = Nothing
            UserDlg.ShowDialog(Me)
            If (UserDlg.DialogResult = Windows.Forms.DialogResult.OK) Then
                If (UserDlg.UserChanged) Then
                    'Notify of a needed refresh
                    m_MainNeedsRefresh = True
                    'Add the new user to the list
                    UserRec = UserDlg.SecureUser
                    ' With no record returned, the whole list is reloaded from the database so it
                    ' still shows the change.
                    If (UserRec Is Nothing) Then
                        'Load the list
                        LoadUsers()
                    Else
                        'Add the user to the list
                        AddUserToList(UserRec, True, True)
                    End If
                End If
            End If
            UserDlg.Dispose()
            UserDlg = Nothing

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default

        End Try
    End Sub

    'Button: Delete a secure user
    Private Sub cmdDeleteUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteUser.Click
        Dim strMsg As String
        Dim fCommit As Boolean
        Dim fCompleted As Boolean
        Dim strUser As String
        Dim SecureID As Integer
        ' An unset MsgBoxResult is 0, which is never Yes. The error message in Finally therefore
        ' appears only after the user confirmed.
        Dim Response As MsgBoxResult = Nothing
        Dim strTrans As String = ""
        Try
            fCommit = False
            ' Only the first selected item is used. LoadUsers turns MultiSelect off.
            If (lvUsers.SelectedItems.Count > 0) Then
                'Verify deletion
                Dim uListItem As ListViewItem = lvUsers.SelectedItems.Item(0)
                'Extract the SecureID from the key that is stored in the list
                SecureID = ExtractSecureID(uListItem.Name)
                strUser = uListItem.SubItems(chDesc.Index).Text
                ' A key that does not parse gives 0. Nothing is deleted and no message is shown.
                If (SecureID > 0) Then
                    If (Len(strUser) > 0) Then
                        strMsg = "Delete '" & strUser & "' and their settings from the system?"
                    Else
                        strMsg = "Delete the selected user and their settings from the system?"
                    End If
                    'Delete the secure ID
                    Response = CType(MsgBox(strMsg, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, MsgBoxStyle), _
                                        "Delete User"), MsgBoxResult)
                    If (Response = MsgBoxResult.Yes) Then
                        'Delete
                        fCompleted = True
                        Me.Cursor = Cursors.WaitCursor
                        'Starts the transaction.
                        If (dbAccess.Transaction_Begin(strTrans) = False) Then
                            fCompleted = False
                        Else
                            'Delete the user entry
                            If (fCompleted) Then
                                If (dbAccess.SecureUsers_Delete(SecureID) = False) Then
                                    fCompleted = False
                                End If
                            End If
                            'Delete the SecureID from the table
                            If (fCompleted) Then
                                ' The SecureID row is removed after the user row that refers to
                                ' it.
                                If (dbAccess.SecureIDS_DeleteID(SecureID) = False) Then
                                    fCompleted = False
                                End If
                            End If
                            'Synchronize secure group/ID mappings
                            If (fCompleted) Then
                                ' Group/ID mappings are synchronized after both rows are gone, so
                                ' they no longer include the deleted ID.
                                If (dbAccess.Security_Synchronize_Mappings() = False) Then
                                    fCompleted = False
                                End If
                            End If
                            'Set the SecureStamp
                            If (fCompleted) Then
                                ' Devices are stamped first. The next call marks updates required
                                ' based on that stamp, so the order matters.
                                If (dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureSource) = False) Then
                                    fCompleted = False
                                End If
                            End If
                            'Set update required
                            If (fCompleted) Then
                                If (dbAccess.Boxes_SetUpdateRequiredForSecureStamp() = False) Then
                                    fCompleted = False
                                End If
                            End If
                            'Was the transaction successful
                            If (Not fCompleted) Then
                                'Rollback
                                dbAccess.Transaction_Rollback()
                            Else
                                'Completes the transaction
                                fCommit = dbAccess.Transaction_Commit
                                ' The list row is removed only after the commit succeeds, so a
                                ' failed delete leaves the row in place.
                                If (fCommit) Then
                                    'Notify of a refresh
                                    m_MainNeedsRefresh = True
                                    'Delete the image from the list
                                    uListItem.Remove()
                                    'Select the next item for editing
                                    If (lvUsers.Items.Count > 0) Then
                                        ' After removal there may be no focused item, so it is
                                        ' checked before selecting.
                                        If (lvUsers.FocusedItem IsNot Nothing) Then
                                            lvUsers.FocusedItem.Selected = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            fCompleted = False
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            ' This covers a failed begin, a failed step, a failed commit and an exception, but
            ' only once the user answered Yes.
            If (Response = MsgBoxResult.Yes AndAlso Not fCommit) Then
                strMsg = "Errors occurred and the user could not be deleted at this time."
                MsgBox(strMsg, MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    'Button: Delete all secure users
    Private Sub cmdDeleteAllUser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteAllUser.Click
        Dim fCommit As Boolean
        Dim fCompleted As Boolean
        Dim Response As MsgBoxResult
        Dim strTrans As String = ""
        Try
            fCommit = False
            ' Nothing is asked or deleted when the list is already empty. DefaultButton2 makes No
            ' the default answer.
            If (lvUsers.Items.Count > 0) Then
                'Verify deletion
                Response = MsgBox("Delete ALL users and their settings from the system?", CType(MsgBoxStyle.Exclamation + _
                                MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Delete All Users")
                If (Response = MsgBoxResult.Yes) Then
                    'Delete
                    fCompleted = True
                    Me.Cursor = Cursors.WaitCursor
                    'Starts the transaction.
                    If (dbAccess.Transaction_Begin(strTrans) = False) Then
                        fCompleted = False
                    Else
                        'Delete all user entries
                        If (fCompleted) Then
                            If (dbAccess.SecureUsers_DeleteAll() = False) Then
                                fCompleted = False
                            End If
                        End If
                        'Delete all user SecureIDs from the table
                        If (fCompleted) Then
                            ' Only secure IDs of the User type are removed. IDs of other types
                            ' stay.
                            If (dbAccess.SecureIDS_DeleteType(DeviceEnums.SecureTypes.User) = False) Then
                                fCompleted = False
                            End If
                        End If
                        'Synchronize secure group/ID mappings
                        If (fCompleted) Then
                            If (dbAccess.Security_Synchronize_Mappings() = False) Then
                                fCompleted = False
                            End If
                        End If
                        'Set the SecureStamp
                        If (fCompleted) Then
                            If (dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureSource) = False) Then
                                fCompleted = False
                            End If
                        End If
                        'Set update required
                        If (fCompleted) Then
                            If (dbAccess.Boxes_SetUpdateRequiredForSecureStamp() = False) Then
                                fCompleted = False
                            End If
                        End If
                        'Was the transaction successful
                        If (Not fCompleted) Then
                            'Rollback
                            dbAccess.Transaction_Rollback()
                        Else
                            'Completes the transaction
                            fCommit = dbAccess.Transaction_Commit
                            If (fCommit) Then
                                'Notify of a refresh
                                m_MainNeedsRefresh = True
                                'Delete all items from the list
                                lvUsers.Items.Clear()
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            fCompleted = False
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            If (Response = MsgBoxResult.Yes AndAlso Not fCommit) Then
                MsgBox("Errors occurred and the users could not be deleted at this time.", _
                       MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    'Button: Select all devices data
    Private Sub cmdDeviceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeviceAll.Click
        Try
            'Set every item to be checked
            For Each ListItem As ListViewItem In lvDevice.Items
                ' This only changes check marks. Nothing is written until Delete is pressed.
                ListItem.Checked = True
            Next

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Button: Delete selected device data
    Private Sub cmdDeviceDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeviceDelete.Click
        Dim strMac As String
        Dim fComplete As Boolean
        Dim fHasSlots As Boolean
        Dim strTrans As String = ""
        Try
            fComplete = True
            ' Delete works on checked rows, not on selected rows.
            If (lvDevice.CheckedItems.Count > 0) Then
                If (MsgBox("Delete security settings for the selected devices?", CType(MsgBoxStyle.Exclamation + _
                    MsgBoxStyle.YesNo, MsgBoxStyle), "Delete Settings") = _
                    MsgBoxResult.Yes) Then
                    'Delete
                    Me.Cursor = Cursors.WaitCursor
                    'Starts the transaction.
                    If (dbAccess.Transaction_Begin(strTrans) = False) Then
                        fComplete = False
                    Else
                        '==============================================================
                        'First step, delete the data.  Mark the synch stamp
                        '==============================================================
                        'Delete data for all checked items
                        If (fComplete) Then
                            ' The first failing device stops the loop, and the rollback below
                            ' undoes any devices already deleted.
                            For Each ListItem As ListViewItem In lvDevice.Items
                                'If this item is checked delete the device's settings
                                If (ListItem.Checked) Then
                                    'Get the MAC number
                                    strMac = ListItem.Name
                                    If (dbAccess.SecureBoxes_DeleteMain(strMac, fHasSlots) = False) Then
                                        fComplete = False
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        'Synchronize secure group/ID mappings
                        If (fComplete) Then
                            ' Synchronize once, after all checked devices are deleted, within the
                            ' same transaction.
                            If (dbAccess.Security_Synchronize("", True) = False) Then
                                fComplete = False
                            End If
                        End If
                        '==============================================================
                        'Second step, complete the operation and reload the data
                        '==============================================================
                        If Not (fComplete) Then
                            'Rollback
                            dbAccess.Transaction_Rollback()
                        ElseIf Not dbAccess.Transaction_Commit Then
                            fComplete = False
                        Else
                            'Notify of a refresh
                            m_MainNeedsRefresh = True
                            'Reload the listview
                            LoadDeviceCleanup()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'Button: Reset selected device data
    Private Sub cmdDeviceNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeviceNone.Click
        Try
            'Set every item to be unchecked
            For Each ListItem As ListViewItem In lvDevice.Items
                ListItem.Checked = False
            Next

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Button: Edit secure user
    Private Sub cmdEditUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditUser.Click
        Dim fHaveData As Boolean
        Dim nSecureID As Integer
        Dim nImageIndex As Integer
        Dim uListItem As ListViewItem
        Dim UserDlg As frmUser
        Dim UserRec As dbSecureUser = Nothing
        Try
            ' Edit works on the first selected item only. Enter and double-click route here too.
            If (lvUsers.SelectedItems.Count > 0) Then
                fHaveData = False
                Me.Cursor = Cursors.WaitCursor
                uListItem = lvUsers.SelectedItems.Item(0)
                nSecureID = ExtractSecureID(uListItem.Name)
                'Retrieve the current vaules
                If (nSecureID > 0) Then
                    ' The record is read fresh from the database rather than from the list row.
                    If (dbAccess.SecureUsers_GetItem(nSecureID, UserRec)) Then
                        If Not (UserRec Is Nothing) Then
                            fHaveData = True
                        End If
                    End If
                End If
                If (fHaveData = False) Then
                    ' The cursor is reset before the message box so it does not stay busy while
                    ' the box is open.
                    Me.Cursor = Cursors.Default
                    MsgBox("The settings for the selected user could not be retrieved at this time.", MsgBoxStyle.Exclamation, "Data Error")
                    Exit Sub
                End If

                'Allow the user to change the info
                UserDlg = New frmUser
                UserDlg.SecureUser = UserRec
                UserDlg.ShowDialog(Me)

                If (UserDlg.DialogResult = Windows.Forms.DialogResult.OK) Then
                    If (UserDlg.UserChanged) Then
                        'Notify of a needed refresh
                        m_MainNeedsRefresh = True
                        'Update the dataobject
                        UserRec = UserDlg.SecureUser
                        If (UserRec Is Nothing) Then
                            'Load the list
                            LoadUsers()
                        Else
                            'Update the list
                            lvUsers.ListViewItemSorter = Nothing
                            nImageIndex = SecurityImages.GetUserIndex(UserRec.SuperSource)
                            'Update
                            uListItem.SubItems(chDesc.Index).Text = UserRec.UserDesc
                            uListItem.SubItems(chType.Index).Text = DeviceInfo.GetUserTypeDesc(UserRec.UserType)
                            uListItem.SubItems(chPIN.Index).Text = UserRec.PinNum
                            uListItem.ImageIndex = nImageIndex
                            ' The image index is kept in the Tag as well as in ImageIndex.
                            ' AddUserToList does the same, so both paths must keep them in step.
                            uListItem.SubItems(chImage.Index).Tag = nImageIndex
                            'Sort by the currently selected column
                            m_UsersSorter.SortListView(lvUsers)
                            'Scroll to this position
                            uListItem.EnsureVisible()
                        End If
                    End If
                End If
                UserDlg.Dispose()
                UserDlg = Nothing
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'Button: Set all dialing to be legal
    Private Sub cmdGlobalAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGlobalAll.Click
        Dim fCommit As Boolean
        Dim fCompleted As Boolean
        Dim fMakeDefault As Boolean
        Dim strTrans As String = ""
        Dim Response As MsgBoxResult = Nothing
        Try
            '==============================================================
            'This action does not change the default settings unless specified.
            '==============================================================
            fCommit = False
            fCompleted = True
            ' The checkbox decides whether this change also becomes the default for new items.
            ' When it is checked, the defaults are reloaded after the commit.
            fMakeDefault = chkGlobalDefault.Checked
            Response = CType(MsgBox("All dialing will initially be allowed in this system.  " & _
                                    "Individual items may then be modified to enforce " & _
                                    "restrictions.  Do you want to continue?", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + _
                                    MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Allow All Dialing"), MsgBoxResult)
            ' Exit Sub still runs Finally. Response is not Yes, so no error message is shown.
            If (Response <> MsgBoxResult.Yes) Then Exit Sub

            Me.Cursor = Cursors.WaitCursor
            'Starts the transaction.
            If (dbAccess.Transaction_Begin(strTrans) = False) Then
                fCompleted = False
            Else
                '==============================================================
                'First step, change the relations data.  Mark the synch stamp
                '==============================================================
                'Change the setting and destroy any previous actions
                If (fCompleted) Then
                    ' Replaces every existing permission with "allowed", inside the transaction.
                    If (dbAccess.Security_ToggleAllAllowed(fMakeDefault) = False) Then
                        fCompleted = False
                    End If
                End If
                '==============================================================
                'Second step, complete the operation and reload the data
                '==============================================================
                If Not (fCompleted) Then
                    'Rollback
                    dbAccess.Transaction_Rollback()
                Else
                    'Completes the transaction
                    fCommit = dbAccess.Transaction_Commit
                    If (fCommit) Then
                        'Notify of a needed refresh
                        m_MainNeedsRefresh = True

                        'First get new default system data
                        If (fMakeDefault) Then
                            ' A failed reload after the commit sets fCompleted but shows no error.
                            ' The data is already saved, and the message depends only on fCommit.
                            If (LoadDefaultSettings() = False) Then
                                fCompleted = False
                            End If
                        End If

                        'Reload users data
                        If LoadUsers() = False Then fCompleted = False
                    End If
                End If
            End If

        Catch ex As Exception
            fCompleted = False
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            If Response = MsgBoxResult.Yes AndAlso Not fCommit Then
                MsgBox("Changes to allow all dialing could not be made at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    'Button: Set all dialing to be unchecked
    Private Sub cmdGlobalNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGlobalNone.Click
        Dim fCommit As Boolean
        Dim fCompleted As Boolean
        Dim fMakeDefault As Boolean
        Dim strTrans As String = ""
        Dim Response As MsgBoxResult = Nothing

        Try
            '==============================================================
            'This action does not change the default settings unless specified.
            '==============================================================
            fCommit = False
            fCompleted = True
            ' The checkbox decides whether this change also becomes the default for new items.
            fMakeDefault = chkGlobalDefault.Checked
            Response = CType(MsgBox("All dialing will initially be prevented in this system.  " & _
                                     "Individual items may then be modified to ease " & _
                                     "restrictions.  Do you want to continue?", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + _
                                     MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Prevent All Dialing"), MsgBoxResult)
            ' Exit Sub still runs Finally. Response is not Yes, so no error message is shown.
            If (Response <> MsgBoxResult.Yes) Then Exit Sub


            Me.Cursor = Cursors.WaitCursor
            'Starts the transaction.
            If (dbAccess.Transaction_Begin(strTrans) = False) Then
                fCompleted = False
            Else
                '==============================================================
                'First step, change the relations data.  Mark the synch stamp
                '==============================================================
                'Change the setting and destroy any previous actions
                If (fCompleted) Then
                    ' Replaces every existing permission with "prevented", inside the transaction.
                    If (dbAccess.Security_ToggleAllPrevented(fMakeDefault) = False) Then
                        fCompleted = False
                    End If
                End If
                '==============================================================
                'Second step, complete the operation and reload the data
                '==============================================================
                If Not (fCompleted) Then
                    'Rollback
                    dbAccess.Transaction_Rollback()
                Else
                    'Completes the transaction
                    fCommit = dbAccess.Transaction_Commit
                    If (fCommit) Then
                        'Notify a refresh is needed
                        m_MainNeedsRefresh = True

                        'First get new default system data
                        If (fMakeDefault) Then
                            ' As with allow-all, a failed reload after the commit shows no error.
                            If (LoadDefaultSettings() = False) Then
                                fCompleted = False
                            End If
                        End If

                        'Reload users data
                        If LoadUsers() = False Then fCompleted = False
                    End If
                End If
            End If

        Catch ex As Exception
            fCompleted = False
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            If Response = MsgBoxResult.Yes AndAlso Not fCommit Then
                MsgBox("Changes to prevent all dialing could not be made at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    'Button: Select all groups data
    Private Sub cmdGroupsAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGroupsAll.Click
        Try
            'Set every item to be checked
            For Each ListItem As ListViewItem In lvGroups.Items
                ' This only changes check marks. Nothing is written until Delete is pressed.
                ListItem.Checked = True
            Next

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Button: Delete selected groups data
    Private Sub cmdGroupsDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGroupsDelete.Click
        Dim strSecureGroup As String
        Dim fComplete As Boolean
        Dim strTrans As String = ""
        Try
            fComplete = True
            If (lvGroups.CheckedItems.Count > 0) Then
                If (MsgBox("Delete security settings for the selected groups?", CType(MsgBoxStyle.Exclamation + _
                    MsgBoxStyle.YesNo, MsgBoxStyle), "Delete Settings") = _
                    MsgBoxResult.Yes) Then
                    'Get data
                    Me.Cursor = Cursors.WaitCursor
                    'Starts the transaction.
                    If (dbAccess.Transaction_Begin(strTrans) = False) Then
                        fComplete = False
                    Else
                        '==============================================================
                        'First step, remove the relations. Mark the synch stamp
                        '==============================================================
                        'Delete data for all checked items
                        If (fComplete) Then
                            ' The first failing group stops the loop. The rollback undoes groups
                            ' already deleted.
                            For Each ListItem As ListViewItem In lvGroups.Items
                                'If this item is checked delete the group settings
                                If (ListItem.Checked) Then
                                    'Get the group string
                                    strSecureGroup = ListItem.Name
                                    If (dbAccess.SecureGroups_Delete(strSecureGroup) = False) Then
                                        fComplete = False
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        'Set the SecureStamp
                        If (fComplete) Then
                            ' Stamp first, then mark updates required for stamped devices, so the
                            ' order matters.
                            If (dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureSource) = False) Then
                                fComplete = False
                            End If
                        End If
                        'Set update required
                        If (fComplete) Then
                            If (dbAccess.Boxes_SetUpdateRequiredForSecureStamp() = False) Then
                                fComplete = False
                            End If
                        End If
                        '==============================================================
                        'Second step, complete the operation and reload the data
                        '==============================================================
                        If Not (fComplete) Then
                            'Rollback
                            dbAccess.Transaction_Rollback()
                        ElseIf Not dbAccess.Transaction_Commit Then
                            fComplete = False
                        Else
                            'Notify of a refresh
                            m_MainNeedsRefresh = True
                            'Reload the listview
                            LoadGroupsCleanup()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'Button: Reset selected groups data
    Private Sub cmdGroupsNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGroupsNone.Click
        Try
            'Set every item to be unchecked
            For Each ListItem As ListViewItem In lvGroups.Items
                ListItem.Checked = False
            Next

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Button: Enable security settings
    Private Sub cmdMainEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMainEnable.Click
        Dim fCommit As Boolean
        Dim fCompleted As Boolean
        Dim strTrans As String = ""
        Try
            ' Enabling asks no confirmation. The error message in Finally appears whenever the
            ' commit did not happen, including after an exception.
            fCommit = False
            fCompleted = True
            Me.Cursor = Cursors.WaitCursor
            'Starts the transaction.
            If (dbAccess.Transaction_Begin(strTrans) = False) Then
                fCompleted = False
            Else
                'Enable security
                If (fCompleted) Then
                    ' The flag, the synchronize step and the firmware rebuild share one
                    ' transaction, so security is never left on without synchronized data.
                    If (dbAccess.SecureSystem_SetUseSecurity(True) = False) Then
                        fCompleted = False
                    End If
                End If
                'Syncrhonizes the data
                If (fCompleted) Then
                    If (dbAccess.Security_Synchronize("", False) = False) Then
                        fCompleted = False
                    End If
                End If
                'Rebuild firmware support
                If fCompleted = True Then
                    If dbAccess.Boxes_SyncFirmSuggest() = False Then
                        fCompleted = False
                    End If
                End If
                'Was the transaction successful
                If (Not fCompleted) Then
                    'Rollback
                    dbAccess.Transaction_Rollback()
                Else
                    'Completes the transaction
                    fCommit = dbAccess.Transaction_Commit
                    If (fCommit) Then
                        'Notify of a needed refresh
                        m_MainNeedsRefresh = True
                        'Load the current settings
                        If (LoadData() = False) Then
                            fCompleted = False
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            fCompleted = False
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            ' If the commit succeeded but reloading failed, the form closes rather than showing
            ' half-loaded tabs.
            If fCommit = True Then
                If fCompleted = False Then
                    'Leave the form
                    Me.Close()
                End If
            Else
                MsgBox("Security could not be enabled for the system at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try
    End Sub

    'Button: Disable security settings
    Private Sub cmdMainRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMainRemove.Click
        Dim fCommit As Boolean
        Dim fCompleted As Boolean
        Dim strTrans As String = ""
        Dim Response As MsgBoxResult = Nothing
        Try
            fCommit = False
            fCompleted = True
            '==============================================================
            'Ask the user in case they are just confused
            '==============================================================
            Response = CType(MsgBox("All security settings will be completely removed from the system.  This process CANNOT be reversed.  " & _
                        "Are you sure you want to continue?", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + _
                        MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Remove Security"), MsgBoxResult)
            ' DefaultButton2 makes No the default, because this removal cannot be undone.
            If (Response = MsgBoxResult.Yes) Then
                Me.Cursor = Cursors.WaitCursor
                'Starts the transaction.
                If (dbAccess.Transaction_Begin(strTrans) = False) Then
                    fCompleted = False
                Else
                    'Remove all settings
                    If (fCompleted) Then
                        ' Settings removal, firmware rebuild and both update flags commit together
                        ' or not at all.
                        If (dbAccess.Security_RemoveAllSettings() = False) Then
                            fCompleted = False
                        End If
                    End If
                    'Rebuild firmware support
                    If fCompleted = True Then
                        If dbAccess.Boxes_SyncFirmSuggest() = False Then
                            fCompleted = False
                        End If
                    End If
                    'Set Update 
                    If fCompleted = True AndAlso dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.SecureDest) = False Then fCompleted = False
                    If fCompleted = True AndAlso dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.SecureSource) = False Then fCompleted = False
                    'Was the transaction successful
                    If (Not fCompleted) Then
                        'Rollback
                        dbAccess.Transaction_Rollback()
                    Else
                        'Completes the transaction
                        fCommit = dbAccess.Transaction_Commit
                        If (fCommit) Then
                            'Notify of a needed refresh
                            m_MainNeedsRefresh = True
                            'Remove the setting
                            If (SetupUseSecurity(True, False) = False) Then
                                fCompleted = False
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            fCompleted = False
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            ' No message and no close unless the user confirmed removal.
            If Response = MsgBoxResult.Yes Then
                If fCommit = True Then
                    If fCompleted = False Then
                        'Leave the form
                        Me.Close()
                    End If
                Else
                    MsgBox("Security settings could not be removed from the system at this time.", MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If
        End Try
    End Sub

    'Combo: Password length
    Private Sub cboPasswdLength_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPasswdLength.SelectedIndexChanged
        Dim strMsg As String
        Dim nNewLen As Integer
        Dim nAutoGen As Integer
        Dim nRespose As Integer
        Dim nNewMsg As LengthMsgTypes
        Try
            '==============================================================
            'Verify the form is loaded and we have a selection
            '==============================================================
            If (m_IgnoreClicks = False AndAlso cboPasswdLength.SelectedIndex >= 0) Then
                '==============================================================
                'Get the new setting
                '==============================================================
                nNewLen = CInt(Val(cboPasswdLength.SelectedItem.ToString))
                ' Choosing the saved length again cancels the pending change and forgets the last
                ' prompt.
                If (nNewLen = m_CurrPasswdLength) Then
                    'No currently changed
                    m_PasswdLengthChanged = False
                    m_LastPasswdMsg = LengthMsgTypes.None
                Else
                    '==============================================================
                    'We have a change.  If there are currently no users then
                    'there is no need for a prompt.
                    '==============================================================
                    nAutoGen = dbAccess.SecureUsers_GetNumUsers(DeviceEnums.UserTypes.PinPasswd)
                    If (nAutoGen = 0) Then
                        'No users currently using passwords
                        m_PasswdLengthChanged = True
                        m_LastPasswdMsg = LengthMsgTypes.None
                    Else
                        '==============================================================
                        'There are users playing with passwords, see if we have a duplicate
                        'We only bother with the increase/decrease notice, the second and third
                        'notices the same.  In a double change scenerio, the user may be 
                        'more comfortable with changing it back to what it was, in which case
                        'we don't need a subsequent change and the questions.
                        '==============================================================
                        If (nNewLen > m_CurrPasswdLength) Then
                            strMsg = "Trailing zeros will be added to existing passwords.  " & _
                                     "Do you want to continue?"
                            nNewMsg = LengthMsgTypes.Increase
                        Else
                            strMsg = "New passwords will be generated for existing users.  " & _
                                     "Do you want to continue?"
                            nNewMsg = LengthMsgTypes.Decrease
                        End If
                        ' With the same direction as the last confirmed change, the answer is
                        ' taken as Yes without asking again.
                        If (nNewMsg = m_LastPasswdMsg) Then
                            'We have a duplicate
                            nRespose = MsgBoxResult.Yes
                        Else
                            'Ask the question
                            nRespose = MsgBox(strMsg, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + _
                                              MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Modify Passwords")
                        End If
                        If (nRespose = MsgBoxResult.Yes) Then
                            'Remember the new choice
                            m_PasswdLengthChanged = True
                            m_LastPasswdMsg = nNewMsg
                        Else
                            Try
                                'Reset the setting
                                m_IgnoreClicks = True
                                m_PasswdLengthChanged = False
                                m_LastPasswdMsg = LengthMsgTypes.None
                                SelectComboValue(cboPasswdLength, m_CurrPasswdLength)
                            Catch
                            Finally
                                ' Restored to False, which is the only state in which this branch
                                ' can run.
                                m_IgnoreClicks = False
                            End Try
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Combo: PIN length
    Private Sub cboPinLength_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPinLength.SelectedIndexChanged
        Dim strMsg As String
        Dim nNewLen As Integer
        Dim nAutoGen As Integer
        Dim nRespose As Integer
        Dim nNewMsg As LengthMsgTypes
        Try
            '==============================================================
            'Verify the form is loaded and we have a selection
            '==============================================================
            If (m_IgnoreClicks = False AndAlso cboPinLength.SelectedIndex >= 0) Then
                '==============================================================
                'Get the new setting
                '==============================================================
                nNewLen = CInt(Val(cboPinLength.SelectedItem.ToString))
                ' Choosing the saved length again cancels the pending change and forgets the last
                ' prompt.
                If (nNewLen = m_CurrPinLength) Then
                    'No currently changed
                    m_PinLengthChanged = False
                    m_LastPinMsg = LengthMsgTypes.None
                Else
                    '==============================================================
                    'We have a change.  If there are currently no users then
                    'there is no need for a prompt.
                    '==============================================================
                    nAutoGen = dbAccess.SecureUsers_GetNumUsers()
                    If (nAutoGen = 0) Then
                        'No users currently using PIN numbers
                        m_PinLengthChanged = True
                        m_LastPinMsg = LengthMsgTypes.None
                    Else
                        '==============================================================
                        'There are users playing with PIN numbers, see if we have a duplicate
                        'We only bother with the increase/decrease notice, the second and third
                        'notices the same.  In a double change scenerio, the user may be 
                        'more comfortable with changing it back to what it was, in which case
                        'we don't need a subsequent change and the questions.
                        '==============================================================
                        If (nNewLen > m_CurrPinLength) Then
                            strMsg = "Trailing zeros will be added to existing PIN numbers.  " & _
                                     "Do you want to continue?"
                            nNewMsg = LengthMsgTypes.Increase
                        Else
                            strMsg = "New PIN numbers will be generated for existing users.  " & _
                                     "Do you want to continue?"
                            nNewMsg = LengthMsgTypes.Decrease
                        End If
                        ' With the same direction as the last confirmed change, the answer is
                        ' taken as Yes without asking again.
                        If (nNewMsg = m_LastPinMsg) Then
                            'We have a duplicate
                            nRespose = MsgBoxResult.Yes
                        Else
                            'Ask the question
                            nRespose = MsgBox(strMsg, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + _
                                              MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Modify PIN Numbers")
                        End If
                        If (nRespose = MsgBoxResult.Yes) Then
                            'Remember the new choice
                            m_PinLengthChanged = True
                            m_LastPinMsg = nNewMsg
                        Else
                            Try
                                'Reset the setting
                                m_IgnoreClicks = True
                                m_PinLengthChanged = False
                                m_LastPinMsg = LengthMsgTypes.None
                                SelectComboValue(cboPinLength, m_CurrPinLength)
                            Catch
                            Finally
                                m_IgnoreClicks = False
                            End Try
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Various control events to denote a change
    Private Sub DefaultsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDefUserType.SelectedIndexChanged, chkDefAcceptInsecure.CheckedChanged, chkDefAllowOverride.CheckedChanged, chkDefDestChannel.CheckedChanged, chkDefDestGroup.CheckedChanged, chkDefRequireID.CheckedChanged, chkDefSourceChannel.CheckedChanged, chkDefSourceUser.CheckedChanged, chkDefUserOverPort.CheckedChanged, chkHideGlobal.CheckedChanged
        Try
            ' Only raises the flag. SaveDefaultSettings reads the controls when the defaults are
            ' saved.
            If (m_IgnoreClicks = False) Then m_DefaultsChanged = True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Listview: Sort the cleanup rows
    Private Sub lvDevice_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDevice.ColumnClick
        Try
            'Sort the data
            m_DeviceSorter.SortOnColumnClick(lvDevice, e.Column)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Listview: Sort the user rows
    Private Sub lvUsers_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvUsers.ColumnClick
        Try
            Select Case e.Column
                Case chImage.Index
                    'Treat as linear text but allow use of the secondary sort key (SuperUser description)
                    m_UsersSorter.SortOnColumnClick(lvUsers, e.Column, True, True)
                Case chSecureID.Index
                    'Sort as integers
                    m_UsersSorter.SortOnColumnClick(lvUsers, e.Column, True)
                Case Else
                    'Sort as text
                    m_UsersSorter.SortOnColumnClick(lvUsers, e.Column, False)
            End Select

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Listview: Emulate an Edit click
    Private Sub lvUsers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvUsers.DoubleClick
        Try
            'Edit the item
            cmdEditUser_Click(lvUsers, New EventArgs)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Listview: Emulate Edit and Delete button clicks
    Private Sub lvUsers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvUsers.KeyDown

        Try
            If (e.KeyCode = Keys.Delete) Then
                'Delete the selected item
                If (lvUsers.SelectedItems.Count > 0) Then cmdDeleteUser_Click(lvUsers, New EventArgs)
            ElseIf (e.KeyCode = Keys.Return) Then
                'Edit the item
                If (lvUsers.SelectedItems.Count > 0) Then cmdEditUser_Click(lvUsers, New EventArgs)
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Tabs: Check for changes before leaving the page
    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting

        Try
            If (m_IgnoreClicks = False) Then
                ' Only leaving the Defaults tab checks for unsaved changes. Answering No reloads
                ' the stored defaults, which discards the edits.
                If (e.TabPage.Name = TabDefaults.Name AndAlso _
                    Not (CheckSaveDefaults(True, False))) Then
                    'Cancel
                    e.Cancel = True
                End If
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Tabs: Remember the last selected tab
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            ' Saved to the shared field so the next dialog opens on this tab.
            m_LastTabName = TabControl1.SelectedTab.Name

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Adds a SecureUser to the list of displayed SecureUsers
    Private Function AddUserToList(ByVal UserRec As dbSecureUser, ByVal SelectUser As Boolean, _
                                   ByVal SortList As Boolean) As Boolean
        Dim nSecureID As Integer
        Dim nImageIndex As Integer
        Dim strUserKey As String
        Dim uListItem As ListViewItem
        Try
            'Extract the SecureID from the UserID
            nSecureID = UserRec.SecureID
            '======================================================
            'Build the key and set the image based on superuser status
            '======================================================
            strUserKey = BuildUserKey(nSecureID)
            nImageIndex = SecurityImages.GetUserIndex(UserRec.SuperSource)
            '======================================================
            'Create the item
            '======================================================
            uListItem = New ListViewItem("", nImageIndex)
            uListItem.Name = strUserKey
            ' Set before the item is added. The caller decides whether a new row becomes the
            ' selection.
            uListItem.Selected = SelectUser
            uListItem.SubItems(chImage.Index).Tag = nImageIndex
            uListItem.SubItems.Add(CStr(nSecureID))
            uListItem.SubItems.Add(UserRec.UserDesc)
            uListItem.SubItems.Add(DeviceInfo.GetUserTypeDesc(UserRec.UserType))
            uListItem.SubItems.Add(UserRec.PinNum)
            '======================================================
            'Add the item
            '======================================================
            lvUsers.ListViewItemSorter = Nothing
            lvUsers.Items.Add(uListItem)
            If (SortList) Then m_UsersSorter.SortListView(lvUsers)
            'Scroll to the new entry
            If (SelectUser) Then uListItem.EnsureVisible()
            '======================================================
            'That's it
            '======================================================
            Return True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            ' One failing row does not stop LoadUsers from adding the rest.
            Return False
        End Try
    End Function

    'Creates the image lists
    Private Function BuildImageList() As Boolean
        Dim ImageList As ImageList = Nothing
        Dim ScaledImageList As ImageList = Nothing

        Try
            BuildImageList = True

            '======================================================
            'Populate the imagelist
            '======================================================
            ImageList = SecurityImages.CreateImageList(m_Scaler.UseLargeImages)
            If (ImageList Is Nothing) Then
                ' Finally still runs and sets SmallImageList to Nothing, which lets Load try
                ' again.
                Return False
            End If

            '======================================================
            'Scale the icons to the current DPI.  If no scaling is needed, this call
            'returns the original ImageList
            '======================================================
            ScaledImageList = m_Scaler.ScaleImageListByCurrent(ImageList, True, True)

        Catch ex As Exception
            BuildImageList = False
            System.Diagnostics.Trace.WriteLine(ex.ToString)

        Finally
            '======================================================
            'Set the image list for the listview
            '======================================================
            lvUsers.SmallImageList = ScaledImageList
        End Try
    End Function

    'Creates the listview key
    Private Function BuildUserKey(ByVal SecureID As Integer) As String

        Try
            ' Example: 17 gives "U17".
            Return UserPrefix & CStr(SecureID)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    'Set firmware warnings if needed
    Private Sub CheckForSupportingDevices()
        Dim strMsg As String

        Try
            'If we have devices, verify they all have the ability
            If (dbAccess.Boxes_GetNumWorking() > 0 AndAlso _
                dbAccess.Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.SecureDest) = False AndAlso _
                dbAccess.Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.SecureSource) = False) Then
                'Set an error
                strMsg = "No devices are loaded that support this feature.  " & _
                         "Firmware upgrades may be required."
                lblMainMsg.Text = strMsg
                lblMainMsg.ForeColor = FAIL_COLOR
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Checks if the global system defaults are changed and need saving.  Returns false
    'if the action is aborted.
    Private Function CheckSaveDefaults(ByVal AskSave As Boolean, ByVal FormIsClosing As Boolean) As Boolean
        Dim fReturn As Boolean
        Dim fClear As Boolean = False
        Dim Response As Integer
        Try
            '==============================================================
            'There are no changes
            '==============================================================
            fReturn = True
            ' Any of the three flags means the Defaults tab has unsaved changes.
            If (m_DefaultsChanged Or m_PinLengthChanged Or m_PasswdLengthChanged) Then
                '==============================================================
                'Changes have been made ask the user if we should save
                '==============================================================
                If (AskSave) Then
                    ' Yes saves, No discards, and Cancel, including closing the box, returns False
                    ' to abort the close or tab change.
                    Response = CType(MsgBox("Accept changes to default settings before continuing?", _
                                    MsgBoxStyle.Exclamation + MsgBoxStyle.YesNoCancel, "Accept Changes"), Integer)
                Else
                    ' Without asking, the changes are saved as if Yes was answered.
                    Response = MsgBoxResult.Yes
                End If
                Select Case Response
                    Case MsgBoxResult.Yes
                        'Save the current defaults
                        Me.Cursor = Cursors.WaitCursor
                        If (SaveDefaultSettings()) Then
                            ' After a successful save, fClear stays False, so the controls keep
                            ' the values just saved.
                            SetDefaultsTabNotChanged()
                        Else
                            Me.Cursor = Cursors.Default
                            If (MsgBox("Unable to save changes to default settings.  Do you want to continue?", _
                                    MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
                                    "Data Error") = MsgBoxResult.Yes) Then
                                ' Continuing after a failed save discards the edits, the same as
                                ' answering No.
                                fClear = True
                            Else
                                fReturn = False
                            End If
                        End If

                    Case MsgBoxResult.No
                        'Just leave the page
                        fClear = True

                    Case Else
                        'We are cancelling
                        fReturn = False

                End Select
                '==============================================================
                'Clear any previous setting by re-loading the defaults
                '==============================================================
                If (fClear) Then
                    Me.Cursor = Cursors.WaitCursor
                    'If we selcted to save or ignore changes while closing the form
                    'then we have already reset the change indexes
                    If (FormIsClosing) Then
                        SetDefaultsTabNotChanged()
                    Else
                        ' Reloading restores the stored values into the controls and clears the
                        ' change flags.
                        LoadDefaultSettings()
                    End If
                End If
            End If

            '==============================================================
            'Done
            '==============================================================
            Return fReturn

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            ' An exception returns False, which cancels the close or the tab change.
            Return False

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    'Extracts the SecureID from a UserKey. Returns 0 for failure.
    Private Function ExtractSecureID(ByVal UserKey As String) As Integer
        Dim nID As Integer
        Dim strValue As String
        Try
            nID = 0
            ' Examples: "U17" gives 17, "U" gives 0 and "X5" gives 0. Val stops at the first
            ' non-digit, so "U12a" gives 12.
            If (Len(UserKey) > 0) Then
                If (Mid$(UserKey, 1, Len(UserPrefix)) = UserPrefix) Then
                    strValue = Mid$(UserKey, Len(UserPrefix) + 1)
                    If (Len(strValue) > 0) Then
                        nID = CInt(Val(strValue))
                    End If
                End If
            End If
            Return nID

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return nID
        End Try
    End Function

    'Initializes all combos 
    Private Function FillCombos() As Boolean
        Dim nIndex As Integer
        Dim nType As Integer
        Dim strType As String
        Dim Types As System.Array
        Try
            '==============================================================
            'Allowed PIN digits
            '==============================================================
            cboPinLength.Items.Clear()
            ' 4 to 8 matches the range SaveDefaultSettings accepts. 4 is preselected to match the
            ' baseline set in Load.
            For nIndex = 4 To 8
                'Create and add item
                cboPinLength.Items.Add(nIndex)
                'Select 4 for now
                If (nIndex = 4) Then cboPinLength.SelectedIndex = cboPinLength.Items.Count - 1
            Next
            'Select the first item
            If (cboPinLength.Items.Count > 0 AndAlso cboPinLength.SelectedIndex < 0) Then cboPinLength.SelectedIndex = 0

            '==============================================================
            'Allowed Password digits
            '==============================================================
            cboPasswdLength.Items.Clear()
            For nIndex = 4 To 8
                'Create and add item
                cboPasswdLength.Items.Add(nIndex)
                'Select 4 for now
                If (nIndex = 4) Then cboPasswdLength.SelectedIndex = cboPasswdLength.Items.Count - 1
            Next
            'Select the first item
            If (cboPasswdLength.Items.Count > 0 AndAlso cboPasswdLength.SelectedIndex < 0) Then cboPasswdLength.SelectedIndex = 0

            '==============================================================
            'User types
            '==============================================================
            cboDefUserType.Items.Clear()

            'Get all defined types
            Types = [Enum].GetValues(GetType(DeviceEnums.UserTypes))
            If (Types.Length > 0) Then
                For nIndex = 0 To Types.Length - 1
                    'What type
                    nType = -1
                    strType = ""
                    ' Each type is added with its description as a clsItemForList.
                    ' SaveDefaultSettings reads back ItemVal from it.
                    nType = CInt(Types(nIndex))
                    strType = DeviceInfo.GetUserTypeDesc(nType)
                    ' Types with a negative value or no description are skipped.
                    If (nType >= 0 And Len(strType) > 0) Then
                        'Only add valid types
                        If (AllowSecureUserType(nType)) Then
                            'Create and add item
                            cboDefUserType.Items.Add(New clsItemForList(nType, strType))
                            ' PinOnly is preselected. If it is not offered, the first entry is used
                            ' instead.
                            If (nType = DeviceEnums.UserTypes.PinOnly) Then
                                cboDefUserType.SelectedIndex = cboDefUserType.Items.Count - 1
                            End If
                        End If
                    End If
                Next
            End If
            'Select the first item
            If (cboDefUserType.Items.Count > 0 AndAlso cboDefUserType.SelectedIndex < 0) Then cboDefUserType.SelectedIndex = 0

            '==============================================================
            'We are done
            '==============================================================
            Return True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'Loads data for the form
    Private Function LoadData() As Boolean
        Dim fEnabled As Boolean
        Dim fValid As Boolean
        Dim fUseSecurity As Boolean
        Try
            '==============================================================
            '0. Set the defaults 
            '==============================================================
            fValid = True
            fEnabled = True
            ' If the flag cannot be read, both main buttons are disabled and the other tabs stay
            ' hidden.
            If (dbAccess.SecureSystem_GetUseSecurity(fUseSecurity) = False) Then
                fValid = False
                fEnabled = False
            End If
            'Setup the security access
            If (SetupUseSecurity(fEnabled, fUseSecurity) = False) Then
                fValid = False
            End If
            ' The other tabs are filled only when security is on. Otherwise they are removed from
            ' the tab control.
            If (fEnabled And fUseSecurity) Then
                '==============================================================
                '1. Default settings
                '==============================================================
                If (LoadDefaultSettings() = False) Then
                    fValid = False
                End If
                '==============================================================
                '2. Load the users
                '==============================================================
                If (LoadUsers() = False) Then
                    fValid = False
                End If
                '==============================================================
                '3. Device cleanup
                '==============================================================
                If (LoadDeviceCleanup() = False) Then
                    fValid = False
                End If
                '==============================================================
                '4. Groups cleanup
                '==============================================================
                If (LoadGroupsCleanup() = False) Then
                    fValid = False
                End If
            End If

            Return fValid

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'Loads the default system settings
    Private Function LoadDefaultSettings() As Boolean
        Dim fValid As Boolean
        Dim oldState As Boolean
        Dim SecureSettings As dbSecureSystem = Nothing
        Try
            fValid = True
            ' The caller's state is restored afterwards, so a caller that already suppresses
            ' clicks, such as Load, keeps that suppression.
            oldState = m_IgnoreClicks
            m_IgnoreClicks = True

            '==============================================================
            'Reset the display
            '==============================================================
            chkDefAllowOverride.Checked = False
            chkDefRequireID.Checked = False
            chkDefUserOverPort.Checked = False
            chkDefSourceUser.Checked = False
            chkDefSourceChannel.Checked = False
            chkDefDestChannel.Checked = False
            chkDefDestGroup.Checked = False
            chkDefAcceptInsecure.Checked = False
            chkHideGlobal.Checked = False
            SelectComboValue(cboPinLength, 4)
            SelectComboValue(cboPasswdLength, 4)
            SelectComboByValue(cboDefUserType, DeviceEnums.UserTypes.PinOnly)
            '==============================================================
            'Get the data from the database
            '==============================================================
            If (dbAccess.SecureSystem_GetItem(SecureSettings) = False) Then
                fValid = False
            Else
                '==============================================================
                'Set the display
                '==============================================================
                chkDefAllowOverride.Checked = SecureSettings.DefAllowOverride
                chkDefRequireID.Checked = SecureSettings.DefRequireID
                chkDefUserOverPort.Checked = SecureSettings.DefUserOverPort
                chkDefSourceUser.Checked = SecureSettings.DefSourceUser
                chkDefSourceChannel.Checked = SecureSettings.DefSourceChannel
                chkDefDestChannel.Checked = SecureSettings.DefDestChannel
                chkDefDestGroup.Checked = SecureSettings.DefDestGroup
                chkDefAcceptInsecure.Checked = SecureSettings.DefAcceptInsecure
                chkHideGlobal.Checked = SecureSettings.HideGlobal
                SelectComboValue(cboPinLength, SecureSettings.PinLength)
                SelectComboValue(cboPasswdLength, SecureSettings.PasswdLength)
                SelectComboByValue(cboDefUserType, SecureSettings.DefUserType)
                'Save the current setting for PIN length detection
                m_CurrPinLength = SecureSettings.PinLength
                m_CurrPasswdLength = SecureSettings.PasswdLength
            End If

            Return fValid

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        Finally
            'Initialize change states
            SetDefaultsTabNotChanged()
            ' Values set by code are not user changes, so the flags are cleared before clicks are
            ' allowed again.
            m_IgnoreClicks = oldState
        End Try
    End Function

    'Loads the  information for devices that have settings but are not
    'present in the system
    Private Function LoadDeviceCleanup() As Boolean
        Dim nIndex As Integer
        Dim strMac As String
        Dim strName As String
        Dim nType As Integer
        Dim uListItem As ListViewItem
        Dim DataList As List(Of dbSecureBox) = Nothing
        Dim TypeDict As Dictionary(Of Integer, dbDevType) = Nothing
        Dim fValid As Boolean = True

        Try
            '==============================================================
            'Reload the data
            '==============================================================
            lvDevice.BeginUpdate()
            lvDevice.Items.Clear()
            ' The sorter is cleared so rows are not sorted one at a time as they are added.
            lvDevice.ListViewItemSorter = Nothing
            lvDevice.FullRowSelect = True
            lvDevice.View = View.Details
            lvDevice.MultiSelect = True
            lvDevice.HideSelection = False
            ' Check boxes drive the All, None and Delete buttons.
            lvDevice.CheckBoxes = True
            '==============================================================
            'Get the new data
            '==============================================================
            If (dbAccess.SecureBoxes_GetMissingRecs("", DataList) = False) Then
                fValid = False
            ElseIf (DataList.Count > 0) Then
                'Extract the types
                dbAccess.DevTypes_GetAll(TypeDict)
                'Add the new data
                For nIndex = 0 To DataList.Count - 1
                    strName = ""
                    strMac = DataList(nIndex).MacNum
                    nType = DataList(nIndex).DevType
                    If (Not TypeDict Is Nothing) Then
                        If (TypeDict.ContainsKey(nType)) Then
                            strName = TypeDict(nType).Description
                        End If
                    End If
                    uListItem = New ListViewItem(strMac)
                    ' The MAC is the key that the Delete handler reads back.
                    uListItem.Name = strMac
                    uListItem.SubItems.Add(DataList(nIndex).BoxName)
                    uListItem.SubItems.Add(strName)
                    lvDevice.Items.Add(uListItem)
                Next
            End If
            '==============================================================
            'Set the column width
            '==============================================================
            'Resize the name column
            lvDevice.Columns(lvDevice.Columns.Count - 1).Width = -2
            'Sort by the first column
            m_DeviceSorter.SortListView(lvDevice)

            Return fValid

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        Finally
            'End list update
            lvDevice.EndUpdate()

            'Enable/Disable
            SetDeviceCleanupState()
        End Try
    End Function

    'Loads the  information for groups that have settings but are not
    'present in the system
    Private Function LoadGroupsCleanup() As Boolean
        Dim nIndex As Integer
        Dim uListItem As ListViewItem
        Dim fValid As Boolean
        Dim DataList As List(Of dbSecureGroup) = Nothing

        Try
            fValid = True

            '==============================================================
            'Reload the data
            '==============================================================
            lvGroups.BeginUpdate()
            lvGroups.Items.Clear()
            lvGroups.ListViewItemSorter = Nothing
            lvGroups.FullRowSelect = True
            lvGroups.View = View.List
            lvGroups.MultiSelect = True
            lvGroups.HideSelection = False
            lvGroups.CheckBoxes = True

            '==============================================================
            'Get the new data
            '==============================================================
            If (dbAccess.SecureGroups_GetMissingRecs(DataList) = False) Then
                fValid = False
            ElseIf (DataList.Count > 0) Then
                For nIndex = 0 To DataList.Count - 1
                    ' The GroupID is both the text shown and the key that the Delete handler reads
                    ' back.
                    uListItem = New ListViewItem(DataList(nIndex).GroupID)
                    uListItem.Name = DataList(nIndex).GroupID
                    lvGroups.Items.Add(uListItem)
                Next
            End If

            Return fValid

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        Finally
            'End list update
            lvGroups.EndUpdate()

            'Enable/Disable
            SetGroupsCleanupState()
        End Try
    End Function

    'Loads the secure users
    Private Function LoadUsers() As Boolean
        Dim nIndex As Integer
        Dim fValid As Boolean
        Dim UsersList As List(Of dbSecureUser) = Nothing

        Try
            fValid = True

            '==============================================================
            'Reload the data
            '==============================================================
            lvUsers.BeginUpdate()
            lvUsers.Items.Clear()
            lvUsers.ListViewItemSorter = Nothing
            lvUsers.FullRowSelect = True
            lvUsers.View = View.Details
            ' Single selection, because edit and delete act on the first selected item only.
            lvUsers.MultiSelect = False
            lvUsers.HideSelection = False

            '==============================================================
            'Get the new data
            '==============================================================
            If (dbAccess.SecureUsers_GetAll(UsersList) = False) Then
                fValid = False
            ElseIf (UsersList.Count > 0) Then
                For nIndex = 0 To UsersList.Count - 1
                    'Add the user to the list
                    If (AddUserToList(UsersList(nIndex), False, False) = False) Then
                        fValid = False
                    End If
                Next
            End If

            '==============================================================
            'Final widths
            '==============================================================
            'Resize the name column
            lvUsers.Columns(lvUsers.Columns.Count - 1).Width = -2
            'Sort by the currently selected column
            m_UsersSorter.SortListView(lvUsers)
            Return fValid

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        Finally
            lvUsers.EndUpdate()
        End Try
    End Function

    'Saves the security defaults
    Private Function SaveDefaultSettings() As Boolean
        Dim fValid As Boolean
        Dim fCompleted As Boolean
        Dim strTrans As String = ""
        Dim SecureSettings As dbSecureSystem = Nothing
        Dim nNewPinLen As Integer
        Dim nNewPasswdLen As Integer
        Dim MacList As List(Of String) = Nothing
        Try
            '==============================================================
            'Get the current settings by initializing the new system
            '==============================================================
            fValid = True
            ' The settings object is created only when the defaults changed, and SetDefaults is
            ' called only then.
            If (m_DefaultsChanged) Then
                'Note, not switchable type so no need for reload

                'Create the object
                SecureSettings = New dbSecureSystem

                '==============================================================
                'Set the values.  All are switchable so no validation needed
                '==============================================================
                SecureSettings.DefAllowOverride = chkDefAllowOverride.Checked
                SecureSettings.DefRequireID = chkDefRequireID.Checked
                SecureSettings.DefUserOverPort = chkDefUserOverPort.Checked
                SecureSettings.DefSourceUser = chkDefSourceUser.Checked
                SecureSettings.DefSourceChannel = chkDefSourceChannel.Checked
                SecureSettings.DefDestChannel = chkDefDestChannel.Checked
                SecureSettings.DefDestGroup = chkDefDestGroup.Checked
                SecureSettings.DefAcceptInsecure = chkDefAcceptInsecure.Checked
                SecureSettings.HideGlobal = chkHideGlobal.Checked
                'We have to make sure they made a selection
                If (cboDefUserType.SelectedIndex < 0) Then
                    fValid = False
                Else
                    SecureSettings.DefUserType = CType(cboDefUserType.SelectedItem, clsItemForList).ItemVal
                End If
            End If
            'The PIN is a system-restart requirement so check and force a warning
            If (m_PinLengthChanged) Then
                'If they removed the checkmark for any reason, ignore the change
                If (cboPinLength.SelectedIndex < 0) Then
                    fValid = False
                Else
                    nNewPinLen = CInt(Val(cboPinLength.SelectedItem.ToString))
                    ' Lengths outside 4 to 8 abort the whole save.
                    If (nNewPinLen < 4 Or nNewPinLen > 8) Then fValid = False
                End If
            End If
            'The Password is a system-restart requirement so check and force a warning
            If (m_PasswdLengthChanged) Then
                'If they removed the checkmark for any reason, ignore the change
                If (cboPasswdLength.SelectedIndex < 0) Then
                    fValid = False
                Else
                    nNewPasswdLen = CInt(Val(cboPasswdLength.SelectedItem.ToString))
                    If (nNewPasswdLen < 4 Or nNewPasswdLen > 8) Then fValid = False
                End If
            End If


            '==============================================================
            'Save the settings
            '==============================================================
            If (fValid) Then
                fCompleted = True
                'Starts the transaction.
                If (dbAccess.Transaction_Begin(strTrans) = False) Then
                    fCompleted = False
                Else
                    'Save default settings
                    If (fCompleted AndAlso m_DefaultsChanged) Then
                        If (dbAccess.SecureSystem_SetDefaults(SecureSettings, False) = False) Then
                            fCompleted = False
                        End If
                    End If
                    'Save the new PIN if needed
                    If (fCompleted AndAlso m_PinLengthChanged) Then
                        If (dbAccess.SecureSystem_SetPinNumLength(nNewPinLen) = False) Then
                            fCompleted = False
                        End If
                    End If
                    'Save the new Password if needed
                    If (fCompleted AndAlso m_PasswdLengthChanged) Then
                        If (dbAccess.SecureSystem_SetPasswdLength(nNewPasswdLen) = False) Then
                            fCompleted = False
                        End If
                    End If

                    'Set the SecureStamp
                    If (fCompleted) Then
                        ' Devices are stamped only for a PIN or password length change.
                        If (m_PinLengthChanged Or m_PasswdLengthChanged) AndAlso dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureSource) = False Then
                            fCompleted = False
                        End If
                    End If
                    'Set update required
                    If (fCompleted AndAlso dbAccess.Boxes_SetUpdateRequiredForSecureStamp(MacList) = False) Then fCompleted = False

                    'Was the transaction successful
                    If (Not fCompleted) Then
                        'Rollback
                        dbAccess.Transaction_Rollback()
                    ElseIf (dbAccess.Transaction_Commit() = False) Then
                        fCompleted = False
                    Else
                        'Notify of update after the transaction is committed
                        If m_PinLengthChanged Then
                            'Save the new setting for PIN length detection
                            m_MainNeedsRefresh = True
                            m_CurrPinLength = nNewPinLen
                            'Reload the users if needed (passwords never shown in list)
                            LoadUsers()
                        End If
                        If (m_PasswdLengthChanged) Then
                            m_MainNeedsRefresh = True
                            m_CurrPasswdLength = nNewPasswdLen
                        End If
                        If MacList IsNot Nothing AndAlso MacList.Count > 0 Then
                            m_MainNeedsRefresh = True
                        End If

                        'Clear all defaults tab change flags
                        SetDefaultsTabNotChanged()
                    End If
                End If
            End If

            Return fCompleted

        Catch ex As Exception
            fCompleted = False
            'Rollback
            dbAccess.Transaction_Rollback(strTrans)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    'Sets the selected tab to the last tab selected
    Private Sub SelectLastTab()
        Dim fValid As Boolean

        Try
            fValid = False
            If (Len(m_LastTabName) > 0) Then
                ' The remembered tab may be hidden while security is off. In that case the name is
                ' cleared and the first tab stays selected.
                If (TabControl1.TabPages.ContainsKey(m_LastTabName)) Then
                    TabControl1.SelectTab(m_LastTabName)
                    'Mark the new selection
                    fValid = True
                End If
            End If
            '==============================================================
            'Just set the last selection value to the default tab
            '==============================================================
            If (fValid = False) Then m_LastTabName = ""

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Sets the default tab change states to 'none'
    Private Sub SetDefaultsTabNotChanged()
        Try
            m_DefaultsChanged = False
            m_PinLengthChanged = False
            m_PasswdLengthChanged = False
            m_LastPinMsg = LengthMsgTypes.None
            m_LastPasswdMsg = LengthMsgTypes.None

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Enables or disables the device cleanup tab controls.  This does not load data.
    Private Function SetDeviceCleanupState() As Boolean
        Dim fEnabled As Boolean
        Try
            '==============================================================
            'Set the state
            '==============================================================
            fEnabled = (lvDevice.Items.Count > 0)
            cmdDeviceDelete.Enabled = fEnabled
            cmdDeviceAll.Enabled = fEnabled
            cmdDeviceNone.Enabled = fEnabled

            '==============================================================
            'Set the message
            '==============================================================
            If (fEnabled) Then
                lblDeviceMsg.ForeColor = WORK_COLOR
                lblDeviceMsg.Text = "Security settings are defined for the following devices that are not " & _
                                "currently available.  Select and remove any device for which " & _
                                "security settings are no longer needed."
            Else
                lblDeviceMsg.ForeColor = GOOD_COLOR
                lblDeviceMsg.Text = "All devices for which security settings are defined are present."
            End If

            'Valid
            Return True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            'Error
            Return False
        End Try
    End Function

    'Enables or disables the groups cleanup tab controls.  This does not load data.
    Private Function SetGroupsCleanupState() As Boolean
        Dim fEnabled As Boolean
        Try
            '==============================================================
            'Set the state
            '==============================================================
            fEnabled = (lvGroups.Items.Count > 0)
            cmdGroupsDelete.Enabled = fEnabled
            cmdGroupsAll.Enabled = fEnabled
            cmdGroupsNone.Enabled = fEnabled

            '==============================================================
            'Set the message
            '==============================================================
            If (fEnabled) Then
                lblGroupsMsg.ForeColor = WORK_COLOR
                lblGroupsMsg.Text = "Security settings are defined for the following groups that are not " & _
                                    "currently available.  Select and remove any group for which " & _
                                    "security settings are no longer needed."
            Else
                lblGroupsMsg.ForeColor = GOOD_COLOR
                lblGroupsMsg.Text = "All groups for which security settings are defined are present."
            End If

            'Valid
            Return True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            'Error
            Return False
        End Try
    End Function

    'Set the controls to reflect the security setting for the system
    Private Function SetupUseSecurity(ByVal StateValid As Boolean, ByVal UseSecurity As Boolean) As Boolean
        Dim fReturn As Boolean
        Dim fSet As Boolean
        Try
            '==============================================================
            'The current operation worked
            '==============================================================
            fReturn = True
            '==============================================================
            'Set the console to reflect the status
            '==============================================================
            fSet = False
            ' An unknown state disables both main buttons and hides every tab except System.
            If (StateValid = False) Then
                cmdMainEnable.Enabled = False
                cmdMainRemove.Enabled = False
                lblMainStatus.Text = "The status of the security settings could not be determined."
                lblMainStatus.ForeColor = FAIL_COLOR
            ElseIf (UseSecurity) Then
                fSet = True
                cmdMainEnable.Enabled = False
                cmdMainRemove.Enabled = True
                lblMainStatus.Text = "Security settings are enabled for this system."
                lblMainStatus.ForeColor = GOOD_COLOR
            Else
                cmdMainEnable.Enabled = True
                cmdMainRemove.Enabled = False
                lblMainStatus.Text = "Security settings are not enabled for this system."
                lblMainStatus.ForeColor = FAIL_COLOR
            End If
            '==============================================================
            'Set the tab pages to  match the current setting
            '==============================================================
            If (fSet) Then
                'Show the default button
                gbGlobal.Visible = True
                'Enable the defaults
                If (Not TabControl1.TabPages.Contains(TabDefaults)) Then
                    ' Pages are added in designer order and removed in reverse. The Contains
                    ' checks keep any page from being added twice.
                    TabControl1.TabPages.Add(TabDefaults)
                End If
                'Eanable the users tab
                If (Not TabControl1.TabPages.Contains(TabUsers)) Then
                    TabControl1.TabPages.Add(TabUsers)
                End If
                'Enable the device cleanup tab
                If (Not TabControl1.TabPages.Contains(TabDevCleanup)) Then
                    TabControl1.TabPages.Add(TabDevCleanup)
                End If
                'Enable the groups cleanup tab
                If (Not TabControl1.TabPages.Contains(TabGroupsCleanup)) Then
                    TabControl1.TabPages.Add(TabGroupsCleanup)
                End If
            Else
                'Hide the default button
                gbGlobal.Visible = False
                'Hide the groups cleanuptab
                If (TabControl1.TabPages.Contains(TabGroupsCleanup)) Then
                    TabControl1.TabPages.Remove(TabGroupsCleanup)
                End If
                'Hide the device cleanuptab
                If (TabControl1.TabPages.Contains(TabDevCleanup)) Then
                    TabControl1.TabPages.Remove(TabDevCleanup)
                End If
                'Hide the users tab
                If (TabControl1.TabPages.Contains(TabUsers)) Then
                    TabControl1.TabPages.Remove(TabUsers)
                End If
                'Hide the defaults tab
                If (TabControl1.TabPages.Contains(TabDefaults)) Then
                    TabControl1.TabPages.Remove(TabDefaults)
                End If
                'Unloads any data
                lvUsers.Items.Clear()
            End If
            Return fReturn

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
