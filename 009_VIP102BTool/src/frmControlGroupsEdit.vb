' Runs a dialog that adds or edits one control group: a dial code, a name and up to 80 member code
' maps. On load, FillMemberLists reads relays and server inputs through dbAccess and splits them
' between the member list lbIn and the available list lbOut. It also adds stored members that
' match neither source. The user moves entries with cmdAdd and cmdRemove through
' MoveItemsBetweenLists, or types one with cmdAddItem, and changes to the members set
' m_MembersChanged. OK runs SaveData, which calls VerifyData and then writes the group, its
' members and the box update flags in one transaction. The caller sets CurrCode and CurrName
' before showing the form and reads them and GroupChanged after it closes.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Friend Class frmControlGroupsEdit
    Inherits Form

    ''' <summary>
    ''' Dial code of the group being edited; empty means a new group is being added. After a
    ''' successful commit it holds the saved code.
    ''' </summary>
    Private m_CurrCode As String
    Private m_CurrName As String
    ''' <summary>
    ''' Set only after a committed save that changed the group or its members; the caller reads it
    ''' through GroupChanged to learn whether anything was written.
    ''' </summary>
    Private m_GroupChanged As Boolean
    ''' <summary>
    ''' Set whenever the member list is altered; SaveData rewrites the member rows only when this is
    ''' True.
    ''' </summary>
    Private m_MembersChanged As Boolean
    ''' <summary>
    ''' True when a stored member uses an extended format; together with boxes that have serial
    ''' cards, it decides whether cmdAddItem offers hybrid and virtual entries.
    ''' </summary>
    Private m_AnyExtFormat As Boolean
    ''' <summary>
    ''' Tracks the current scale factor so SetupButtonImages can choose large or small button
    ''' images.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs whenever the form is scaled; after the base scaling the factor is passed to m_Scaler,
    ''' then the button images are chosen again because that choice depends on the scaler.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmControlGroupsEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            'Since we always clear the code map before opening this form, set this at the start
            m_AnyExtFormat = False

            Icon = My.Resources.BoxGray

            ' An empty code means add mode, which changes only the title here; FillMemberLists
            ' then starts with no stored members.
            If Len(m_CurrCode) = 0 Then
                Text = "Add Control Group"
            Else
                Text = "Edit Control Group"
            End If
            ' The dial code box is capped at CURRENT_CODE_LENGTH, the same length VerifyData
            ' requires, and names at 30 characters.
            txtDialCode.MaxLength = CURRENT_CODE_LENGTH
            txtName.MaxLength = 30
            txtDialCode.Text = m_CurrCode
            txtName.Text = m_CurrName
            ' A failed read disables OK only when an existing group is being edited; in add mode
            ' there are no stored members to read, so the dialog stays usable.
            If Not FillMemberLists() AndAlso Len(m_CurrCode) > 0 Then
                cmdOK.Enabled = False
                MsgBox("The members of this group could not be read. Changes cannot be saved at this time.",
                       MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Both change flags are cleared after setup on every path, so only edits made after
            ' loading count as changes.
            m_GroupChanged = False
            m_MembersChanged = False
        End Try
    End Sub

    ''' <summary>
    ''' Set by the caller before the form is shown; after a successful save it returns the code that
    ''' was written.
    ''' </summary>
    Public Property CurrCode() As String
        Get
            Return m_CurrCode
        End Get
        Set(value As String)
            m_CurrCode = value
        End Set
    End Property

    Public Property CurrName() As String
        Get
            Return m_CurrName
        End Get
        Set(value As String)
            m_CurrName = value
        End Set
    End Property

    ''' <summary>
    ''' Read by the caller after the dialog closes; True only when a committed save changed the
    ''' group or its members.
    ''' </summary>
    Public Property GroupChanged() As Boolean
        Get
            Return m_GroupChanged
        End Get
        Set(value As Boolean)
            m_GroupChanged = value
        End Set
    End Property

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Dim MaxReached As Boolean
        Try
            ' Moves the selected available items into the members and stops once there are 80
            ' members; with 78 members and 5 selected, only the first 2 selected move and
            ' MaxReached is set.
            MoveItemsBetweenLists(lbOut, lbIn, True, 80, MaxReached)
            If MaxReached Then
                MsgBox("A control group cannot contain more than " & 80 &
                       " individual items.", MsgBoxStyle.Exclamation, "Max Reached")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAddItem_Click(sender As Object, e As EventArgs) Handles cmdAddItem.Click
        Dim Curr_i As Integer
        Dim ItemIndex As Integer
        Dim CodeMatch As Boolean
        Dim FoundFmt As CodeMapFormats
        Dim EntryCancelled As Boolean
        Dim NewCode As dbCodeMap = Nothing
        Dim NewIsExt As Boolean
        Dim CmpCode As String
        Dim EntryCode As String
        Dim DefFormat As CodeMapFormats
        Dim CmpFormat As CodeMapFormats
        Dim AddForm As frmAddCodeMap

        Try
            'Make sure we didn't reach the maximum already
            If lbIn.Items.Count >= 80 Then
                MsgBox("A control group cannot contain more than " & 80 &
                       " individual items.", MsgBoxStyle.Exclamation, "Max Reached")
                Exit Sub
            End If

            'Clear selection from any listboxes
            lbIn.ClearSelected()
            lbOut.ClearSelected()

            'Turn off display sorting on listboxes
            lbIn.Sorted = False
            lbOut.Sorted = False

            'Determine if extended format can be entered for this map
            NewIsExt = dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.HasSerialCards) Or
                                                           m_AnyExtFormat

            'Get a new item using the Add Code dialog
            AddForm = New frmAddCodeMap()
            AddForm.AllowServer = True
            AddForm.AllowHybrid = NewIsExt
            AddForm.AllowVirtual = NewIsExt
            AddForm.EntryMode = CodeMapModes.ControlItem
            AddForm.MappedItem = Nothing
            If AddForm.ShowDialog() = DialogResult.OK Then
                If AddForm.MappedItem IsNot Nothing Then
                    NewCode = AddForm.MappedItem.Clone
                End If
            End If
            AddForm.Dispose()
            AddForm = Nothing

            'Return result from selected item
            If (NewCode IsNot Nothing) AndAlso ((NewCode.DialCode.Length > 0) And (NewCode.Index >= 0)) Then
                EntryCancelled = False

                'Save entered format and code
                DefFormat = NewCode.MapFormat
                EntryCode = NewCode.CodeString

                'First make sure some other member is not already using this code
                'If one is, don't add it here (i.e remove it), regardless of which index the other member is using
                If Not EntryCancelled Then
                    If lbIn.Items.Count > 0 Then
                        ' Scans the members for the entered code string. The scan stops at a
                        ' member that also has the same format; otherwise ItemIndex ends at the
                        ' last member with that code in another format.
                        ItemIndex = -1
                        CodeMatch = False
                        FoundFmt = CodeMapFormats.Device
                        For Curr_i = 0 To lbIn.Items.Count - 1
                            Dim CmpItem = CType(lbIn.Items(Curr_i), dbCodeMap)
                            CmpFormat = CmpItem.MapFormat
                            CmpCode = CmpItem.CodeString
                            If EntryCode = CmpCode Then
                                ItemIndex = Curr_i
                                FoundFmt = CmpFormat
                                If (DefFormat = CmpFormat) Then
                                    CodeMatch = True
                                    Exit For
                                End If
                            End If
                        Next Curr_i
                        If ItemIndex >= 0 Then
                            ' An exact code and format match only selects the existing member.
                            ' When the code matches with another format, the existing member is
                            ' removed only if it has Device format and the new entry does not. In
                            ' every other case both entries stay, and the new one is still added
                            ' below.
                            If CodeMatch = True Then
                                lbIn.ClearSelected()
                                lbIn.SelectedIndex = ItemIndex
                                EntryCancelled = True
                            Else
                                'If other entry is not a camped transmitter, remove it
                                If (FoundFmt = CodeMapFormats.Device) And (DefFormat <> CodeMapFormats.Device) Then
                                    ' Removing the member counts as a change, so the save rewrites
                                    ' the members even if the entry is then found in lbOut and
                                    ' moved instead of added.
                                    lbIn.Items.RemoveAt(ItemIndex)
                                    m_MembersChanged = True
                                End If
                            End If
                        End If
                    End If
                End If

                'Next move the code from non-members to members if found there with the same format
                If Not EntryCancelled Then
                    ' An available item with the same code and format is moved rather than
                    ' duplicated. It is selected on its own and cmdAdd_Click moves it, which also
                    ' applies the 80 item limit and sets m_MembersChanged.
                    If lbOut.Items.Count > 0 Then
                        For Curr_i = 0 To lbOut.Items.Count - 1
                            Dim CmpItem = CType(lbOut.Items(Curr_i), dbCodeMap)
                            CmpFormat = CmpItem.MapFormat
                            CmpCode = CmpItem.CodeString
                            If EntryCode = CmpCode Then
                                If (DefFormat = CmpFormat) Then
                                    lbOut.ClearSelected()
                                    lbOut.SelectedIndex = Curr_i
                                    EntryCancelled = True
                                    Exit For
                                End If
                            End If
                        Next Curr_i
                        If EntryCancelled Then
                            cmdAdd_Click(cmdAdd, New EventArgs())
                        End If
                    End If
                End If

                'Insert it if not already found
                If EntryCancelled = False Then
                    ItemIndex = lbIn.Items.Add(NewCode)
                    lbIn.SelectedIndex = ItemIndex

                    'Re-sort, set flag that members have changed
                    lbIn.Sorted = True
                    m_MembersChanged = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Counts and button states are refreshed even when the entry was cancelled or an
            ' exception was caught.
            SetLabelsAndButtons(False)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            DialogResult = DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean
        Try
            ' On failure the dialog stays open. The generic message appears only when neither
            ' SaveData nor VerifyData has already shown one.
            If SaveData(MsgShown) Then
                DialogResult = DialogResult.OK
            ElseIf Not MsgShown Then
                MsgBox("Settings could not be saved for this group at this time.", MsgBoxStyle.Exclamation,
                    "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdRemove_Click(sender As Object, e As EventArgs) Handles cmdRemove.Click
        Dim TmpLB As ListBox
        Dim UserCancelled As Boolean
        Try
            ' The ByRef source is passed through a local and then assigned back to lbIn;
            ' LimitToMax is False, so no count limit applies and the flag stays False.
            TmpLB = lbIn
            MoveItemsBetweenLists(TmpLB, lbOut, False, 0, UserCancelled)
            lbIn = TmpLB
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtDialCode_KeyPress(eventSender As Object, e As KeyPressEventArgs) Handles txtDialCode.KeyPress
        Try
            ' The helper takes the key code by reference; a value of 0 after the call means the
            ' key is rejected, and Handled then drops it. Any exception also drops the key.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub txtName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtName.KeyPress
        Try
            ' Same pattern as the dial code box, using Allow_ToolString_Only to filter name
            ' characters.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both lists from the database and returns whether every read succeeded. It also
    ''' recomputes m_AnyExtFormat from the stored members that are rebuilt from their saved fields.
    ''' </summary>
    Private Function FillMemberLists() As Boolean
        Dim RetVal As Boolean
        Dim Curr_i As Integer
        Dim AllOK As Boolean
        Dim Cmp_Code As String
        Dim Cmp_Map As dbCodeMap
        Dim Curr_CGMem As dbControlGroupMems
        Dim CurrChans As List(Of dbCodeMap) = Nothing
        Dim CurrGroupMems As Dictionary(Of String, dbControlGroupMems) = Nothing
        Dim AddedCodes As HashSet(Of String)

        Try
            'Initialize function return value
            AllOK = True
            m_AnyExtFormat = False

            'Clear current listbox selections and clear listboxes
            lbIn.BeginUpdate()
            lbIn.Items.Clear()
            lbIn.Sorted = False
            lbOut.BeginUpdate()
            lbOut.Items.Clear()
            lbOut.Sorted = False

            'Create a collection of added codes
            AddedCodes = New HashSet(Of String)()

            'Get all current group codes from the database (if editing)
            If Len(m_CurrCode) = 0 Then
                CurrGroupMems = New Dictionary(Of String, dbControlGroupMems)
            Else
                If Not dbAccess.RelayGroupMems_GetMembers(CurrGroupMems, m_CurrCode) Then
                    AllOK = False
                End If
            End If

            'Get the contents I/O relays and server inputs from the database
            For Curr_i = 1 To 2
                CurrChans = Nothing

                'Get list of all 8XX relays and server virtual inputs
                If Curr_i = 1 Then
                    If Not dbAccess.Relays848_GetAllForMap(True, CurrChans) Then
                        AllOK = False
                    End If
                Else
                    If Not dbAccess.Channels_GetAllServerInputs(CurrChans) Then
                        AllOK = False
                    End If
                End If

                'Add the items to the apprpriate listbox
                If (CurrChans IsNot Nothing) AndAlso (CurrChans.Count > 0) Then
                    For Each Cur_Chan In CurrChans
                        Cmp_Code = Cur_Chan.CodeString
                        ' Items with an empty code string are skipped. An item whose code is a
                        ' stored member goes to lbIn, and its key is removed from CurrGroupMems; a
                        ' later item with the same code also goes to lbIn through AddedCodes.
                        If Len(Cmp_Code) > 0 Then
                            If CurrGroupMems.ContainsKey(Cmp_Code) Then
                                lbIn.Items.Add(Cur_Chan)
                                AddedCodes.Add(Cmp_Code)
                                CurrGroupMems.Remove(Cmp_Code)
                            ElseIf AddedCodes.Contains(Cmp_Code) Then
                                lbIn.Items.Add(Cur_Chan)
                            Else
                                lbOut.Items.Add(Cur_Chan)
                            End If
                        End If
                    Next
                End If
            Next Curr_i

            'Now add any group members NOT found in the Output and Extended relay ranges
            If CurrGroupMems.Count > 0 Then
                For Each KVP In CurrGroupMems
                    Cmp_Code = KVP.Key
                    If Not AddedCodes.Contains(Cmp_Code) Then
                        Curr_CGMem = KVP.Value
                        Cmp_Map = BuildCodeMapItem(CodeMapModes.ControlItem, Curr_CGMem.DestCode,
                                Curr_CGMem.DestRelay, Curr_CGMem.DestFormat)
                        If Cmp_Map Is Nothing Then
                            AllOK = False
                        Else
                            If Cmp_Code = Cmp_Map.CodeString Then
                                lbIn.Items.Add(Cmp_Map)
                                AddedCodes.Add(Cmp_Code)
                                ' A kept member in an extended format enables hybrid and virtual
                                ' entries in cmdAddItem.
                                If Cmp_Map.HasExtFormat Then
                                    m_AnyExtFormat = True
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            'Turn sorting back on, return result
            lbIn.Sorted = True
            lbOut.Sorted = True
            RetVal = AllOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        Finally
            'Turn display back on
            lbIn.EndUpdate()
            lbOut.EndUpdate()

            'Force help label and button update
            SetLabelsAndButtons(True)
        End Try

        ' True only when every database read succeeded, every leftover member could be rebuilt and
        ' no exception was caught.
        Return RetVal
    End Function

    ''' <summary>
    ''' Copies the selected items of lbSrc to lbDst in selection order, then removes the copied ones
    ''' from lbSrc. With LimitToMax set, copying stops once lbDst holds MaxItems, and WillExceedMax
    ''' reports that some selected items stayed behind. Returns False only when an exception was
    ''' caught.
    ''' </summary>
    Private Function MoveItemsBetweenLists(ByRef lbSrc As ListBox, ByRef lbDst As ListBox,
                ByVal LimitToMax As Boolean, ByVal MaxItems As Integer,
                ByRef WillExceedMax As Boolean) As Boolean
        Dim Curr_i As Integer
        Dim SrcIndex As Integer
        Dim LastAddedIndex As Integer
        Dim SrcMap As dbCodeMap
        Dim ItemsChanged As Boolean
        Dim SrcIndices As ListBox.SelectedIndexCollection

        Try
            LastAddedIndex = -1
            WillExceedMax = False

            ItemsChanged = False
            SrcIndices = lbSrc.SelectedIndices
            If SrcIndices.Count > 0 Then
                lbDst.Sorted = False
                For Curr_i = 0 To SrcIndices.Count - 1
                    ' Add a new item to the ending list.
                    If LimitToMax Then
                        ' For example, with MaxItems 80, 79 items in lbDst and 3 selected, one
                        ' item is copied and the loop exits on the second with WillExceedMax True.
                        If lbDst.Items.Count >= MaxItems Then
                            WillExceedMax = True
                            Exit For
                        End If
                    End If
                    SrcIndex = SrcIndices.Item(Curr_i)
                    SrcMap = CType(lbSrc.Items(SrcIndex), dbCodeMap)
                    lbDst.Items.Add(SrcMap)
                    LastAddedIndex = Curr_i
                    ItemsChanged = True
                Next Curr_i
                ' Sorting is off during the adds and turned on once afterwards.
                lbDst.Sorted = True

                ' Remove current selected from the starting list.
                If LastAddedIndex >= 0 Then
                    For Curr_i = LastAddedIndex To 0 Step -1
                        SrcIndex = SrcIndices.Item(Curr_i)
                        lbSrc.Items.RemoveAt(SrcIndex)
                        ItemsChanged = True
                    Next Curr_i
                End If
            End If

            ' Deselect new items.
            lbDst.ClearSelected()

            'Assume all OK
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            SetLabelsAndButtons(False)
            If ItemsChanged Then
                ' Any move marks the members as changed, even when an exception was caught partway
                ' through.
                m_MembersChanged = True
            End If
        End Try

    End Function

    ''' <summary>
    ''' Validates the input and writes the group in one transaction. Returns True on a committed
    ''' save or on an empty new group; MsgShown reports whether a message was already shown.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim NeedTo_DL As Boolean
        Dim DidSucceed As Boolean
        Dim Commit_OK As Boolean
        Dim GroupChanged As Boolean
        Dim OldDialCode As String
        Dim OldCodeName As String
        Dim Cur_DialCode As String
        Dim Cur_GroupName As String
        Dim ChangeID As String = ""
        Dim Tmp_Group As dbControlGroup

        Try
            Cursor = Cursors.WaitCursor

            'Initialize
            DidSucceed = False
            MsgShown = False

            'Initialize local variables
            GroupChanged = False

            'Get text
            OldDialCode = m_CurrCode
            OldCodeName = m_CurrName

            'If this is a new group and nothing is entered, don't add it
            If (Len(OldDialCode) = 0) AndAlso
               ((Trim(txtDialCode.Text) = "") And (Trim(txtName.Text) = "") And (lbIn.Items.Count = 0)) Then
                DidSucceed = True
            End If

            'Verify values
            If Not DidSucceed AndAlso VerifyData(MsgShown, OldDialCode) Then
                Commit_OK = True
                Cursor = Cursors.WaitCursor

                'Get entered values
                Cur_DialCode = txtDialCode.Text
                ' The name goes through FixStringForTool before it is stored and compared with the
                ' old name.
                Cur_GroupName = FixStringForTool(txtName.Text)

                'Get changed values
                Tmp_Group = New dbControlGroup
                Tmp_Group.DialCode = Cur_DialCode
                Tmp_Group.GroupName = Cur_GroupName

                'Start a database transaction
                If Not dbAccess.Transaction_Begin(ChangeID) Then
                    Commit_OK = False
                Else
                    'Add or update the group table
                    If Len(OldDialCode) = 0 Then
                        If Not dbAccess.RelayGroup_Add(Tmp_Group) Then
                            Commit_OK = False
                        Else
                            GroupChanged = True
                        End If
                    ElseIf (Cur_DialCode <> OldDialCode) Or (Cur_GroupName <> OldCodeName) Then
                        If Not dbAccess.RelayGroup_Update(OldDialCode, Tmp_Group) Then
                            Commit_OK = False
                        Else
                            GroupChanged = True

                            'Sync name changes in control relays and boxes
                            If (Cur_DialCode <> OldDialCode) Then
                                If Not dbAccess.RelayGroup_SyncAfterCodeChange(False, OldDialCode,
                                        Cur_DialCode, NeedTo_DL) Then
                                    Commit_OK = False
                                End If
                            End If
                        End If
                    End If

                    'Delete the entries in the relay group member codes table thatmatch old and new dial codes
                    If Commit_OK Then
                        If Not dbAccess.RelayGroupEntry_DeleteByID(OldDialCode) Then
                            Commit_OK = False
                        End If
                    End If
                    If Commit_OK Then
                        If Not dbAccess.RelayGroupEntry_DeleteByID(Cur_DialCode) Then
                            Commit_OK = False
                        End If
                    End If

                    'Save changes to the group members table
                    If Commit_OK Then
                        ' Member rows are rewritten only when m_MembersChanged is set; a
                        ' successful rewrite also counts as a group change.
                        If m_MembersChanged Then
                            If Not SaveMembers(Cur_DialCode) Then
                                Commit_OK = False
                            Else
                                GroupChanged = True
                            End If
                        End If
                    End If

                    'If the group has changed, flag the affected boxes for an update
                    If Commit_OK Then
                        ' Any change to the group or its members flags every box using
                        ' ControlGroups for an update.
                        If GroupChanged Then
                            ' A change to the group or its members flags every box that meets the
                            ' ControlGroups condition for an update.
                            If Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(
                                    DevConditionTypes.ControlGroups) Then
                                Commit_OK = False
                            End If
                        End If
                    End If

                    'If anything failed, roll back all changes and stop
                    If Not Commit_OK Then
                        ' After a failed step the transaction is rolled back and DidSucceed stays
                        ' False, so the dialog stays open.
                        dbAccess.Transaction_Rollback()
                    Else
                        'Commit the transaction to the database
                        DidSucceed = dbAccess.Transaction_Commit()

                        If DidSucceed Then
                            'Save current item values
                            m_CurrCode = Cur_DialCode
                            m_CurrName = Cur_GroupName

                            'Set flag that member changed
                            If GroupChanged Then
                                m_GroupChanged = True
                            End If
                        End If
                    End If
                End If
            End If
            Return DidSucceed

        Catch ex As Exception
            ' On an exception the transaction begun with ChangeID is rolled back, and the result
            ' is DidSucceed, which is False unless the commit had already succeeded.
            dbAccess.Transaction_Rollback(ChangeID)
            Trace.WriteLine(ex.ToString())
            Return DidSucceed
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Builds one member row per distinct code string in lbIn, then replaces all stored members of
    ''' DialCode with them. Returns False if either database call fails or an exception is caught.
    ''' </summary>
    Private Function SaveMembers(ByVal DialCode As String) As Boolean
        Try
            Dim Curr_i As Integer
            Dim AllOK As Boolean
            Dim Member_Code As String
            Dim Group_Code As String
            Dim Member_Map As dbCodeMap
            Dim Relay_Num As Integer
            Dim Destination_Map As CodeMapFormats
            Dim PrevAddedCodes As HashSet(Of String)
            Dim Add_Group As dbControlGroupMems
            Dim Add_Members As List(Of dbControlGroupMems)

            AllOK = True

            PrevAddedCodes = New HashSet(Of String)
            Add_Members = New List(Of dbControlGroupMems)()

            'Pull the codes entered on the screen
            If lbIn.Items.Count > 0 Then
                For Curr_i = 0 To lbIn.Items.Count - 1
                    Member_Map = DirectCast(lbIn.Items(Curr_i), dbCodeMap)
                    Member_Code = Member_Map.DialCode
                    Relay_Num = Member_Map.Index
                    Destination_Map = Member_Map.MapFormat
                    Group_Code = Member_Map.CodeString

                    'Skip if we already have this code
                    If (Len(Member_Code) > 0) And (Len(Group_Code) > 0) AndAlso
                        Not PrevAddedCodes.Contains(Group_Code) Then

                        Add_Group = New dbControlGroupMems()
                        Add_Group.DialCode = DialCode
                        Add_Group.DestCode = Member_Code
                        Add_Group.DestRelay = Relay_Num
                        Add_Group.DestFormat = Destination_Map
                        Add_Members.Add(Add_Group)
                        PrevAddedCodes.Add(Group_Code)

                    End If
                Next Curr_i
            End If

            'Write to the database
            If Not dbAccess.RelayGroupMems_Delete(DialCode) Then
                AllOK = False
            ElseIf Not dbAccess.RelayGroupMems_Add(Add_Members) Then
                AllOK = False
            End If

            Return AllOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the count labels and the add buttons from the current list sizes; Initializing is
    ''' True only for the call made by FillMemberLists.
    ''' </summary>
    Private Sub SetLabelsAndButtons(ByVal Initializing As Boolean)
        Try
            Dim SrcCount As Integer
            Dim DstCount As Integer

            SrcCount = lbIn.Items.Count
            DstCount = lbOut.Items.Count
            If SrcCount = 1 Then
                ' The singular wording is used only for a count of exactly 1; 0 and 2 both read
                ' "Items".
                lblNumIn.Text = SrcCount & " Item Present"
            Else
                lblNumIn.Text = SrcCount & " Items Present"
            End If

            If DstCount = 1 Then
                lblNumOut.Text = DstCount & " Item Available"
            Else
                lblNumOut.Text = DstCount & " Items Available"
            End If

            ' The member count is highlighted when it is 0 or above 80, except during the first
            ' fill of a new group, so an empty new group is not marked before any edit.
            If ((Not Initializing) Or (Len(m_CurrCode) > 0)) And
               ((SrcCount = 0) Or (SrcCount > 80)) Then
                lblNumIn.ForeColor = CONF_COLOR
            Else
                lblNumIn.ForeColor = SystemColors.ControlText
            End If

            ' At 80 or more members both add buttons are disabled; at 79 they stay enabled.
            If SrcCount >= 80 Then
                cmdAdd.Enabled = False
                cmdAddItem.Enabled = False
            Else
                cmdAdd.Enabled = True
                cmdAddItem.Enabled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            ' Picks the large or small arrow and pencil images from the scaler's current choice.
            If m_Scaler.UseLargeImages Then
                cmdAdd.Image = My.Resources.UpArrowLarge
                cmdRemove.Image = My.Resources.DownArrowLarge
                cmdAddItem.Image = My.Resources.PencilLarge
            Else
                cmdAdd.Image = My.Resources.UpArrowSmall
                cmdRemove.Image = My.Resources.DownArrowSmall
                cmdAddItem.Image = My.Resources.PencilSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the entered group in a fixed order and reports only the first problem found, focusing
    ''' the related control when it is enabled. CurrentCode is the code before editing, which is
    ''' empty for a new group.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean, ByVal CurrentCode As String) As Boolean
        Dim Failed_OK As Boolean
        Dim MsgText As String
        Dim Cur_Control As Control = Nothing
        Dim Cur_DialCode As String
        Dim CodeOK As Boolean
        Dim Frm_CodeError As frmCodeErrors
        Dim Cur_CodeItem As dbCodeItem
        Dim CodeConflicts As List(Of dbCodeItem) = Nothing

        Try
            Cursor = Cursors.WaitCursor
            Failed_OK = False
            MsgShown = False
            MsgText = ""

            'Verify entered dial code
            Cur_DialCode = Trim(txtDialCode.Text)
            ' The trimmed code is written back to the text box, and SaveData then reads it from
            ' there.
            txtDialCode.Text = Cur_DialCode
            If MsgText = "" And Not MsgShown Then
                CodeOK = False
                ' The code must be exactly CURRENT_CODE_LENGTH characters long and all digits.
                If (Cur_DialCode.Length = CURRENT_CODE_LENGTH) AndAlso (AllDigits(Cur_DialCode)) Then CodeOK = True
                If Not CodeOK Then
                    MsgText = "A " & CURRENT_CODE_LENGTH & " digit dial code is required for this group."
                    Cur_Control = txtDialCode
                End If
            End If

            'Make sure there are members in the selected list
            If MsgText = "" And Not MsgShown Then
                If lbIn.Items.Count = 0 Then
                    MsgText = "A control group must contain at least 1 member."
                    Cur_Control = lbIn
                End If
            End If

            'Make sure there is less than the max allowed
            If MsgText = "" And Not MsgShown Then
                If lbIn.Items.Count > 80 Then
                    MsgText = "A control group cannot contain more than " & 80 &
                        " individual items."
                    Cur_Control = lbIn
                End If
            End If

            'Check for other existing code
            If MsgText = "" And Not MsgShown Then
                ' The existence check is skipped when the code is unchanged, so an edited group is
                ' not reported as a duplicate of itself.
                If (Cur_DialCode <> CurrentCode) AndAlso dbAccess.RelayGroup_Exists(Cur_DialCode) Then
                    MsgText = "A control group for dial code '" & Cur_DialCode & "' already exists."
                    Cur_Control = txtDialCode
                End If
            End If

            'Check for code conflicts
            If MsgText = "" And Not MsgShown Then
                Cur_CodeItem = New dbCodeItem()
                Cur_CodeItem.DialCode = Cur_DialCode
                Cur_CodeItem.CodeType = CodeTypes.ControlGroupCode
                Cur_CodeItem.CurrentCode = CurrentCode
                If Not dbAccess.DialCodes_GetItemConflicts(CodeConflicts, Cur_CodeItem) Then
                    MsgText = "The validity of the entered dial code could not be determined."
                    Cur_Control = txtDialCode
                ElseIf CodeConflicts.Count > 0 Then
                    Frm_CodeError = New frmCodeErrors()
                    Frm_CodeError.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered
                    Frm_CodeError.EnteredItem = Cur_CodeItem
                    Frm_CodeError.InvalidCodes = CodeConflicts
                    Frm_CodeError.ShowDialog()
                    Frm_CodeError.Dispose()
                    MsgShown = True
                    Cur_Control = txtDialCode
                End If
            End If

            'If we get this far without getting any errors, the data is valid
            If MsgText = "" And Not MsgShown Then
                Failed_OK = True
            Else
                'Show the error once if not shown already
                If Not MsgShown Then
                    MsgShown = True
                    ' The wait cursor is reset before the message box so the user sees a normal
                    ' pointer while reading it.
                    Cursor = Cursors.Default
                    MsgBox(MsgText, MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                'Focus on current field if possible
                If (Cur_Control IsNot Nothing) AndAlso (Cur_Control.Enabled) Then Cur_Control.Focus()
            End If
            ' True only when every check passed; a caught exception returns False, because
            ' Failed_OK is set only at the end.
            Return Failed_OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Failed_OK
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

End Class
