Imports VoipDeviceInfo
Imports VoipDataAccess
Imports VoipDataAccess.DataItems


''' <summary>
''' Edits the tool's own audio group records and shows where stored device copies of a dial code
''' disagree with them. Load must read the feature flags (SetupFormGlobals) before the column,
''' security, multicast and scope setup, and those flags fix the column layout for the life of the
''' form.
''' </summary>
Friend Class frmGroupCache
    Inherits System.Windows.Forms.Form

    'Image column width
    Private Const IMG_COL_WIDTH As Integer = 30

    'Conflict string
    Private Const ConflictStr As String = "Conflict"

    '***** Codes List

    'List view column indexes - code list
    Private CodeImgCol As Integer
    ''' <summary>
    ''' SetupListColumns assigns these indexes, and they stay -1 for columns the current flags leave
    ''' out.
    ''' </summary>
    Private CodeIDCol As Integer
    Private CodeNameCol As Integer
    Private CodePriCol As Integer
    Private CodeScopeCol As Integer
    Private CodeAddrCol As Integer
    Private CodePortCol As Integer


    '***** Conflict List

    'List view column indexes - conflict list
    Private ConfDevCol As Integer
    ''' <summary>
    ''' The same rule applies to the conflict list, whose first column is always the device.
    ''' </summary>
    Private ConfNameCol As Integer
    Private ConfPriCol As Integer
    Private ConfScopeCol As Integer
    Private ConfAddrCol As Integer
    Private ConfPortCol As Integer

    Private m_Scaler As New GuiScaler()

    Private m_UseSecurity As Boolean        'IF a secure system
    Private m_DefSuperDest As Boolean       'Default superdest value
    Private m_AllowMulticast As Boolean     'If data items can have a multicast
    Private m_AllowScope As Boolean         'If data items can have a scope
    Private m_CanShowFlash As Boolean       'If we can show flash data

    Private m_NormalHeight As Integer       'Form height without conflicts
    Private m_ConflictsHeight As Integer    'Form height with conflicts

    ''' <summary>
    ''' Set while the lists are rebuilt or sorted, so SetupForSelectedCode returns at once. It
    ''' starts True, and the constructor clears it after InitializeComponent.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = True 'Flag to ignore multiple clicking events

    ''' <summary>
    ''' Set only after a commit. Closing then refreshes the main window once.
    ''' </summary>
    Private m_MainNeedsRefresh As Boolean   'If the main window needs refreshing
    Private m_AnyGroupCache As Boolean      'If any current device boxes can use the cache
    Private m_AnyUsesCodes As Boolean       'If any current console is running a code-based system

    'Names for boxes
    Private m_BoxNames As Dictionary(Of String, String)

    'Lookup descriptions for Scope entries
    Private m_ScopeDescs As Dictionary(Of Integer, String)

    'Listview header sorters
    Private CodeSorter As clsListViewSorter
    Private ConfSorter As clsListViewSorter


    'Initialize the form
    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_IgnoreClicks = False

    End Sub

    ''' <summary>
    ''' Windows Forms autoscaling calls this, possibly more than once. Each call records the factor
    ''' and rebuilds images and column widths. The first call comes before Load reads the flags, so
    ''' no security image list exists yet, and SetupForSecurity builds it later. Errors are only
    ''' traced, so scaling never stops the form from opening.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)

        Try
            MyBase.ScaleControl(factor, specified)

            'Save the new scaling factor
            m_Scaler.AdjustCurrentFactor(factor)

            'Set the button images based on the scale factor
            SetupButtonImages()

            'Create the list images for security
            BuildImageList()

            'Scale the column widths
            GuiScaler.ScaleListViewColumns(Me.lvCodes, factor)
            GuiScaler.ScaleListViewColumns(Me.lvConflicts, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    'Setup some form settings after the form has loaded
    Private Sub frmGroupCache_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ndx As Integer
        Dim NoErrs As Boolean

        Try
            'Presume success
            NoErrs = True

            'Show the wait cursor
            Me.Cursor = Cursors.WaitCursor

            Me.Icon = My.Resources.BoxGray

            'Assume main window dosen't need refreshing
            m_MainNeedsRefresh = False

            'Create new listview sorters
            CodeSorter = New clsListViewSorter()
            ConfSorter = New clsListViewSorter()

            'See if any current devices can use the cache
            m_AnyGroupCache = dbAccess.Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.GroupCache)
            ' A device that can use the group cache implies a code-based system, so the second
            ' query is skipped.
            If m_AnyGroupCache Then
                m_AnyUsesCodes = True
            Else
                'Check for any current system using codes
                m_AnyUsesCodes = dbAccess.Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.UsesCodes)
            End If

            'Save form heights
            m_ConflictsHeight = Me.Height
            ' The collapsed height removes the conflict list, its label and twice the gap between
            ' label and list. With the designer layout (label 40 high at top 311, list 185 high at
            ' top 354) the gap is 354 - 311 - 40 = 3, so the form shrinks by 185 + 40 + 2 * 3 =
            ' 231 pixels. This has to run before SetConflictState(False), which changes Me.Height.
            m_NormalHeight = Me.Height - Me.lvConflicts.Height - Me.lblConflicts.Height - 2 * (Me.lvConflicts.Top - Me.lblConflicts.Top - Me.lblConflicts.Height)

            'Setup for no Conflicts form
            If Not SetConflictState(False) Then
                NoErrs = False
            End If

            'Setup for form globals
            If Not SetupFormGlobals() Then
                NoErrs = False
            End If

            'Setup list columns
            If Not SetupListColumns() Then
                NoErrs = False
            End If

            'Setup for security
            If Not SetupForSecurity() Then
                NoErrs = False
            End If

            'Setup for Multicast
            If Not SetupForMulticast() Then
                NoErrs = False
            End If

            'Setup for Scope
            If Not SetupForScope() Then
                NoErrs = False
            End If

            'Setup for flashers
            If Not SetupForFlashers() Then
                NoErrs = False
            End If

            'Setup for MaxLength settings
            txtDialCode.MaxLength = If(m_AnyUsesCodes, CURRENT_CODE_LENGTH, 11)
            txtName.MaxLength = AUDIO_GROUP_NAME_LEN
            txtMulticastAddr.MaxLength = 15
            ' Five characters, the digit count of 65535.
            txtMulticastPort.MaxLength = Len(CStr(PORT_MAX))

            'Populate the priority combo box with values 0-99
            Me.cboPriority.Items.Clear()
            For ndx = 0 To 99
                Me.cboPriority.Items.Add(ndx)
            Next ndx

            'Select the priority of 10
            If Not modUtility.SelectComboValue(Me.cboPriority, 10) Then
                Me.cboPriority.SelectedIndex = 0
            End If

            'Get the names for boxes that use the cache
            If Not dbAccess.Boxes_GetAllNames(m_BoxNames) Then
                NoErrs = False
            End If

            'Load data to form
            If Not LoadData() Then
                NoErrs = False
            End If

            'Setup the form for the selected code
            SetupForSelectedCode()

        Catch ex As Exception
            NoErrs = False
            Trace.WriteLine(ex.ToString())

        Finally

            Me.m_IgnoreClicks = False

            'Show the normal cursor
            Me.Cursor = Cursors.Default

            If Not NoErrs Then
                MsgBox("Errors occurred and the proper group settings may not be displayed.", MsgBoxStyle.Exclamation, "Warning")
            End If

        End Try

    End Sub

    'Clean up before exiting
    Private Sub frmGroupCache_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Try
            ' The main window is refreshed on close only if some change was committed.
            If m_MainNeedsRefresh Then
                'Show the wait cursor
                Me.Cursor = Cursors.WaitCursor

                'Update the main form
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            'Show the normal cursor
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    'Close the form.
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Add a group definition
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        Dim MsgShown As Boolean
        Dim Ret As Integer
        Dim AddOK As Boolean

        Dim GroupID As String
        Dim GroupName As String
        Dim Priority As Integer
        Dim ScopeID As Integer
        Dim MultiAddr As String = ""
        Dim MultiPort As Integer = 0
        Dim SuperDest As Boolean
        Dim tStr As String = ""

        Dim UseSumAdds As Boolean
        Dim SecureExist As Boolean

        Dim lvItem As ListViewItem = Nothing
        Dim ItemRec As dbGroup
        Dim SecurityRec As dbSecureGroup = Nothing
        Dim OldSecurityRec As dbSecureGroup = Nothing

        Try
            'Get the group to add
            GroupID = Trim(txtDialCode.Text)

            ' A blank dial code returns without any message.
            If Len(GroupID) > 0 Then
                If VerifyData(MsgShown, "") Then
                    UseSumAdds = True
                    SecureExist = False


                    Me.Cursor = Cursors.WaitCursor

                    'Get the actual string value for name
                    GroupID = txtDialCode.Text

                    'Only check for previous security settings when using security
                    If m_UseSecurity Then
                        'Check if security settings already exist
                        If dbAccess.SecureGroups_GetItem(GroupID, OldSecurityRec) Then
                            If Not OldSecurityRec Is Nothing Then
                                ' Yes keeps the existing SuperDest and permission maps. No takes
                                ' the form's values and clears the old maps further down. Cancel
                                ' drops the add with no message at all.
                                Ret = MsgBox("Security settings are already present for group '" + GroupID + "'.  Do you want to keep these settings instead of using the defaults?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel, "Security Settings Detected")
                                If Ret = MsgBoxResult.Yes Then
                                    SecureExist = True
                                ElseIf Ret = MsgBoxResult.Cancel Then
                                    UseSumAdds = False
                                End If
                            End If
                        End If
                    End If

                    'Add the group
                    If UseSumAdds Then
                        'Assume success at start
                        AddOK = True

                        'Show the wait cursor
                        Me.Cursor = Cursors.WaitCursor

                        'Build the options for the permission entry
                        GroupName = FixStringForTool(txtName.Text)
                        Priority = CInt(Me.cboPriority.SelectedItem.ToString)
                        If m_AllowScope Then
                            ScopeID = CType(cboScope.SelectedItem, clsItemForList).ItemVal
                        End If
                        ' Alternate multicast is stored only for the local scope (0). A group with
                        ' any other scope always saves an empty address and port 0.
                        If m_AllowMulticast And ScopeID = 0 Then
                            MultiAddr = txtMulticastAddr.Text
                            MultiPort = CInt(Val(txtMulticastPort.Text))
                        End If
                        ' A half-entered pair is stored as none: an address with port 0, or a port
                        ' with no address, both become "" and 0.
                        If (Len(MultiAddr) = 0) Or (MultiPort = 0) Then
                            MultiAddr = ""
                            MultiPort = 0
                        End If

                        If m_UseSecurity Then
                            'When using security, keep the previous SuperDest setting if the user chose to keep it
                            If SecureExist Then
                                SuperDest = OldSecurityRec.SuperDest
                            Else
                                SuperDest = chkSuperDest.Checked
                            End If
                        End If

                        'Create a new record to hold the data
                        ItemRec = New dbGroup
                        ' This placeholder MAC marks the record that holds the tool's own values.
                        ' The conflict list shows records carrying it as " CURRENT VALUES".
                        ItemRec.MacNum = "00-00-00-00-00-00"
                        ItemRec.GroupID = GroupID
                        ItemRec.GroupName = GroupName
                        ItemRec.Priority = Priority
                        ItemRec.MulticastAddr = MultiAddr
                        ItemRec.MulticastPort = MultiPort
                        ItemRec.ScopeID = ScopeID

                        If m_UseSecurity Then
                            'Create a secure record
                            SecurityRec = New dbSecureGroup
                            SecurityRec.GroupID = GroupID
                            SecurityRec.SuperDest = SuperDest
                        End If

                        'Start a transaction
                        If Not dbAccess.Transaction_Begin(tStr) Then
                            AddOK = False
                        Else
                            'Add the group
                            If AddOK Then
                                If Not dbAccess.Groups_AddEdit(ItemRec, "") Then
                                    AddOK = False
                                End If
                            End If

                            'Check for a flash group conflict
                            If AddOK Then
                                ' The check sees only the new code. If it fails, the whole add is
                                ' rolled back, including the group record.
                                Dim addedCodes As New HashSet(Of String)
                                addedCodes.Add(GroupID)
                                If Not dbAccess.FlashGroups_Validate(True, False, addedCodes) Then
                                    AddOK = False
                                End If
                            End If

                            'Add the secure group if using security
                            If m_UseSecurity Then
                                If AddOK Then
                                    If Not dbAccess.SecureGroups_AddEdit(SecurityRec) Then
                                        AddOK = False
                                    End If
                                End If

                                'Remove previous permissions only if security settings already existed and are not kept
                                If AddOK And Not SecureExist And (OldSecurityRec IsNot Nothing) Then
                                    If Not dbAccess.SecureGroupMaps_Clear(GroupID) Then
                                        AddOK = False
                                    End If
                                End If

                                'Resynchronize group mappings
                                If AddOK Then
                                    If Not dbAccess.Security_Synchronize_Mappings(GroupID) Then
                                        AddOK = False
                                    End If
                                End If

                                'Set secure stamp
                                If AddOK Then
                                    ' The stamp is written before the next step, which flags boxes
                                    ' by their updated stamp.
                                    If Not dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureDest) Then
                                        AddOK = False
                                    End If
                                End If

                                'Set the update required for all boxes with updated secure stamps
                                If AddOK Then
                                    If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp() Then
                                        AddOK = False
                                    End If
                                End If
                            End If

                            'Add to the listview
                            If AddOK Then
                                ' The row is built inside the transaction, so a build failure
                                ' rolls the add back. It is added to the list only after the
                                ' commit succeeds.
                                lvItem = BuildNewCodeItem(ItemRec, SuperDest, False)
                                If lvItem Is Nothing Then
                                    AddOK = False
                                End If
                            End If

                            If Not AddOK Then
                                'Discard the transaction
                                dbAccess.Transaction_Rollback()
                            Else
                                'Commit the transaction
                                If Not dbAccess.Transaction_Commit() Then
                                    AddOK = False
                                End If
                            End If

                            If AddOK Then
                                'Update the main form when finished
                                m_MainNeedsRefresh = True

                                Me.lvCodes.Items.Add(lvItem)

                                'Update the form caption
                                SetFormCaption()

                                'Update the multicast pictures
                                SetMulticastPics()

                                Me.lvCodes.SelectedItems.Clear()
                                Me.txtDialCode.Text = ""
                                Me.txtName.Text = ""
                                Me.txtMulticastAddr.Text = ""
                                Me.txtMulticastPort.Text = ""
                                Me.chkSuperDest.Checked = m_DefSuperDest
                                ' Width -2 sizes the last column to its header or contents,
                                ' whichever is wider, and lets it fill the remaining width of the
                                ' list.
                                Me.lvCodes.Columns(Me.lvCodes.Columns.Count - 1).Width = -2
                            End If
                        End If

                        If Not AddOK And Not MsgShown Then
                            'Show the normal cursor
                            Me.Cursor = Cursors.Default

                            MsgBox("The audio group could not be added at this time.", MsgBoxStyle.Exclamation, "Data Error")
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            dbAccess.Transaction_Rollback(tStr)
            Trace.WriteLine(ex.ToString())

        Finally
            'Show the normal cursor
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    'Delete the selected group
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Dim sMsg, sTitle As String
        Dim GroupID As String = ""
        Dim IsOK As Boolean
        Dim DelError As Boolean
        Dim tStr As String = ""
        Dim tmpBool As Boolean
        Dim CtlName As String = ""
        Dim OneItem As Boolean
        Dim lvItem As ListViewItem
        Dim lvItemList As New List(Of ListViewItem)

        Try

            OneItem = False

            'Get the name of the current control
            If Not (Me.ActiveControl Is Nothing) Then
                ' Captured before the confirmation box and the deletes move focus, so focus can go
                ' back to the Delete button afterwards when the user started from it.
                CtlName = UCase(Me.ActiveControl.Name)
            End If

            'If a group is selected and the user really wants to remove it.
            If lvCodes.SelectedItems.Count > 0 Then

                'Update the message for single or multiple items to be deleted
                If lvCodes.SelectedItems.Count = 1 Then
                    OneItem = True

                    'Get the group name
                    GroupID = lvCodes.SelectedItems(0).SubItems(CodeIDCol).Text

                    'Build the message to show
                    sTitle = "Delete Group"
                    sMsg = "Delete the audio group '" & GroupID & "' from the system?"

                Else
                    'Build the message to show
                    sTitle = "Delete Groups"
                    sMsg = "Delete the selected audio groups from the system?"

                End If

                'Check with the user
                If MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, sTitle) = MsgBoxResult.Yes Then

                    DelError = False


                    'Show a wait cursor
                    Me.Cursor = Cursors.WaitCursor

                    'Cycle through the selected groups
                    If Not dbAccess.Transaction_MultiBegin() Then
                        DelError = True
                    Else
                        Try
                            ' Each group gets its own transaction inside the multi-transaction. A
                            ' failure rolls back only that group, so groups already committed stay
                            ' deleted and their rows are still removed.
                            For Each lvItem In lvCodes.SelectedItems
                                Try
                                    tStr = ""
                                    IsOK = True

                                    GroupID = lvItem.SubItems(CodeIDCol).Text

                                    'See if the group has an ID
                                    If Len(GroupID) = 0 Then
                                        IsOK = False
                                    Else
                                        'Start a transaction
                                        If Not dbAccess.Transaction_Begin(tStr) Then
                                            IsOK = False
                                        Else
                                            'Delete the group
                                            If IsOK Then
                                                If Not dbAccess.Groups_DeleteEntries(GroupID, True) Then
                                                    IsOK = False
                                                End If
                                            End If

                                            'Verify the update
                                            If IsOK Then
                                                If Not dbAccess.Groups_SyncAfterCodeChange(False, False, GroupID, "", tmpBool) Then
                                                    IsOK = False
                                                End If
                                            End If

                                            'Set security stamp only for the first group that is deleted
                                            If IsOK And lvItemList.Count = 0 And m_UseSecurity Then
                                                If Not dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureDest) Then
                                                    IsOK = False
                                                End If
                                            End If

                                            'Set the update required for all boxes with updated secure stamp
                                            If IsOK And lvItemList.Count = 0 And m_UseSecurity Then
                                                If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp() Then
                                                    IsOK = False
                                                End If
                                            End If

                                            If Not IsOK Then
                                                'Discard the transaction
                                                dbAccess.Transaction_Rollback()
                                            Else
                                                'Commit the transaction
                                                If Not dbAccess.Transaction_Commit() Then

                                                    IsOK = False

                                                Else
                                                    'Reset the transaction name to avoid rollback if future transactions fail.
                                                    tStr = ""
                                                    lvItemList.Add(lvItem)
                                                End If
                                            End If
                                        End If
                                    End If

                                Catch ex As Exception
                                    IsOK = False
                                    dbAccess.Transaction_Rollback(tStr)

                                    Trace.WriteLine(ex.ToString())

                                Finally
                                    If Not IsOK Then
                                        DelError = True
                                    End If
                                End Try
                            Next

                        Catch ex As Exception
                            DelError = True

                            Trace.WriteLine(ex.ToString())
                        Finally

                            'End the transaction
                            If Not dbAccess.Transaction_MultiEnd() Then
                                DelError = True
                            Else
                                If lvItemList.Count > 0 Then
                                    Try
                                        'Finish up the change
                                        m_MainNeedsRefresh = True
                                        Me.lvCodes.BeginUpdate()
                                        For Each lvItem In lvItemList
                                            ' Rows are removed only after the loop, because
                                            ' removing an item changes SelectedItems while it is
                                            ' being enumerated. Only rows whose own transaction
                                            ' committed are in this list.
                                            lvItem.Remove()
                                        Next
                                    Catch ex2 As Exception

                                        Trace.WriteLine(ex2.ToString())
                                    Finally
                                        Me.lvCodes.EndUpdate()
                                        'Handle the items lefts in the list
                                        RefreshAfterDelete()
                                    End Try
                                End If
                            End If
                        End Try
                    End If

                    If DelError Then
                        'Show the normal cursor
                        Me.Cursor = Cursors.Default

                        If OneItem And Len(GroupID) > 0 Then
                            sMsg = "The audio group '" & GroupID & "' could not be properly removed at this time."
                        Else
                            sMsg = "All selected groups could not be properly removed at this time."
                        End If

                        MsgBox(sMsg, MsgBoxStyle.Exclamation, "Data Error")
                    End If

                    If CtlName = cmdDelete.Name.ToUpper() Then
                        'If the cursor was here let the user know that it worked and was deleted
                        If cmdDelete.Enabled Then
                            cmdDelete.Focus()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            'Show the normal cursor
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    'Delete all groups
    Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click

        Dim Ret As Boolean
        Dim tStr As String = ""
        Dim tmpBool As Boolean

        ' The confirmation uses DefaultButton2, so pressing Enter answers No.
        Try
            'Make sure there are items to delete
            If lvCodes.Items.Count > 0 Then

                'Ask the user if they really want to delete all groups.
                If MsgBox("Delete all audio groups from the system?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Delete All Groups") = MsgBoxResult.Yes Then

                    ' Unlike Delete, this is one transaction. Either every group is removed and
                    ' the list cleared, or nothing changes.
                    Ret = True

                    'Show a wait cursor
                    Me.Cursor = Cursors.WaitCursor

                    'Start a transaction
                    If Not dbAccess.Transaction_Begin(tStr) Then
                        Ret = False
                    Else
                        'Remove all existing groups
                        If Ret Then
                            If Not dbAccess.Groups_DeleteAll(True) Then
                                Ret = False
                            End If
                        End If

                        'Verify the update
                        If Ret Then
                            If Not dbAccess.Groups_SyncAfterCodeChange(True, False, "", "", tmpBool) Then
                                Ret = False
                            End If
                        End If

                        'Set security stamp
                        If Ret Then
                            If m_UseSecurity Then
                                If Not dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureDest) Then
                                    Ret = False
                                End If
                            End If
                        End If

                        'Set the update required for all boxes with updated secure stamp
                        If Ret Then
                            If m_UseSecurity Then
                                If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp() Then
                                    Ret = False
                                End If
                            End If
                        End If

                        If Not Ret Then
                            'Discard the transaction
                            dbAccess.Transaction_Rollback()
                        Else
                            'Commit the transaction
                            If Not dbAccess.Transaction_Commit Then
                                Ret = False
                            Else
                                Try
                                    'Update the main form when finished
                                    m_MainNeedsRefresh = True
                                    Me.lvCodes.BeginUpdate()
                                    ' The list is cleared only after the commit, so a failed
                                    ' delete leaves every row in place.
                                    Me.lvCodes.Items.Clear()
                                Catch ex As Exception
                                    Trace.WriteLine(ex.ToString())
                                Finally
                                    Me.lvCodes.EndUpdate()
                                    RefreshAfterDelete()
                                End Try
                            End If
                        End If
                    End If

                    If Not Ret Then
                        'Show the normal cursor
                        Me.Cursor = Cursors.Default

                        MsgBox("All groups could not be properly removed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End If
            End If

        Catch ex As Exception
            dbAccess.Transaction_Rollback(tStr)
            Trace.WriteLine(ex.ToString())

        Finally
            'Show the normal cursor
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    'Show the form for setting audio groups for flashers
    Private Sub cmdFlashers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFlashers.Click

        Dim mForm As frmFlashGroups
        Dim Ret As DialogResult

        Try
            'Create the form
            mForm = New frmFlashGroups

            'Show the form
            Ret = mForm.ShowDialog()

            'Close the form
            mForm.Dispose()

            'Reset the flash conflict state if form was closed normally
            If Ret = Windows.Forms.DialogResult.OK Then
                SetupForFlasherConflicts()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Show the security form
    Private Sub cmdSecurity_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSecurity.Click

        Dim GroupID As String
        Dim OrigImg As Integer
        Dim NewImg As Integer
        Dim lvItem As ListViewItem
        Dim mForm As frmSecurityGroup

        Try

            If (Me.lvCodes.SelectedItems.Count = 1) Then
                lvItem = Me.lvCodes.SelectedItems(0)

                'Get the selected ID
                GroupID = lvItem.SubItems(CodeIDCol).Text
                ' This is kept to skip re-imaging and re-sorting when the security form leaves the
                ' SuperDest image unchanged.
                OrigImg = lvItem.ImageIndex

                If Len(GroupID) > 0 Then
                    'Show a wait cursor for when we exit
                    Me.Cursor = Cursors.WaitCursor

                    mForm = New frmSecurityGroup

                    'Populate the security form
                    mForm.GroupID = GroupID

                    'Show the form modal
                    mForm.ShowDialog()

                    If mForm.DialogResult = Windows.Forms.DialogResult.OK Then
                        If mForm.GroupChanged Then
                            'Update the main form when finished
                            m_MainNeedsRefresh = True

                            'Update the listview appropriately
                            NewImg = SecurityImages.GetAudioIndex(mForm.IsSuperDest)

                            'Update the image, if necessary
                            If NewImg <> OrigImg Then
                                'Set sorting to off so listview items are no longer links
                                Me.lvCodes.ListViewItemSorter = Nothing

                                lvItem.ImageIndex = NewImg
                                ' SetupForSelectedCode reads this Tag to set the SuperDest box, so
                                ' it must always hold the same index as ImageIndex.
                                lvItem.SubItems(CodeImgCol).Tag = NewImg

                                'Resort the codes if necessary
                                If Me.CodeSorter.ColumnForSort = CodeImgCol Then
                                    ' Only a sort on the image column can move the changed row, so
                                    ' other sort orders are left untouched.
                                    Me.CodeSorter.SortListView(Me.lvCodes)

                                    'Ensure the selected item is visible
                                    lvItem.EnsureVisible()
                                End If
                            End If

                            'Reset the form with the default values
                            SetupForSelectedCode()
                        End If
                    End If

                    'Release the form resources
                    mForm.Dispose()
                    mForm = Nothing
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally

            'Show the normal cursor
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    'Populate the form with the selected item in the conflict listview
    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click

        Dim cValue As Integer
        Dim sValue As Integer
        Dim NoErr As Boolean
        Dim lvItem As ListViewItem

        Try
            ' This needs one conflict row and exactly one code selected. The dial code is reset to
            ' the selected row's code, so the update below keeps the code and only replaces the
            ' other fields with the chosen source's values.
            If Me.lvConflicts.SelectedItems.Count = 1 And Me.lvCodes.SelectedItems.Count = 1 Then
                'Default to no error
                NoErr = True

                'Set the group ID to be the same as the current show entry
                Me.txtDialCode.Text = Me.lvCodes.SelectedItems(0).SubItems(CodeIDCol).Text

                'Get the selected item to become the base
                lvItem = Me.lvConflicts.SelectedItems(0)

                'Set the name
                Me.txtName.Text = lvItem.SubItems(ConfNameCol).Text

                'Set the priority
                cValue = CInt(Val(lvItem.SubItems(ConfPriCol).Tag))
                ' The priority is read from the Tag, so it is numeric even when the text shows
                ' something else. A value outside 0-99 has no combo entry and blocks the update.
                If Not modUtility.SelectComboValue(Me.cboPriority, cValue) Then
                    NoErr = False
                End If

                'Set the scope
                If m_AllowScope Then
                    sValue = CInt(Val(lvItem.SubItems(ConfScopeCol).Tag))
                    ' A scope ID missing from the combo blocks the update the same way.
                    If Not modUtility.SelectComboByValue(Me.cboScope, sValue) Then
                        NoErr = False
                    End If
                End If

                'Set the Multicast addr/port
                If m_AllowMulticast Then
                    Me.txtMulticastAddr.Text = lvItem.SubItems(ConfAddrCol).Text
                    Me.txtMulticastPort.Text = lvItem.SubItems(ConfPortCol).Text
                End If

                'Notify of errors
                If Not NoErr Then
                    MsgBox("The selected entry cannot be used to resolve the conflicts.", MsgBoxStyle.Exclamation, "Invalid Data")
                Else
                    ' The update runs the full VerifyData checks and its own transaction. A chosen
                    ' row that fails those checks is rejected there with its own message.
                    cmdUpdate_Click(Me.cmdUpdate, New System.EventArgs())
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Update the selected group definition
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click

        Dim ndx As Integer
        Dim MsgShown As Boolean
        Dim GroupID As String
        Dim GroupName As String
        Dim Priority As Integer
        Dim ScopeID As Integer
        Dim MultiAddr As String = ""
        Dim MultiPort As Integer = 0
        Dim SuperDest As Boolean
        Dim CurrentID As String
        Dim tImage As Integer
        Dim GoodUpd As Boolean
        Dim tStr As String = ""
        Dim Idchanged As Boolean
        Dim DataChanged As Boolean

        Dim lvItem As ListViewItem
        Dim ItemRec As dbGroup
        Dim PermRec As dbPermGroup
        Dim SecurityRec As dbSecureGroup = Nothing
        Dim SecurityMaps As List(Of dbSecureID) = Nothing
        Dim PermMaps As List(Of dbPermGroup) = Nothing

        Try

            'Is a row selected
            If Me.lvCodes.SelectedItems.Count = 1 Then

                ' The record, its security entry and the permission maps are all rewritten in one
                ' transaction, possibly under a new dial code.
                GoodUpd = True
                DataChanged = False
                lvItem = Me.lvCodes.SelectedItems(0)
                CurrentID = lvItem.SubItems(CodeIDCol).Text

                'Verify the data
                If Not VerifyData(MsgShown, CurrentID) Then
                    GoodUpd = False
                Else
                    'Show a wait cursor while enumerating and loading the codes
                    Me.Cursor = Cursors.WaitCursor

                    'Read the current fields to be saved
                    GroupID = txtDialCode.Text

                    'Get the actual string value for name
                    GroupName = FixStringForTool(txtName.Text)
                    Priority = CInt(Me.cboPriority.SelectedItem.ToString)
                    If m_AllowScope Then
                        ScopeID = CType(cboScope.SelectedItem, clsItemForList).ItemVal
                    End If
                    If m_AllowMulticast And ScopeID = 0 Then
                        MultiAddr = txtMulticastAddr.Text
                        MultiPort = CInt(Val(txtMulticastPort.Text))
                    End If
                    If (Len(MultiAddr) = 0) Or (MultiPort = 0) Then
                        MultiAddr = ""
                        MultiPort = 0
                    End If

                    'Create a new record to hold the data
                    ItemRec = New dbGroup
                    ItemRec.MacNum = "00-00-00-00-00-00"
                    ItemRec.GroupID = GroupID
                    ItemRec.GroupName = GroupName
                    ItemRec.Priority = Priority
                    ItemRec.MulticastAddr = MultiAddr
                    ItemRec.MulticastPort = MultiPort
                    ItemRec.ScopeID = ScopeID

                    'Set all default permissions to the new request
                    If m_UseSecurity Then
                        SuperDest = chkSuperDest.Checked

                        SecurityRec = New dbSecureGroup
                        SecurityRec.GroupID = GroupID
                        SecurityRec.SuperDest = SuperDest

                        'Default to allow any new secure IDs to pick up the current dial dest rights (unset)
                        Dim DenyAllowed As Boolean = Not SuperDest

                        PermMaps = New List(Of dbPermGroup)
                        If Not dbAccess.SecureIDS_GetAll(DenyAllowed, SecurityMaps) Then
                            GoodUpd = False
                        ElseIf SecurityMaps.Count > 0 Then
                            For ndx = 0 To SecurityMaps.Count - 1
                                ' Every secure ID returned gets a map that allows dialling this
                                ' code. The filter passed to the query depends only on SuperDest.
                                PermRec = New dbPermGroup
                                PermRec.GroupID = GroupID
                                PermRec.SecureID = SecurityMaps(ndx).SecureID
                                PermRec.DialAllowed = True

                                PermMaps.Add(PermRec)
                            Next
                        End If
                    End If

                    'Update the code and center information if valid
                    If GoodUpd Then

                        'Start a transaction
                        If Not dbAccess.Transaction_Begin(tStr) Then
                            GoodUpd = False
                        Else
                            'Update the record
                            If GoodUpd Then
                                If Not dbAccess.Groups_AddEdit(ItemRec, CurrentID) Then
                                    GoodUpd = False
                                End If
                            End If

                            'Verify the update
                            If GoodUpd Then
                                If Not dbAccess.Groups_SyncAfterCodeChange(False, True, CurrentID, GroupID, Idchanged) Then
                                    GoodUpd = False
                                End If
                            End If

                            'Clean up any boxes trying to use this cache group in their audio hallways
                            If GoodUpd AndAlso ItemRec.ScopeID > 0 Then
                                If Not dbAccess.Groups_CleanScopedGroup(GroupID) Then
                                    GoodUpd = False
                                End If
                            End If

                            If m_UseSecurity Then

                                If GoodUpd Then
                                    If Not dbAccess.SecureGroups_AddEdit(SecurityRec) Then
                                        GoodUpd = False
                                    End If
                                End If

                                'Update the codes for the securityIDS
                                If GoodUpd Then
                                    ' With no maps, DataChanged stays False and the resync below
                                    ' is skipped.
                                    If PermMaps.Count > 0 Then
                                        If Not dbAccess.SecureGroupMaps_SetPermByGroup(GroupID, PermMaps, DataChanged) Then
                                            GoodUpd = False
                                        End If
                                    End If
                                End If

                                'Resynchronize group mappings
                                If GoodUpd Then
                                    If DataChanged Then
                                        If Not dbAccess.Security_Synchronize_Mappings(GroupID) Then
                                            GoodUpd = False
                                        End If
                                    End If
                                End If

                                'Set secure stamp on all related boxes
                                If GoodUpd Then
                                    If Not dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureDest) Then
                                        GoodUpd = False
                                    End If
                                End If

                                'Set the update required for all boxes with updated secure stamps
                                If GoodUpd Then
                                    If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp() Then
                                        GoodUpd = False
                                    End If
                                End If
                            End If

                            'Handle the success or failure
                            If Not GoodUpd Then
                                'Discard the transaction
                                dbAccess.Transaction_Rollback()
                            Else
                                'Commit the transaction
                                If Not dbAccess.Transaction_Commit Then
                                    GoodUpd = False

                                Else
                                    m_MainNeedsRefresh = True

                                    'Update the item with the new values
                                    lvItem.Name = GroupID
                                    ' After a successful update the row counts as resolved: Tag
                                    ' False and normal colours on every field. SetMulticastPics
                                    ' relies on that Tag before it resets the dial code colour.
                                    lvItem.Tag = False
                                    lvItem.SubItems(CodeIDCol).Text = GroupID
                                    lvItem.SubItems(CodeNameCol).Text = GroupName
                                    lvItem.SubItems(CodePriCol).Text = CStr(Priority)
                                    lvItem.SubItems(CodePriCol).Tag = Priority

                                    If m_AllowScope Then
                                        lvItem.SubItems(CodeScopeCol).Text = GetScopeDesc(ScopeID)
                                        lvItem.SubItems(CodeScopeCol).Tag = ScopeID
                                    End If

                                    If m_AllowMulticast Then
                                        lvItem.SubItems(CodeAddrCol).Text = MultiAddr
                                        If MultiPort > 0 Then
                                            lvItem.SubItems(CodePortCol).Text = CStr(MultiPort)
                                        Else
                                            lvItem.SubItems(CodePortCol).Text = ""
                                        End If
                                    End If

                                    If m_UseSecurity Then
                                        tImage = SecurityImages.GetAudioIndex(SuperDest)

                                        lvItem.ImageIndex = tImage
                                        lvItem.SubItems(CodeImgCol).Tag = tImage
                                    End If

                                    'Update to show the current values
                                    lvItem.SubItems(CodeIDCol).ForeColor = SystemColors.WindowText
                                    lvItem.SubItems(CodeNameCol).ForeColor = SystemColors.WindowText
                                    lvItem.SubItems(CodePriCol).ForeColor = SystemColors.WindowText

                                    If m_AllowScope Then
                                        lvItem.SubItems(CodeScopeCol).ForeColor = SystemColors.WindowText
                                    End If

                                    If m_AllowMulticast Then
                                        lvItem.SubItems(CodeAddrCol).ForeColor = SystemColors.WindowText
                                        lvItem.SubItems(CodePortCol).ForeColor = SystemColors.WindowText
                                    End If

                                    'Resort the list
                                    Me.lvCodes.Sort()

                                    ' Unselect the selected items
                                    Me.lvCodes.SelectedItems.Clear()

                                    'Update the form caption
                                    SetFormCaption()
                                End If
                            End If
                        End If
                    End If
                End If

                'Did the update fail
                If Not GoodUpd And Not MsgShown Then
                    MsgShown = True

                    'Show the normal cursor
                    Me.Cursor = Cursors.Default

                    MsgBox("The selected group could not be completely updated at this time.", MsgBoxStyle.Exclamation, "Data Error")
                End If

                ' When a message was shown, the selection is kept so the entered values stay in
                ' place for correction.
                If Not MsgShown Then
                    Me.lvCodes.SelectedItems.Clear()
                End If
            End If

        Catch ex As Exception
            dbAccess.Transaction_Rollback(tStr)
            Trace.WriteLine(ex.ToString())

        Finally
            'Show the normal cursor
            Me.Cursor = Cursors.Default

            'Update the form caption
            SetFormCaption()

            'Update the multicast pictures
            SetMulticastPics()

            'Update the warning tab for flasher settings
            SetupForFlasherConflicts()

        End Try

    End Sub

    'See if the scope item changed
    Private Sub cboScope_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboScope.SelectedIndexChanged

        Dim ScopeID As Integer = 0

        Try
            If m_AllowScope Then
                If Me.cboScope.SelectedIndex >= 0 Then
                    ScopeID = CType(cboScope.SelectedItem, clsItemForList).ItemVal
                End If

                ' ScopeID stays 0 when nothing is selected. Any scope other than local hides the
                ' alternate multicast fields, matching Add and Update, which ignore them when the
                ' scope is not 0. Hidden text keeps its value but is not saved.
                If ScopeID = 0 Then
                    Me.lblMulticastAddr.Visible = m_AllowMulticast
                    Me.txtMulticastAddr.Visible = m_AllowMulticast
                    Me.lblMulticastPort.Visible = m_AllowMulticast
                    Me.txtMulticastPort.Visible = m_AllowMulticast
                Else
                    Me.lblMulticastAddr.Visible = False
                    Me.txtMulticastAddr.Visible = False
                    Me.lblMulticastPort.Visible = False
                    Me.txtMulticastPort.Visible = False
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'See if the SuperDest entry has been changed
    Private Sub chkSuperDest_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSuperDest.CheckedChanged

        Try
            If m_UseSecurity Then
                pbSuperDest.Visible = chkSuperDest.Checked
            Else
                pbSuperDest.Visible = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    'Sort the list when a column is clicked
    Private Sub lvCodes_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvCodes.ColumnClick

        Try

            ' While this flag is set, SetupForSelectedCode ignores any selection events raised by
            ' the sort. The extra last argument is passed only for the image and scope columns,
            ' whose Tag holds the number (image index, scope ID) while the text shows a picture or
            ' a description.
            m_IgnoreClicks = True

            'Sort on the correct column
            If m_AllowMulticast And e.Column = CodePortCol Then
                'Sort the multicast port as numeric
                Me.CodeSorter.SortOnColumnClick(Me.lvCodes, e.Column, True)

            ElseIf m_UseSecurity And e.Column = CodeImgCol Then
                'Sort the security image column as numeric
                Me.CodeSorter.SortOnColumnClick(Me.lvCodes, e.Column, True, True)

            ElseIf m_AllowScope And e.Column = CodeScopeCol Then
                'Sort the scope column as numeric
                Me.CodeSorter.SortOnColumnClick(Me.lvCodes, e.Column, True, True)

            ElseIf e.Column = CodePriCol Then
                'Sort the priority column as numeric
                Me.CodeSorter.SortOnColumnClick(Me.lvCodes, e.Column, True)

            Else
                Me.CodeSorter.SortOnColumnClick(Me.lvCodes, e.Column)

            End If

            m_IgnoreClicks = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Setup the form for the selected code item
    Private Sub lvCodes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCodes.DoubleClick

        Try
            SetupForSelectedCode()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Delete the selected item (if any)
    Private Sub lvCodes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCodes.KeyDown

        Try
            If e.KeyCode = Keys.Delete Then
                If Me.lvCodes.SelectedItems.Count > 0 Then
                    Me.cmdDelete_Click(Me.lvCodes, New System.EventArgs)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Select the current item from the list
    Private Sub lvCodes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCodes.SelectedIndexChanged

        Try
            SetupForSelectedCode()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Sort the conflict list when a column is clicked
    Private Sub lvConflicts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvConflicts.ColumnClick

        Try

            'Sort on the correct column
            If m_AllowMulticast And e.Column = ConfPortCol Then
                'Sort the multicast port as numeric
                Me.ConfSorter.SortOnColumnClick(Me.lvConflicts, e.Column, True)

            ElseIf m_AllowScope And e.Column = ConfScopeCol Then
                'Sort the scope item as numeric
                Me.ConfSorter.SortOnColumnClick(Me.lvConflicts, e.Column, True, True)

            ElseIf e.Column = ConfPriCol Then
                'Sort the priority column as numeric
                Me.ConfSorter.SortOnColumnClick(Me.lvConflicts, e.Column, True)

            Else
                Me.ConfSorter.SortOnColumnClick(Me.lvConflicts, e.Column)

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Restrict the user to typing only digits
    Private Sub DigitsKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDialCode.KeyPress, txtMulticastPort.KeyPress

        Dim KeyAscii As Integer

        Try
            ' Only typed keys are filtered; VerifyData checks the final text again with AllDigits.
            ' A key the helper sets to 0 is swallowed, and so is any key whose check throws.
            KeyAscii = AscW(e.KeyChar)
            modUtility.Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True

        End Try

    End Sub

    'Restrict the user to typing only valid IP address characters
    Private Sub txtMulticastAddr_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMulticastAddr.KeyPress

        Dim KeyAscii As Integer

        Try
            ' VerifyData still checks the whole address with ValidMulticast.
            KeyAscii = AscW(e.KeyChar)
            modUtility.Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True

        End Try

    End Sub

    'Restrict the user to typing only valid name characters
    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress

        Dim KeyAscii As Integer

        Try
            ' The name still passes through FixStringForTool before it is saved.
            KeyAscii = AscW(e.KeyChar)
            modUtility.Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True

        End Try

    End Sub

    'Build the list images for security where needed
    Private Function BuildImageList() As Boolean

        Dim ilIcons As ImageList = Nothing
        Dim ilScaled As ImageList = Nothing

        Try
            ' The list view's image list is assigned in Finally, so without security, or after any
            ' failure, the list view has no images.
            BuildImageList = True

            'Build the image list only for security
            If m_UseSecurity Then
                ilIcons = SecurityImages.CreateImageList(m_Scaler.UseLargeImages)

                If ilIcons Is Nothing Then
                    BuildImageList = False
                Else
                    ilScaled = m_Scaler.ScaleImageListByCurrent(ilIcons, True, True)
                End If
            End If

        Catch ex As Exception
            BuildImageList = False
            Trace.WriteLine(ex.ToString())

        Finally
            'Use the data in the list view
            Me.lvCodes.SmallImageList = ilScaled

        End Try

    End Function

    'Build a new code item from the received parameters
    Private Function BuildNewCodeItem(ByVal GroupRec As dbGroup, ByVal SuperDest As Boolean, ByVal CheckMultiConflicts As Boolean) As ListViewItem

        ' Subitems must be added in the order SetupListColumns numbers the columns: optional
        ' image, dial code, name, priority, optional scope, then optional address and port. Any
        ' error returns Nothing, which callers treat as a failure.
        Try
            Dim NewImg As Integer
            Dim tScope As String
            Dim lvCodeItem As ListViewItem
            Dim lvCodeSub As ListViewItem.ListViewSubItem

            'Build the code with the needed fields
            If m_UseSecurity Then
                ' With security, the item's own text is the empty image column and the code is the
                ' first subitem, so CodeIDCol is 1. Without security, the code is the item text
                ' and CodeIDCol is 0.
                lvCodeItem = New ListViewItem("")
                lvCodeItem.SubItems.Add(GroupRec.GroupID)

                NewImg = SecurityImages.GetAudioIndex(SuperDest)
                lvCodeItem.ImageIndex = NewImg
                lvCodeItem.SubItems(CodeImgCol).Tag = NewImg

            Else
                'No security so just add a valid empty item to serve as the object for the first item.
                lvCodeItem = New ListViewItem(GroupRec.GroupID)
            End If

            'Add the tag
            lvCodeItem.Name = GroupRec.GroupID
            ' Tag False marks a row with no differing sources. LoadData sets it True when a later
            ' record disagrees.
            lvCodeItem.Tag = False

            'Allow colors for subitems
            lvCodeItem.UseItemStyleForSubItems = False

            lvCodeItem.SubItems.Add(GroupRec.GroupName)

            lvCodeSub = New ListViewItem.ListViewSubItem
            lvCodeSub.Text = CStr(GroupRec.Priority)
            ' The Tag keeps the number, so comparison and numeric sorting still work after the
            ' text is replaced with the conflict string.
            lvCodeSub.Tag = GroupRec.Priority
            lvCodeItem.SubItems.Add(lvCodeSub)

            If m_AllowScope Then
                tScope = GetScopeDesc(GroupRec.ScopeID)

                lvCodeSub = New ListViewItem.ListViewSubItem
                lvCodeSub.Text = tScope
                lvCodeSub.Tag = GroupRec.ScopeID
                lvCodeItem.SubItems.Add(lvCodeSub)
            End If

            If m_AllowMulticast Then
                lvCodeItem.SubItems.Add(GroupRec.MulticastAddr)

                lvCodeSub = New ListViewItem.ListViewSubItem
                ' Port 0 means none and is shown blank.
                lvCodeSub.Text = If(GroupRec.MulticastPort = 0, "", CStr(GroupRec.MulticastPort))
                lvCodeItem.SubItems.Add(lvCodeSub)

                If CheckMultiConflicts Then
                    ' Only LoadData asks for this check. Add passes False.
                    SetItemConflicts(lvCodeItem, GroupRec.GroupID, GroupRec.MulticastAddr, GroupRec.MulticastPort)
                End If
            End If

            Return lvCodeItem

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Nothing

        End Try

    End Function

    'Get a string description of the specified scope
    Private Function GetScopeDesc(ByVal ScopeID As Integer) As String

        Dim tStr As String = ""

        Try
            'Look for a description
            If Me.m_ScopeDescs IsNot Nothing Then
                If Me.m_ScopeDescs.ContainsKey(ScopeID) Then
                    tStr = Me.m_ScopeDescs.Item(ScopeID)
                End If
            End If

            'Build a new desc if needed
            If tStr.Length = 0 Then
                ' An unknown ID, or one with an empty description, is shown as the bare number.
                ' For example, 5 becomes "5 - ".
                tStr = CStr(ScopeID) & " - "
            End If

            Return tStr

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return tStr

        End Try

    End Function

    'Load the list with the saved data
    Private Function LoadData() As Boolean

        ' Groups_GetAllDistinct can return several records for one dial code, one per source. The
        ' first record for a code supplies the row. Each later record is compared field by field,
        ' and any field that differs is shown as the conflict string in CONF_COLOR.
        Dim NoErrs As Boolean
        Dim saveMsgFlag As Boolean
        Dim GroupID As String
        Dim groupname As String
        Dim priority As Integer
        Dim maddr As String
        Dim mport As Integer
        Dim scope As Integer
        Dim SuperDest As Boolean

        Dim lvItem As ListViewItem
        Dim PermItems As List(Of dbGroup) = Nothing
        Dim SecureGroups As Dictionary(Of String, dbSecureGroup) = Nothing
        Dim CachedItems As New Dictionary(Of String, ListViewItem)

        Try
            NoErrs = True
            ' The flag stays True while the list is cleared and refilled, so selection events do
            ' not rebuild the edit fields. The caller's value is restored in Finally.
            saveMsgFlag = m_IgnoreClicks
            m_IgnoreClicks = True

            Me.lvCodes.BeginUpdate()
            ' With no sorter, each Add lands at the end instead of triggering a sort.
            Me.lvCodes.ListViewItemSorter = Nothing
            Me.lvCodes.Items.Clear()
            Me.lvCodes.Columns(Me.lvCodes.Columns.Count - 1).Width = -2

            'Get all the Permission entries
            If Not dbAccess.Groups_GetAllDistinct(PermItems) Then
                NoErrs = False

            ElseIf PermItems.Count > 0 Then
                'If using Security, get all SecureGroup entries
                If m_UseSecurity Then
                    If Not dbAccess.SecureGroups_GetAll(False, SecureGroups) Then
                        NoErrs = False
                    End If
                End If

                'Cycle through and add each item
                For Each PermRec As dbGroup In PermItems
                    lvItem = Nothing
                    SuperDest = False

                    'Setup values for this DB code entry
                    GroupID = PermRec.GroupID
                    groupname = PermRec.GroupName
                    priority = PermRec.Priority
                    maddr = PermRec.MulticastAddr
                    mport = PermRec.MulticastPort
                    scope = PermRec.ScopeID

                    'See if an entry for this code has already been added
                    If CachedItems.ContainsKey(GroupID) Then
                        lvItem = CachedItems.Item(GroupID)
                    End If

                    'See if this is a master or conflict entry
                    If lvItem Is Nothing Then
                        'Add the code that was read
                        If m_UseSecurity AndAlso (SecureGroups IsNot Nothing) AndAlso SecureGroups.ContainsKey(GroupID) Then
                            ' If the secure group list could not be read, SuperDest stays False
                            ' for every row.
                            SuperDest = SecureGroups.Item(GroupID).SuperDest
                        End If

                        ' Multicast clashes are checked only on the first record for a code.
                        lvItem = BuildNewCodeItem(PermRec, SuperDest, True)
                        If lvItem Is Nothing Then
                            NoErrs = False
                        Else
                            Me.lvCodes.Items.Add(lvItem)

                            'Remember the item for this code
                            CachedItems.Add(GroupID, lvItem)
                        End If

                    Else
                        'Set as a Conflict item
                        lvItem.Tag = True
                        lvItem.SubItems(CodeIDCol).ForeColor = CONF_COLOR

                        'Check for conflicting name
                        If StrComp(lvItem.SubItems(CodeNameCol).Text, groupname, vbBinaryCompare) <> 0 Then
                            lvItem.SubItems(CodeNameCol).ForeColor = CONF_COLOR
                            lvItem.SubItems(CodeNameCol).Text = ConflictStr
                        End If

                        'Check for conflicting priority
                        If CInt(Val(lvItem.SubItems(CodePriCol).Tag)) <> priority Then
                            lvItem.SubItems(CodePriCol).ForeColor = CONF_COLOR
                            lvItem.SubItems(CodePriCol).Text = ConflictStr
                        End If

                        'Check for conflicting scope
                        If m_AllowScope Then
                            If CInt(Val(lvItem.SubItems(CodeScopeCol).Tag)) <> scope Then
                                lvItem.SubItems(CodeScopeCol).ForeColor = CONF_COLOR
                                lvItem.SubItems(CodeScopeCol).Text = ConflictStr
                            End If
                        End If

                        'Check for conflicting multicast
                        If m_AllowMulticast Then
                            If UCase(lvItem.SubItems(CodeAddrCol).Text) <> UCase(maddr) Then
                                lvItem.SubItems(CodeAddrCol).ForeColor = CONF_COLOR
                                lvItem.SubItems(CodeAddrCol).Text = ConflictStr
                            End If

                            'Check for conflicting multicast port
                            If CInt(Val(lvItem.SubItems(CodePortCol).Text)) <> mport Then
                                lvItem.SubItems(CodePortCol).ForeColor = CONF_COLOR
                                lvItem.SubItems(CodePortCol).Text = ConflictStr
                            End If
                        End If

                        'Make sure the selected item is set
                        CachedItems(GroupID) = lvItem
                    End If
                Next PermRec
            End If

            'Set column size to match headers or entries, whichever is wider
            Me.lvCodes.Columns(Me.lvCodes.Columns.Count - 1).Width = -2

            'Set the codes to sorted by dial code
            Me.CodeSorter.ColumnForSort = CodeIDCol
            ' This always resets to ascending dial-code order, whatever column the user last
            ' clicked.
            Me.CodeSorter.IsNumericColumn = False
            Me.CodeSorter.OrderForSort = SortOrder.Ascending
            Me.CodeSorter.UseColumnTag = False
            Me.CodeSorter.SortListView(Me.lvCodes)

            Return NoErrs

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            Me.lvCodes.EndUpdate()

            'Update the form caption
            SetFormCaption()

            'Update the multicast pictures
            SetMulticastPics()

            'Update the warning tab for flasher settings
            SetupForFlasherConflicts()

            m_IgnoreClicks = saveMsgFlag
        End Try

    End Function

    'Reset the form after deleting the selected item(s) from the list
    Private Sub RefreshAfterDelete()

        Try
            'Set column size to match headers or entries, whichever is wider
            Me.lvCodes.Columns(Me.lvCodes.Columns.Count - 1).Width = -2

            'Select the focused remaining item, if any
            If (Me.lvCodes.Items.Count > 0) Then
                ' Selecting the focused row raises SelectedIndexChanged, which refreshes the
                ' fields. Only when nothing ends up selected are they refreshed directly below.
                If (Me.lvCodes.SelectedItems.Count = 0) Then
                    If (Me.lvCodes.FocusedItem IsNot Nothing) Then
                        Me.lvCodes.FocusedItem.Selected = True
                    End If
                End If
            End If

            'Update the item displayed
            If (Me.lvCodes.SelectedItems.Count = 0) Then
                SetupForSelectedCode()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            'Update the form caption
            SetFormCaption()

            'Update the multicast pictures
            SetMulticastPics()

            'Update the warning tab for flasher settings
            SetupForFlasherConflicts()

        End Try

    End Sub

    'Show or hide the conflict display
    Private Function SetConflictState(ByVal ConflictState As Boolean) As Boolean

        Try
            ' This toggles between the two heights saved in Load, so those must be measured before
            ' any call that changes the state.
            If ConflictState Then
                lblConflicts.ForeColor = FAIL_COLOR
                lblConflicts.Visible = True
                lvConflicts.Visible = True
                cmdSelect.Visible = True

                Me.Height = m_ConflictsHeight
            Else
                lblConflicts.Visible = False
                lvConflicts.Visible = False
                cmdSelect.Visible = False

                Me.Height = m_NormalHeight
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        End Try

    End Function

    'Set the form caption
    Private Sub SetFormCaption()

        Dim nItems As Integer
        Dim tCaption As String = ""

        Try
            tCaption = "Audio Groups"

            'Get the number of current items on the list
            nItems = Me.lvCodes.Items.Count

            'Apply the correct entries to the name
            If nItems > 0 Then
                ' For example, 3 rows give "Audio Groups - ( 3 groups listed )", and an empty list
                ' leaves just "Audio Groups".
                If nItems = 1 Then
                    tCaption += " - ( 1 group listed )"
                Else
                    tCaption += " - ( " & CStr(nItems) & " groups listed )"
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            Me.Text = tCaption

        End Try

    End Sub

    'Update a listview item with any Multicast Addr/Port conflicts
    Private Sub SetItemConflicts(ByRef lvItem As ListViewItem, ByVal GroupID As String, _
                    ByVal MulticastAddr As String, ByVal MulticastPort As Integer)

        ' Only colours are changed here, never text or Tag, so SetMulticastPics can return these
        ' cells to normal once no conflicts remain.
        Dim lvBad As Boolean

        Try

            'Verify any Multicast combination is unique
            If m_AllowMulticast Then
                If (Len(MulticastAddr) > 0) Or (MulticastPort > 0) Then
                    'Check for an internal address/port conflict
                    If (Len(MulticastAddr) > 0) And (MulticastPort > 0) Then
                        If dbAccess.Groups_MulticastInUse(GroupID, MulticastAddr, MulticastPort) Then
                            lvBad = True
                            lvItem.SubItems(CodeIDCol).ForeColor = CONF_COLOR
                            lvItem.SubItems(CodeAddrCol).ForeColor = CONF_COLOR
                            lvItem.SubItems(CodePortCol).ForeColor = CONF_COLOR
                        End If
                    End If

                    Dim addrParams As New DataSupport.AddrCheckParams
                    ' Devices are checked with CheckGroups False, leaving clashes with other
                    ' groups to the check above.
                    addrParams.CheckGroups = False

                    'Check the multicast address and port against default addresses and ports in use
                    If (Len(MulticastAddr) > 0) And (lvBad = False) Then
                        If (lvItem.SubItems(CodeAddrCol).ForeColor <> CONF_COLOR) Then
                            If dbAccess.Devices_MulticastAddrInUse(MulticastAddr, addrParams) Then
                                lvItem.SubItems(CodeIDCol).ForeColor = CONF_COLOR
                                lvItem.SubItems(CodeAddrCol).ForeColor = CONF_COLOR
                            End If
                        End If
                    End If
                    If (MulticastPort > 0) And (lvBad = False) Then
                        If (lvItem.SubItems(CodePortCol).ForeColor <> CONF_COLOR) Then
                            If dbAccess.Devices_PortInUse(CStr(MulticastPort), addrParams) Then
                                lvItem.SubItems(CodeIDCol).ForeColor = CONF_COLOR
                                lvItem.SubItems(CodePortCol).ForeColor = CONF_COLOR
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'Show or hide which multicast picture is shown
    Private Sub SetMulticastPics()

        Dim lvItem As ListViewItem
        Dim LastState As Boolean
        Dim ChangedState As Boolean

        Try
            'See if any conflicts exist
            If Not m_AllowMulticast Then
                Me.pbMulticastInfo.Visible = False
                Me.pbMulticastError.Visible = False
            Else
                ' Colours are reset only when the error icon was showing and no longer applies.
                ' Cells still holding the conflict string keep their colour.
                LastState = pbMulticastError.Visible

                'Check for Multicast conflicts
                If dbAccess.Groups_MulticastConflictsExist() Then
                    Me.pbMulticastInfo.Visible = False
                    Me.pbMulticastError.Visible = True
                Else
                    Me.pbMulticastInfo.Visible = True
                    Me.pbMulticastError.Visible = False

                    'Verify any conflicting entries are readded as black (or gray)
                    If LastState And Me.lvCodes.Items.Count > 0 Then
                        'Remove Conflicted addr/port items
                        Me.lvCodes.BeginUpdate()
                        ChangedState = True

                        ' CodeAddrCol and CodePortCol are valid here only because this branch
                        ' requires m_AllowMulticast.
                        For Each lvItem In Me.lvCodes.Items
                            If lvItem.SubItems(CodeAddrCol).Text <> ConflictStr Then
                                lvItem.SubItems(CodeAddrCol).ForeColor = SystemColors.WindowText
                            End If
                            If lvItem.SubItems(CodePortCol).Text <> ConflictStr Then
                                lvItem.SubItems(CodePortCol).ForeColor = SystemColors.WindowText
                            End If
                            ' Every row must carry a Boolean Tag. BuildNewCodeItem, LoadData and
                            ' cmdUpdate_Click always set one.
                            If Not lvItem.Tag Then
                                lvItem.SubItems(CodeIDCol).ForeColor = SystemColors.WindowText
                            End If
                        Next
                        Me.lvCodes.EndUpdate()
                        ChangedState = False
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            If ChangedState Then
                Me.lvCodes.EndUpdate()
            End If
        End Try

    End Sub

    Private Sub SetupButtonImages()

        Try
            If m_Scaler.UseLargeImages Then
                cmdSecurity.Image = My.Resources.LockClosedLarge
                pbSuperDest.Image = My.Resources.GlobeLarge
                pbMulticastError.Image = My.Resources.ErrorInfoLarge
                pbMulticastInfo.Image = My.Resources.InfoLarge
            Else
                cmdSecurity.Image = My.Resources.LockClosedSmall
                pbSuperDest.Image = My.Resources.GlobeSmall
                pbMulticastError.Image = My.Resources.ErrorInfoSmall
                pbMulticastInfo.Image = My.Resources.InfoSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try

    End Sub

    'see if we need to conflict color our show flasher button
    Private Sub SetupForFlasherConflicts()

        Dim ForeColor As System.Drawing.Color = SystemColors.ControlText

        Try
            If m_CanShowFlash Then

                If dbAccess.FlashGroups_AnyConflicts Then
                    ForeColor = System.Drawing.Color.Firebrick
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            ' The colour is assigned in Finally, so a failed query leaves the default text colour.
            cmdFlashers.ForeColor = ForeColor
        End Try
    End Sub

    'Set the form if flashers are used with locals and to show flash button
    Private Function SetupForFlashers() As Boolean

        Try
            SetupForFlashers = True

            ' Visibility is set in Finally, so an exception hides the button.
            m_CanShowFlash = False
            If dbAccess.FlashGroups_AnyActive Then
                m_CanShowFlash = True
            ElseIf dbAccess.FlashGroups_AnyConflicts Then
                m_CanShowFlash = True
            ElseIf dbAccess.Flashers_AnyUseGroups(True) Then
                m_CanShowFlash = True
            End If

        Catch ex As Exception
            SetupForFlashers = False
            Trace.WriteLine(ex.ToString())

        Finally
            cmdFlashers.Visible = m_CanShowFlash
        End Try

    End Function

    'Setup globals for speed
    Private Function SetupFormGlobals() As Boolean

        Dim NoErrs As Boolean
        Dim sysItem As dbSecureSystem = Nothing

        Try
            NoErrs = True

            'Set default values for overlay options
            m_UseSecurity = False
            m_DefSuperDest = False
            m_AllowMulticast = False
            m_AllowScope = False

            m_AllowMulticast = dbAccess.Groups_CanEditMulticast()

            'Verify that there exists at least 1 scope entry
            If dbAccess.ScopeItems_GetNumItems() > 0 Then
                m_AllowScope = True
            End If

            'Get secure system information
            If Not dbAccess.SecureSystem_GetItem(sysItem) Then
                NoErrs = False
            Else
                m_UseSecurity = sysItem.UseSecurity

                'Save the default SuperDest setting
                If m_UseSecurity Then
                    m_DefSuperDest = sysItem.DefDestGroup
                End If
            End If

            Return NoErrs

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        End Try

    End Function

    'Setup the form to display the multicast info
    Private Function SetupForMulticast() As Boolean

        Dim ToolTipText As String

        Try
            'Hide the Multicast error or info pictures
            Me.pbMulticastInfo.Visible = False
            Me.pbMulticastError.Visible = False

            'Only show the needed entries for multicast
            Me.lblMulticastAddr.Visible = m_AllowMulticast
            Me.txtMulticastAddr.Visible = m_AllowMulticast
            Me.lblMulticastPort.Visible = m_AllowMulticast
            Me.txtMulticastPort.Visible = m_AllowMulticast

            'Populate the tooltip
            ToolTipText = "Alternate Multicast Addresses and Ports must not conflict with each" & vbNewLine & _
                          "other or the main Network Settings.  Some devices may limit the" & vbNewLine & _
                          "number of Alternate Address groups that can be used."

            Me.ToolTip1.SetToolTip(Me.pbMulticastInfo, ToolTipText)
            Me.ToolTip1.SetToolTip(Me.pbMulticastError, ToolTipText)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            'Update the form caption
            SetFormCaption()

            'Update the multicast pictures
            SetMulticastPics()

        End Try

    End Function

    'Setup the form to display the scope info
    Private Function SetupForScope() As Boolean

        Dim ndx As Integer
        Dim SendID As Integer
        Dim ScopeDesc As String
        Dim NoErrs As Boolean
        Dim LocalText As clsItemForList
        Dim ScopeItems As List(Of dbScopeItem) = Nothing

        Try
            NoErrs = True

            'Dictionary to hold descriptions so a lookup is not needed for every row in the listview.
            m_ScopeDescs = New Dictionary(Of Integer, String)()

            'Show or hide the scope info
            Me.lblScope.Visible = m_AllowScope
            Me.cboScope.Visible = m_AllowScope

            ' The local entry (ID 0) is always added and selected, even when scopes are hidden. It
            ' is also stored in m_ScopeDescs so GetScopeDesc(0) finds it.
            Me.cboScope.Items.Clear()
            If m_AnyGroupCache Then
                LocalText = New clsItemForList(0, "0 - Local")
            Else
                ' The entry is marked unavailable when no device can use the group cache.
                ' VerifyData then rejects scope 0.
                LocalText = New clsItemForList(0, "0 - Local - ( Unavailable )")
            End If
            Me.cboScope.Items.Add(LocalText)
            m_ScopeDescs.Add(LocalText.ItemVal, LocalText.ItemDesc)
            Me.cboScope.SelectedIndex = 0

            If m_AllowScope Then
                'Get a list of all scope items
                If Not dbAccess.ScopeItems_GetAllAvail(1, ScopeItems) Then
                    NoErrs = False
                ElseIf ScopeItems.Count > 0 Then
                    For ndx = 0 To ScopeItems.Count - 1
                        'Add the description to the combo box
                        SendID = ScopeItems(ndx).ScopeID
                        ScopeDesc = ScopeItems(ndx).ToString()
                        ' A scope ID returned twice makes the dictionary Add below throw, which
                        ' ends the loop and returns False.
                        Me.cboScope.Items.Add(New clsItemForList(SendID, ScopeDesc))

                        'Add the desc to the collection for future use
                        m_ScopeDescs.Add(SendID, ScopeDesc)
                    Next
                End If
            End If

            Return NoErrs

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        End Try

    End Function

    'Setup the form to display the security info
    Private Function SetupForSecurity() As Boolean

        Try
            SetupForSecurity = True

            'Show or hide the security info
            Me.cmdSecurity.Visible = m_UseSecurity
            Me.chkSuperDest.Visible = m_UseSecurity
            ' The image list is built here only if no list exists yet.
            If Not m_UseSecurity Then
                Me.pbSuperDest.Visible = False

                'Verify no images are used
                Me.lvCodes.SmallImageList = Nothing
            ElseIf (Me.lvCodes.SmallImageList Is Nothing) Then
                'If no list for security defined, setup the images for the list
                SetupForSecurity = BuildImageList()
            End If

        Catch ex As Exception
            SetupForSecurity = False
            Trace.WriteLine(ex.ToString())

        End Try

    End Function

    'Update the form to reflect the currently selected code
    Private Function SetupForSelectedCode() As Boolean

        ' This does nothing while m_IgnoreClicks is set. Otherwise it fills the edit fields from
        ' the single selected row, or clears them when zero or several rows are selected. The
        ' conflict panel appears only when the code has more than one stored record.
        Dim NoErrs As Boolean
        Dim HasConflicts As Boolean
        Dim ndx As Integer
        Dim SuperDest As Boolean
        Dim GroupID As String
        Dim GroupName As String
        Dim LastPri As Integer
        Dim ScopeId As Integer
        Dim ScopDesc As String
        Dim MulticastAddr As String
        Dim MulticastPort As Integer
        Dim BoxMac As String
        Dim tSource As String
        Dim lvItem As ListViewItem
        Dim lvConfItem As ListViewItem
        Dim lvSub As ListViewItem.ListViewSubItem
        Dim ConfList As List(Of dbGroup) = Nothing

        Try
            NoErrs = True
            If Not Me.m_IgnoreClicks Then
                Me.lvConflicts.BeginUpdate()
                Me.lvConflicts.ListViewItemSorter = Nothing
                Me.lvConflicts.Items.Clear()

                If Me.lvCodes.SelectedItems.Count <> 1 Then
                    Me.txtDialCode.Text = ""
                    Me.txtName.Text = ""
                    Me.txtMulticastAddr.Text = ""
                    Me.txtMulticastPort.Text = ""

                    Me.cmdUpdate.Enabled = False
                    Me.cmdSecurity.Enabled = False
                    ' Delete stays available for a multi-row selection. Update and Security need
                    ' exactly one row.
                    Me.cmdDelete.Enabled = (lvCodes.SelectedItems.Count > 1)
                    Me.chkSuperDest.Checked = m_DefSuperDest
                    modUtility.SelectComboByValue(Me.cboScope, 0)

                Else
                    lvItem = Me.lvCodes.SelectedItems(0)

                    'Get the values for the current selection
                    GroupID = lvItem.SubItems(CodeIDCol).Text

                    Me.cmdUpdate.Enabled = True
                    Me.cmdDelete.Enabled = True
                    Me.cmdSecurity.Enabled = True

                    'Set the values for the item
                    Me.txtDialCode.Text = GroupID

                    ' A name equal to the conflict string is kept when its colour shows it is a
                    ' real name.
                    If lvItem.SubItems(CodeNameCol).Text = ConflictStr And lvItem.SubItems(CodeNameCol).ForeColor = CONF_COLOR Then
                        Me.txtName.Text = ""
                    Else
                        Me.txtName.Text = lvItem.SubItems(CodeNameCol).Text
                    End If

                    'Set the Priority to be the needed entry or to an invalid value
                    LastPri = CInt(Val(lvItem.SubItems(CodePriCol).Tag))
                    ' An in-range priority with no combo entry leaves the previous selection.
                    ' Values above 99 pick the last entry, and values below 0 pick the first.
                    If Not modUtility.SelectComboValue(Me.cboPriority, LastPri) Then
                        If Me.cboPriority.Items.Count > 0 Then
                            If LastPri > 99 Then
                                Me.cboPriority.SelectedIndex = Me.cboPriority.Items.Count - 1
                            ElseIf LastPri < 0 Then
                                Me.cboPriority.SelectedIndex = 0
                            End If
                        End If
                    End If

                    If m_AllowScope Then
                        modUtility.SelectComboByValue(Me.cboScope, CInt(Val(lvItem.SubItems(CodeScopeCol).Tag)))
                    End If

                    If m_AllowMulticast Then
                        If lvItem.SubItems(CodeAddrCol).Text = ConflictStr Then
                            Me.txtMulticastAddr.Text = ""
                        Else
                            Me.txtMulticastAddr.Text = lvItem.SubItems(CodeAddrCol).Text
                        End If
                        If lvItem.SubItems(CodePortCol).Text = ConflictStr Then
                            Me.txtMulticastPort.Text = ""
                        Else
                            Me.txtMulticastPort.Text = lvItem.SubItems(CodePortCol).Text
                        End If
                    Else
                        Me.txtMulticastAddr.Text = ""
                        Me.txtMulticastPort.Text = ""
                    End If

                    'Handle the items with the default check box value
                    SuperDest = False
                    If m_UseSecurity Then
                        ' An image index of 2 is read as SuperDest. The Tag written with
                        ' SecurityImages.GetAudioIndex(True) has to equal 2 for the check box to
                        ' load correctly.
                        If Val(lvItem.SubItems(CodeImgCol).Tag) = 2 Then
                            SuperDest = True
                        End If
                    End If
                    Me.chkSuperDest.Checked = SuperDest


                    'See if any conflicts exist
                    If Not dbAccess.Groups_GetByID(ConfList, GroupID) Then
                        NoErrs = False

                    ElseIf ConfList.Count > 1 Then
                        ' More than one stored record for the code counts as a conflict. Every
                        ' record is listed, one row per source.
                        HasConflicts = True

                        For ndx = 0 To ConfList.Count - 1
                            BoxMac = ConfList(ndx).MacNum
                            GroupName = ConfList(ndx).GroupName
                            MulticastAddr = ConfList(ndx).MulticastAddr
                            MulticastPort = ConfList(ndx).MulticastPort
                            LastPri = ConfList(ndx).Priority
                            tSource = ""

                            'Get the name of the box
                            If BoxMac = "00-00-00-00-00-00" Then
                                ' The leading space puts this row ahead of box names in an
                                ' ascending text sort on the device column.
                                tSource = " CURRENT VALUES"
                            Else
                                If (m_BoxNames IsNot Nothing) AndAlso m_BoxNames.ContainsKey(BoxMac) Then
                                    tSource = m_BoxNames.Item(BoxMac)
                                End If
                                'Use the mac address for temporary names
                                If tSource = "" Then
                                    ' A box with no known name is listed by its MAC address.
                                    tSource = BoxMac
                                End If
                            End If

                            'Add the items
                            lvConfItem = New ListViewItem(tSource)

                            'Allow colors for subitems
                            lvConfItem.UseItemStyleForSubItems = False

                            'Add the name
                            lvConfItem.SubItems.Add(GroupName)

                            'Add the priority
                            lvSub = New ListViewItem.ListViewSubItem
                            lvSub.Text = CStr(LastPri)
                            lvSub.Tag = LastPri
                            lvConfItem.SubItems.Add(lvSub)

                            'Add the scope
                            If m_AllowScope Then
                                ScopeId = ConfList(ndx).ScopeID
                                ScopDesc = GetScopeDesc(ScopeId)

                                lvSub = New ListViewItem.ListViewSubItem
                                lvSub.Text = ScopDesc
                                lvSub.Tag = ScopeId
                                lvConfItem.SubItems.Add(lvSub)
                            End If

                            If m_AllowMulticast Then
                                'Add the multicast address
                                lvConfItem.SubItems.Add(MulticastAddr)

                                'Add the multicast port
                                If (MulticastPort > 0) Then
                                    lvConfItem.SubItems.Add(CStr(MulticastPort))
                                Else
                                    lvConfItem.SubItems.Add("")
                                End If
                            End If

                            'Highlight default entries
                            If BoxMac = "00-00-00-00-00-00" Then
                                ' WORK_COLOR marks the row that holds the current values.
                                lvConfItem.SubItems(ConfDevCol).ForeColor = WORK_COLOR
                            End If

                            Me.lvConflicts.Items.Add(lvConfItem)
                        Next ndx

                        'Set column size to match headers or entries, whichever is wider
                        Me.lvConflicts.Columns(Me.lvConflicts.Columns.Count - 1).Width = -2
                    End If
                End If

                Me.ConfSorter.SortListView(Me.lvConflicts)

                'Resize the form if needed
                If Not SetConflictState(HasConflicts) Then
                    NoErrs = False
                End If
            End If

            Return NoErrs

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            Me.lvConflicts.EndUpdate()

        End Try

    End Function

    'Setup the columns on the list boxes
    Private Function SetupListColumns() As Boolean

        Dim ControlWidth As Integer
        Dim ItemColWidth As Integer
        Dim ColWidth As Integer
        Dim ColID As Integer
        Dim ColsNeeded As Integer
        Dim ExtraCols As Integer
        Dim ExtraWidth As Integer
        Dim MinWidth As Integer
        Dim IpColWidth As Integer
        Dim ScaleImgWidth As Integer

        Try

            'Reset the column indexes
            CodeImgCol = -1
            CodeIDCol = -1
            CodeNameCol = -1
            CodePriCol = -1
            CodeScopeCol = -1
            CodeAddrCol = -1
            CodePortCol = -1
            ConfDevCol = -1
            ConfNameCol = -1
            ConfPriCol = -1
            ConfScopeCol = -1
            ConfAddrCol = -1
            ConfPortCol = -1

            'Set the column indexes - code list
            ColID = 0
            If m_UseSecurity Then
                CodeImgCol = ColID
                ColID += 1
            End If

            CodeIDCol = ColID
            ColID += 1
            CodeNameCol = ColID
            ColID += 1
            CodePriCol = ColID
            ColID += 1

            If m_AllowScope Then
                CodeScopeCol = ColID
                ColID += 1
            End If

            If m_AllowMulticast Then
                CodeAddrCol = ColID
                ColID += 1
                CodePortCol = ColID
                ColID += 1
            End If

            'Set the column indexes - conflict list
            ColID = 0
            ConfDevCol = ColID
            ColID += 1
            ConfNameCol = ColID
            ColID += 1
            ConfPriCol = ColID
            ColID += 1

            If m_AllowScope Then
                ConfScopeCol = ColID
                ColID += 1
            End If

            If m_AllowMulticast Then
                ConfAddrCol = ColID
                ColID += 1
                ConfPortCol = ColID
                ColID += 1
            End If

            'Set the width of the first column
            ScaleImgWidth = m_Scaler.ScaleWidthByCurrent(IMG_COL_WIDTH)

            If m_UseSecurity Then
                ControlWidth = lvCodes.Width - ScaleImgWidth
            Else
                ControlWidth = lvCodes.Width
            End If
            ColsNeeded = 3
            If m_AllowScope Then ColsNeeded += 1
            If m_AllowMulticast Then ColsNeeded += 2
            ' Example: a 582-pixel list with security, scope and multicast on and an image width
            ' of 30 leaves 552, and 552 \ 6 gives 92 per column.
            ItemColWidth = ControlWidth \ ColsNeeded

            'Set all columns to the same default to start
            ColWidth = ItemColWidth
            ExtraCols = ItemColWidth
            IpColWidth = ItemColWidth

            'Check for extra space on the Ip/Port columns
            If m_AllowMulticast Then
                ' Continuing the example at an unchanged scale, MinWidth 25 gives ExtraWidth 12
                ' and MinWidth 24. Dial Code and Name get 104 each and Port gets 68, so 30 + 104 +
                ' 104 + 92 + 92 + 92 + 68 = 582.
                MinWidth = m_Scaler.ScaleWidthByCurrent(25)
                If ItemColWidth > MinWidth Then
                    ExtraWidth = MinWidth \ 2
                    MinWidth = ExtraWidth * 2

                    ColWidth = ItemColWidth + ExtraWidth
                    ExtraCols = ItemColWidth + ExtraWidth
                    IpColWidth = ItemColWidth - MinWidth
                End If
            End If

            'Clear the list
            Me.lvCodes.Items.Clear()
            Me.lvCodes.Columns.Clear()

            'Setup the columns
            Me.lvCodes.View = View.Details

            If m_UseSecurity Then
                Me.lvCodes.Columns.Add("", ScaleImgWidth, HorizontalAlignment.Left)
            End If

            Me.lvCodes.Columns.Add("Dial Code", ColWidth, HorizontalAlignment.Left)
            Me.lvCodes.Columns.Add("Name", ExtraCols, HorizontalAlignment.Left)
            Me.lvCodes.Columns.Add("Priority", ItemColWidth, HorizontalAlignment.Left)

            If m_AllowScope Then
                Me.lvCodes.Columns.Add("Scope", ItemColWidth, HorizontalAlignment.Left)
            End If

            If m_AllowMulticast Then
                Me.lvCodes.Columns.Add("Multicast", ItemColWidth, HorizontalAlignment.Left)
                Me.lvCodes.Columns.Add("Port", IpColWidth, HorizontalAlignment.Left)
            End If

            'Set column size to match headers or entries, whichever is wider
            Me.lvCodes.Columns(Me.lvCodes.Columns.Count - 1).Width = -2

            ' The Device column spans the image and dial-code columns of the code list, so the
            ' columns of both lists line up.
            If m_UseSecurity Then ColWidth += ScaleImgWidth

            'Clear the list
            Me.lvConflicts.Items.Clear()
            Me.lvConflicts.Columns.Clear()

            'Setup the columns
            Me.lvConflicts.View = View.Details

            Me.lvConflicts.Columns.Add("Device", ColWidth, HorizontalAlignment.Left)
            Me.lvConflicts.Columns.Add("Name", ExtraCols, HorizontalAlignment.Left)
            Me.lvConflicts.Columns.Add("Priority", ItemColWidth, HorizontalAlignment.Left)

            If m_AllowScope Then
                Me.lvConflicts.Columns.Add("Scope", ItemColWidth, HorizontalAlignment.Left)
            End If

            If m_AllowMulticast Then
                Me.lvConflicts.Columns.Add("Multicast", ItemColWidth, HorizontalAlignment.Left)
                Me.lvConflicts.Columns.Add("Port", IpColWidth, HorizontalAlignment.Left)
            End If

            'Set column size to match headers or entries, whichever is wider
            Me.lvConflicts.Columns(Me.lvConflicts.Columns.Count - 1).Width = -2

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        End Try

    End Function

    'Verify the entries are good - assumes an audio group exists!
    Private Function VerifyData(ByRef MsgShown As Boolean, _
                                ByVal CurrentID As String) As Boolean

        Dim ScopeId As Integer
        Dim MulticastPort As Integer
        Dim ConfctCtl As Control = Nothing
        Dim GoodData As Boolean
        Dim ErrMsg As String
        Dim DialCode As String
        Dim MultiStr As String
        Dim PortStr As String
        Dim StateItem As dbCodeItem
        Dim StateConflicts As List(Of dbCodeItem) = Nothing

        Try
            'Show the wait cursor
            Me.Cursor = Cursors.WaitCursor

            ' Each check runs only while no error has been found, so the first failure sets the
            ' single message and the control to focus. MsgShown tells the caller that a message or
            ' dialog has already appeared, so the caller must not show its own. An exception
            ' returns False.
            GoodData = False
            MsgShown = False

            'Make sure all data is good
            ErrMsg = ""

            DialCode = Trim(txtDialCode.Text)
            ' The trimmed text is written back, and callers read txtDialCode.Text afterwards.
            txtDialCode.Text = DialCode

            'Make sure that an entry has been chosen for the dial code
            If (ErrMsg = "") And (Not MsgShown) Then
                Dim dialCodeIsValid As Boolean = False
                If m_AnyUsesCodes Then
                    ' With code-based systems the length must be exactly CURRENT_CODE_LENGTH.
                    ' Otherwise any non-empty digit string up to the text box limit is accepted.
                    If DialCode.Length = CURRENT_CODE_LENGTH AndAlso AllDigits(DialCode) Then
                        dialCodeIsValid = True
                    End If

                    If Not dialCodeIsValid Then
                        ErrMsg = "A " + CStr(CURRENT_CODE_LENGTH) + " digit dial code is required for this group."
                        ConfctCtl = txtDialCode
                    End If
                Else
                    If DialCode.Length > 0 AndAlso AllDigits(DialCode) Then
                        dialCodeIsValid = True
                    End If

                    If Not dialCodeIsValid Then
                        ErrMsg = "A valid dial code is required for this group."
                        ConfctCtl = txtDialCode
                    End If
                End If
            End If

            'Make sure that an entry has been chosen for a priority
            If (ErrMsg = "") And (Not MsgShown) Then
                If Me.cboPriority.SelectedIndex < 0 Then
                    ErrMsg = "A valid priority must be selected for this entry."
                    ConfctCtl = Me.cboPriority
                End If
            End If

            'Make sure that an entry has been chosen for the scope
            If (ErrMsg = "") And (Not MsgShown) Then
                If m_AllowScope Then
                    If cboScope.SelectedIndex < 0 Then
                        ErrMsg = "A valid scope must be selected for this entry."
                        ConfctCtl = cboScope
                    Else
                        ScopeId = CType(cboScope.SelectedItem, clsItemForList).ItemVal
                    End If
                End If
            End If

            If (ErrMsg = "") And (Not MsgShown) Then
                ' Without scopes, ScopeId stays 0, so when no device can use the group cache every
                ' entry is rejected here. This message sets no control to focus.
                If Not m_AnyGroupCache And (ScopeId = 0) Then
                    ErrMsg = "There are no active devices that can use local audio groups."
                End If
            End If

            'Make sure an audio group is not already defined for this dial code
            If (ErrMsg = "") And (Not MsgShown) Then
                ' For an add, CurrentID is empty, so this check always runs. For an update, an
                ' unchanged code skips it.
                If (DialCode <> CurrentID) Then
                    If dbAccess.Groups_Exists(DialCode) Then
                        ErrMsg = "An audio group for dial code '" & DialCode & "' already exists."
                        ConfctCtl = txtDialCode
                    End If
                End If
            End If

            'Verify the Multicast entries if using hallways and the scope is 0
            '--Ignores availability of spots, since this may be part of an exchange between items
            If (ErrMsg = "") And (Not MsgShown) And (m_AllowMulticast And (ScopeId = 0)) Then
                Dim addrParams As New DataSupport.AddrCheckParams
                addrParams.CheckGroups = False

                MultiStr = Trim(txtMulticastAddr.Text)

                'Make sure that any address/port combo is valid
                If Len(MultiStr) = 0 Then
                    txtMulticastAddr.Text = ""
                    txtMulticastPort.Text = ""
                Else
                    If Not ValidMulticast(MultiStr, True) Then
                        ErrMsg = "The Alternate Multicast Address that was entered is invalid."
                        ConfctCtl = txtMulticastAddr
                    Else
                        'Fix the IP address
                        MultiStr = FixIP(MultiStr)
                        txtMulticastAddr.Text = MultiStr

                        If dbAccess.Devices_MulticastAddrInUse(MultiStr, addrParams) Then
                            ErrMsg = "The Alternate Multicast Address that was entered is already in use by another feature.  Please enter a different address."
                            ConfctCtl = txtMulticastAddr
                        End If
                    End If

                    If (ErrMsg = "") And (Not MsgShown) Then
                        PortStr = Trim(txtMulticastPort.Text)
                        If Not ValidPort(PortStr) Then
                            ErrMsg = "An Alternate Port between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & " must be provided for the Alternate Multicast Address that was entered."
                            ConfctCtl = txtMulticastPort
                        Else
                            MulticastPort = CInt(Val(PortStr))
                            ' The port is rewritten in numeric form. For example, "08000" becomes
                            ' "8000".
                            txtMulticastPort.Text = CStr(MulticastPort)

                            If dbAccess.Devices_PortInUse(CStr(MulticastPort), addrParams) Then
                                ErrMsg = "The Alternate Port that was entered is already in use by another feature.  Please enter a different port."
                                ConfctCtl = txtMulticastPort
                            End If
                        End If
                    End If

                    'Make sure the Multicast address/port combination is not already used by a group
                    If (ErrMsg = "") And (Not MsgShown) Then
                        If dbAccess.Groups_MulticastInUse(CurrentID, MultiStr, MulticastPort) Then
                            ErrMsg = "The Alternate Multicast Address and Port combination that was entered is already in use by another audio group.  Please enter different values to use for this group."
                            ConfctCtl = txtMulticastAddr
                        End If
                    End If
                End If
            End If

            'Make sure the code is allowed with any Current device settings.
            If (ErrMsg = "") And (Not MsgShown) Then
                StateItem = New dbCodeItem()
                StateItem.DialCode = DialCode
                StateItem.CodeType = DeviceEnums.CodeTypes.GroupCacheCode
                StateItem.CurrentCode = CurrentID
                ' The current code is passed along so the entered code can be told apart from the
                ' one being replaced.
                If Not dbAccess.DialCodes_GetItemConflicts(StateConflicts, StateItem) Then
                    ErrMsg = "The validity of the entered dial code could not be determined."
                    ConfctCtl = txtDialCode
                ElseIf StateConflicts.Count > 0 Then
                    Dim frmError As New frmCodeErrors()

                    frmError.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered

                    frmError.EnteredItem = StateItem
                    frmError.InvalidCodes = StateConflicts

                    Call frmError.ShowDialog()

                    ' The user may accept the listed conflicts and continue. Declining marks the
                    ' message as shown, so the caller shows no second box.
                    If Not frmError.AllowContinue Then
                        MsgShown = True
                        ConfctCtl = txtDialCode
                    End If

                    'Release form
                    frmError.Dispose()
                End If
            End If

            If (ErrMsg = "") And (Not MsgShown) Then
                'Handle no errors
                GoodData = True
            Else
                'Show the error and set focus to the bad control
                If Not MsgShown Then
                    MsgShown = True

                    'Show the normal cursor
                    Me.Cursor = Cursors.Default

                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                If Not ConfctCtl Is Nothing Then
                    If ConfctCtl.Enabled Then
                        ConfctCtl.Focus()
                    End If
                End If
            End If

            Return GoodData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return GoodData

        Finally
            'Show the normal cursor
            Me.Cursor = Cursors.Default

        End Try

    End Function

End Class
