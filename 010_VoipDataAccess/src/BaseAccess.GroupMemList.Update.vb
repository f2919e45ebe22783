Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports Nortavio.Common

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Declarations"

#End Region

#Region "Groups"

#Region "Standard Functions"

    ''' <summary>
    ''' Adds a group when GroupID is empty and otherwise edits the group with that ID. Only the
    ''' global record (MacNum = GROUP_GLOB_DATA_MAC) is kept for each group, and any device-specific
    ''' group rows found are deleted. Affected devices get UpdateRequired set. Returns False when
    ''' the device conditions can't be built. For a new group it returns whether records were
    ''' written, and for an existing group True once the save step is reached.
    ''' </summary>
    Public Function Groups_AddEdit(ByVal GroupRec As dbGroup, ByVal GroupID As String) As Boolean

        'Note: Used to be in GroupAccess class

        Dim Rslt As Boolean

        Try
            Dim NewRecNeeded As Boolean
            Dim UpdtRecs As Boolean
            Dim RecsChanged As Boolean
            Dim NoGroupID As Boolean
            Dim MacNum As String
            Dim MacNumb As String
            Dim DevType As Integer
            Dim MajorVers As Integer
            Dim MinorVers As Integer
            Dim GroupIDa As String
            Dim GroupNamea As String
            Dim Priority As Integer
            Dim MulticastAddra As String
            Dim MulticastPorta As Integer
            Dim NewScopeID As Integer
            Dim OldScopeID As Integer
            Dim DevSoftVers As Version
            Dim ToolVers As Version

            Dim HasScope As Boolean
            Dim UsesGroupMacsStart As Boolean
            Dim UsesGroupMacsEnd As Boolean
            Dim UsesGroupMulticast As Boolean
            Dim RmvFromChg As Boolean
            Dim StartCond As String
            Dim StateCond As String
            Dim Query As String

            Dim BoxRec As DataRow
            Dim GrpRec As DataRow
            Dim UpdtRecList As List(Of String)
            Dim MacsWithScope As HashSet(Of String)
            Dim MacsChanged As HashSet(Of String)
            Dim MacsWithMulticast As HashSet(Of String)

            Dim BoxCount As Integer
            Dim GrpCount As Integer
            Dim I As Integer

            'init conditions
            Rslt = False
            NewRecNeeded = True
            UpdtRecs = False
            RecsChanged = False
            ' An empty or Nothing GroupID selects the add path. Len returns 0 for Nothing.
            NoGroupID = (Len(GroupID) = 0)

            'extract parameters
            GroupIDa = GroupRec.GroupID
            GroupNamea = GroupRec.GroupName
            Priority = GroupRec.Priority
            MulticastAddra = GroupRec.MulticastAddr
            MulticastPorta = GroupRec.MulticastPort
            NewScopeID = GroupRec.ScopeID

            StartCond = DevConds_Build(New DevConditionParams(DeviceEnums.DevConditionTypes.GroupCache))
            StateCond = StateConds_Build(DeviceEnums.StateConditionTypes.StateForUpdate)

            'if either is empty then there is nothing to do, something is wrong
            If (Len(StartCond) > 0) And (Len(StateCond) > 0) Then

                ' Devices already flagged UpdateRequired are left out, so the flagging loop only
                ' changes rows that were False and never re-saves flagged ones.
                Query = "SELECT MacNum, DevType, SoftwareMajor, SoftwareMinor, SoftwareBuild, " _
                        & "ToolVersMajor, ToolVersMinor, UpdateRequired FROM BOXES WHERE " _
                        & BoolCond("UpdateRequired", False) & " AND " & StartCond & " AND " _
                        & StateCond & " ORDER BY MacNum"

                'create table to hold list of all devices to send update notice to
                Using BoxTable As New DataTable(DbTable.Boxes)
                    Using BoxAdp As DbDataAdapter = GetDbDataAdapter(Query)
                        ' FillSchema loads the key columns the command builder needs later to
                        ' generate the UPDATE for flagged devices.
                        BoxAdp.FillSchema(BoxTable, SchemaType.Source)
                        BoxAdp.Fill(BoxTable)
                        BoxCount = BoxTable.Rows.Count

                        'init hashsets
                        MacsWithScope = New HashSet(Of String)
                        MacsChanged = New HashSet(Of String)
                        MacsWithMulticast = New HashSet(Of String)

                        'load hashsets with MACs that can accept the group
                        If (BoxCount > 0) Then

                            For Each BoxRec In BoxTable.Rows

                                'default condition for this mac
                                HasScope = False

                                'load data
                                MacNum = BoxRec.Item("MacNum")
                                DevType = CInt(BoxRec.Item("DevType"))
                                MajorVers = CInt(BoxRec.Item("ToolVersMajor"))
                                MinorVers = CInt(BoxRec.Item("ToolVersMinor"))
                                DevSoftVers = Boxes_BuildSoftVers(BoxRec)
                                ToolVers = VersFuncs.BuildVersion(MajorVers, MinorVers, 0)

                                'set conditions
                                If DEVINFO.Item(DevType).ScopeDefs.HasFeature(DevSoftVers) Then HasScope = True

                                'if new scope is not global then make sure that device is supposed to have these groups loaded before adding it
                                'to the list, otherwise add if the scope ID = 0
                                If NoGroupID Then
                                    'if scope ID = 0 then the group is global, otherwise use devices that support scopes
                                    If NewScopeID = 0 Then
                                        ' For a new group with ScopeID 0 every listed device is a
                                        ' target. With a ScopeID such as 5, only devices whose
                                        ' software supports scopes are targets.
                                        MacsChanged.Add(MacNum)
                                    ElseIf HasScope Then
                                        MacsChanged.Add(MacNum)
                                    End If
                                Else
                                    'if group ID present then assume that it is being updated, whether the device has the group
                                    'loaded is determined from the group records instead
                                    MacsChanged.Add(MacNum)
                                End If

                                'set scope and multicast flags
                                If MacsChanged.Contains(MacNum) Then
                                    If HasScope Then MacsWithScope.Add(MacNum)
                                    ' Group multicast needs both device software support and a
                                    ' tool version accepted by ProperToolForGroupMulticast.
                                    If DEVINFO.Item(DevType).GroupMulticast.HasFeature(DevSoftVers) AndAlso VersFuncs.ProperToolForGroupMulticast(ToolVers) Then
                                        MacsWithMulticast.Add(MacNum)
                                    End If
                                End If

                            Next
                        End If

                        If NoGroupID Then
                            'get records for new group
                            Query = "SELECT * FROM GROUPS WHERE 1=2"
                        Else
                            'get records for existing group
                            Query = "SELECT * FROM GROUPS WHERE GroupID='" & FixString(GroupID) & "' ORDER BY MacNum"
                        End If

                        Using GrpTable As New DataTable(DbTable.Groups)
                            Using GrpAdp As DbDataAdapter = GetDbDataAdapter(Query)
                                GrpAdp.FillSchema(GrpTable, SchemaType.Source)
                                GrpAdp.Fill(GrpTable)
                                GrpCount = GrpTable.Rows.Count
                                If (GrpCount > 0) Then

                                    'update MACS with general update info that have had this item modified
                                    For I = 0 To GrpCount - 1

                                        UsesGroupMacsStart = False
                                        UsesGroupMulticast = False
                                        UsesGroupMacsEnd = False

                                        'load info from record
                                        GrpRec = GrpTable.Rows.Item(I)
                                        MacNum = GrpRec.Item("MacNum")
                                        OldScopeID = CInt(GrpRec.Item("ScopeID"))

                                        'if the global data record exists then it doesn't need to be added
                                        If (MacNum = DbTable.GROUP_GLOB_DATA_MAC) Then NewRecNeeded = False

                                        'check general settings
                                        If ((GrpRec.Item("GroupID") <> GroupIDa) Or (GrpRec.Item("Priority") <> Priority) Or
                                            (StrComp(GrpRec.Item("GroupName"), GroupNamea) <> 0)) Then
                                            UsesGroupMacsStart = True
                                        End If

                                        'check multicast & port
                                        If ((GrpRec.Item("MulticastAddr") <> MulticastAddra) Or (GrpRec.Item("MulticastPort") <> MulticastPorta)) Then UsesGroupMulticast = True

                                        'set scope flag if changed
                                        If (OldScopeID <> NewScopeID) Then UsesGroupMacsEnd = True

                                        If ((UsesGroupMacsStart = False) And (UsesGroupMulticast = False) And (UsesGroupMacsEnd = False)) Then
                                            'settings are same and nothing changed so this mac doesn't need to be in the list of macs who
                                            'will need to have the group info updated
                                            If MacNum = DbTable.GROUP_GLOB_DATA_MAC Then
                                                ' Clearing on the global record drops every MAC
                                                ' gathered so far, including any added by rows
                                                ' processed before it. Rows processed afterwards can
                                                ' still add their own MAC. Rows arrive in MacNum
                                                ' order, so where the global MAC sorts decides which
                                                ' rows those are.
                                                MacsChanged.Clear()
                                            Else
                                                MacsChanged.Remove(MacNum)
                                            End If

                                        ElseIf (MacNum = DbTable.GROUP_GLOB_DATA_MAC) Then

                                            'settings are different so update record in table
                                            GrpRec.Item("GroupID") = GroupIDa
                                            ' The global row is rewritten with every value, not
                                            ' just the ones that differ.
                                            GrpRec.Item("GroupName") = GroupNamea
                                            GrpRec.Item("Priority") = Priority
                                            GrpRec.Item("MulticastAddr") = MulticastAddra
                                            GrpRec.Item("MulticastPort") = MulticastPorta
                                            GrpRec.Item("ScopeID") = NewScopeID

                                            'since something changed we need to set the changed flag to true
                                            RecsChanged = True

                                            'remove devices from the changed list that the change to the global data does not apply to
                                            If (MacsChanged.Count > 0) Then
                                                ' Iterate over a copy, because removing from a
                                                ' HashSet while enumerating it throws
                                                ' InvalidOperationException.
                                                UpdtRecList = MacsChanged.ToList
                                                For Each MacNumb In UpdtRecList
                                                    RmvFromChg = False

                                                    'if the scope ID was set and is still set then devices that don't support scopes
                                                    'are not affected by the change
                                                    If (RmvFromChg = False) Then
                                                        ' For example, a scope change from 3 to 4 drops
                                                        ' devices without scope support. A change from 0 to
                                                        ' 4 or from 4 to 0 keeps them, since it changes
                                                        ' whether they should hold the group at all.
                                                        If ((OldScopeID > 0) And (NewScopeID > 0)) Then
                                                            If (MacsWithScope.Contains(MacNumb) = False) Then RmvFromChg = True
                                                        End If
                                                    End If

                                                    'if only multicast has changed then devices that don't support group multicast
                                                    'are not affected by the change
                                                    If (RmvFromChg = False) Then
                                                        ' Applies only when multicast is the sole
                                                        ' difference. If the name, ID, priority or scope
                                                        ' also changed, every listed device stays.
                                                        If (UsesGroupMulticast And (UsesGroupMacsStart = False) And (UsesGroupMacsEnd = False)) Then
                                                            If (MacsWithMulticast.Contains(MacNumb) = False) Then RmvFromChg = True
                                                        End If
                                                    End If

                                                    If RmvFromChg Then MacsChanged.Remove(MacNumb)
                                                Next
                                            End If

                                        ElseIf (UsesGroupMacsStart Or UsesGroupMacsEnd) Then
                                            'make sure device is in the list to update
                                            If (MacsChanged.Contains(MacNum) = False) Then
                                                ' Adding a MAC that the device query didn't return
                                                ' has no effect, because flagging only walks the
                                                ' rows of BoxTable.
                                                MacsChanged.Add(MacNum)
                                            End If

                                        ElseIf MacsWithMulticast.Contains(MacNum) = False Then
                                            'only multicast changed and the device doesn't support group multicast so the change
                                            'does not apply to it
                                            MacsChanged.Remove(MacNum)

                                        ElseIf (MacsChanged.Contains(MacNum) = False) Then
                                            'multicast changed so we need to update this device
                                            MacsChanged.Add(MacNum)
                                        End If

                                        ' Device-specific rows are always deleted, even unchanged
                                        ' ones, so any such row makes RecsChanged True and forces
                                        ' a save.
                                        If (MacNum <> DbTable.GROUP_GLOB_DATA_MAC) Then
                                            'device specific records are removed, only the global record is kept
                                            GrpRec.Delete()
                                            'since something changed we need to set the changed flag to true
                                            RecsChanged = True
                                        End If
                                    Next

                                End If

                                'if the system needs to add the global record then do that now
                                If NewRecNeeded Then
                                    'add the new record to the list
                                    GrpRec = GrpTable.NewRow()
                                    ' NewRecNeeded stays True when no global row was found, which
                                    ' is always the case for a new group.
                                    GrpRec.Item("MacNum") = DbTable.GROUP_GLOB_DATA_MAC
                                    GrpRec.Item("GroupID") = GroupIDa
                                    GrpRec.Item("GroupName") = GroupNamea
                                    GrpRec.Item("Priority") = Priority
                                    GrpRec.Item("MulticastAddr") = MulticastAddra
                                    GrpRec.Item("MulticastPort") = MulticastPorta
                                    GrpRec.Item("ScopeID") = NewScopeID
                                    GrpTable.Rows.Add(GrpRec)
                                    'since something changed we need to set the changed flag to true
                                    RecsChanged = True
                                End If

                                'if the group record changed then flag the devices for update, if it wasn't modified then there is no point
                                'in updating the devices as there have been no changes to the group
                                If (RecsChanged And (MacsChanged.Count > 0)) Then

                                    'now set all devices in the list for contact at the next opportunity
                                    For Each BoxRec In BoxTable.Rows
                                        ' Flagging is skipped when RecsChanged is False, so an
                                        ' edit with identical values touches no device.
                                        MacNum = BoxRec.Item("MacNum")
                                        If (Not BoxRec.Item("UpdateRequired")) AndAlso MacsChanged.Contains(MacNum) Then
                                            BoxRec.Item("UpdateRequired") = True
                                            UpdtRecs = True
                                        End If
                                    Next

                                End If

                                'update group table if record changed
                                If RecsChanged Then
                                    ' All three commands are set because the table can hold
                                    ' deleted device rows, a new global row and a modified global
                                    ' row at the same time. The builder relies on the key columns
                                    ' loaded by FillSchema.
                                    Using CmdBldr As DbCommandBuilder = GetDbCommandBuilder(GrpAdp)
                                        With CmdBldr
                                            GrpAdp.DeleteCommand = .GetDeleteCommand
                                            GrpAdp.InsertCommand = .GetInsertCommand
                                            GrpAdp.UpdateCommand = .GetUpdateCommand
                                            PerformUpdate(GrpAdp, GrpTable)
                                        End With
                                    End Using
                                End If

                                'return results of add
                                If NoGroupID Then
                                    ' On the add path NewRecNeeded is always True by here, so this
                                    ' is True whenever a new group reaches this point.
                                    Rslt = RecsChanged
                                Else
                                    Rslt = True
                                End If

                                'save the devices that were flagged for update
                                If UpdtRecs Then
                                    ' Groups are saved before devices. If saving the device flags
                                    ' throws, the catch still returns the result set just above.
                                    Using CmdBldr As DbCommandBuilder = GetDbCommandBuilder(BoxAdp)
                                        BoxAdp.UpdateCommand = CmdBldr.GetUpdateCommand
                                        PerformUpdate(BoxAdp, BoxTable)
                                    End Using
                                End If
                            End Using
                        End Using
                    End Using
                End Using
            End If

            Return Rslt

        Catch ex As Exception
            ' Any exception returns the current Rslt, which is False unless the group table was
            ' already saved.
            Trace.WriteLine(ex.ToString)
            Return Rslt
        End Try

    End Function

#End Region

#End Region

#Region "GroupMemList"

#Region "Standard Functions"

    Public Function GroupMemList_GetLoadedByID(ByVal GroupID As String,
                                           ByRef MemRecs As Dictionary(Of String, dbGroupMember)) As Boolean

        Try
            Return GroupMemList_GetLoadedByID(GroupID, Nothing, MemRecs)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds one dbGroupMember per device that has the group loaded, keyed by ItemMac. Rows are
    ''' grouped by consecutive ItemMac, so the ORDER BY is required. Without it one device could
    ''' produce two entries, and Add would throw on the duplicate key. On any failure MemRecs is
    ''' returned empty.
    ''' </summary>
    Public Function GroupMemList_GetLoadedByID(ByVal GroupID As String, ByVal ChannelCounts As Dictionary(Of String, Integer),
                                           ByRef MemRecs As Dictionary(Of String, dbGroupMember)) As Boolean

        Dim Status As Boolean
        Dim Rows As Integer
        Dim RowCnt As Integer
        Dim Query As String
        Dim ItemMac As String
        Dim LastMac As String
        Dim NextMac As String
        Dim ChannelCount As Integer
        Dim CurrItem As dbGroupMember = Nothing

        Try

            'init
            Status = True
            MemRecs = New Dictionary(Of String, dbGroupMember)

            ' ChannelCounts is ByVal, so counts loaded here serve only this call.
            If ((ChannelCounts Is Nothing) = True) Then
                If (Me.Boxes_GetLoadedChannelCounts(ChannelCounts) = False) Then Status = False
            End If

            If (Status = True) Then
                'get records only for devices or channels with the group loaded.  This filters out global updates to group macras
                'if device does not actually have the group for whatever reason.
                Query = "SELECT G.* FROM GROUPMEMLIST AS G WHERE (G.MacNum='" _
                    & DbTable.GROUP_GLOB_DATA_MAC & "') AND " _
                    & "(G.GroupID='" & FixString(GroupID) & "') AND " _
                    & "EXISTS (SELECT B.* FROM BOXES AS B WHERE (B.MacNum=G.ItemMac) AND " _
                    & "(B.ScanState=" & CInt(ScanStates.StateLoaded) & ")) " _
                    & "ORDER BY G.ItemMac, G.DataIndex"
                ' Only devices present in BOXES and fully scanned are returned. Membership rows
                ' for other devices are ignored.
                Using Tbl As DataTable = FillDataTable(DbTable.GroupMemList, Query)
                    Rows = Tbl.Rows.Count

                    If (Rows > 0) Then

                        'init
                        LastMac = ""

                        'load table
                        RowCnt = Rows - 1
                        For I As Integer = 0 To RowCnt

                            Dim DataRec As DataRow = Tbl.Rows.Item(I)

                            'load record
                            ItemMac = DataRec.Item("ItemMac")
                            Dim DataIndex As Integer = CInt(DataRec.Item("DataIndex"))
                            Dim DataMap As Integer = CInt(DataRec.Item("DataMap"))

                            'if the mac changed then we need to get a new channel count
                            If (ItemMac <> LastMac) Then

                                'set MAC
                                LastMac = ItemMac

                                'if the record doesn't exist then don't get record
                                If ChannelCounts.ContainsKey(ItemMac) = False Then
                                    'if we are skipping it we must reset it otherwise it could be modified by any remaining
                                    'records left over from the previous MAC.
                                    CurrItem = Nothing
                                Else

                                    'get channel count
                                    ChannelCount = ChannelCounts.Item(ItemMac)

                                    'get new MAC and extend data
                                    CurrItem = New dbGroupMember(ChannelCount)
                                    CurrItem.MacNum = DbTable.GROUP_GLOB_DATA_MAC
                                    CurrItem.ItemMac = ItemMac
                                    CurrItem.GroupID = GroupID
                                End If

                            End If

                            'add to channel count
                            If (DataMap > 0) And (Not CurrItem Is Nothing) Then
                                ' DataMap values of 0 or less and indices outside the device's
                                ' range are dropped silently. Only a failed SetRawDataMap makes
                                ' the call fail.
                                If (CurrItem.ValidDataIndex(DataIndex) = True) Then
                                    If (CurrItem.SetRawDataMap(DataIndex, DataMap) = False) Then Status = False
                                End If
                            End If

                            'get item after next MAC
                            If (I = RowCnt) Then
                                NextMac = ""
                            Else
                                ' Looking one row ahead lets the entry be stored on the device's
                                ' last row. The final row compares against "", so the last device
                                ' is always closed.
                                NextMac = Tbl.Rows.Item(I + 1).Item("ItemMac")
                            End If

                            'if a new record is needed
                            If (ItemMac <> NextMac) Then
                                ' CurrItem is Nothing for devices missing from ChannelCounts, so
                                ' those devices never appear in MemRecs.
                                If Not CurrItem Is Nothing Then MemRecs.Add(ItemMac, CurrItem)
                            End If
                        Next
                    End If
                End Using
            End If


            Return Status

        Catch ex As Exception
            Status = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Finally runs after the return value is set, so the caller gets False together with
            ' an empty dictionary, never a partial one.
            If (Status = False) Then MemRecs.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Same grouping as GroupMemList_GetLoadedByID, but per group for one device and keyed by
    ''' GroupID. The device's channel count sizes every entry. Unlike the by-ID load, this query
    ''' doesn't check the device's scan state.
    ''' </summary>
    Public Function GroupMemList_GetLoadedByBox(ByVal ItemMac As String, ByRef MemRecs As Dictionary(Of String, dbGroupMember)) As Boolean

        Dim Status As Boolean
        Dim Rows As Integer
        Dim RowCnt As Integer
        Dim Query As String
        Dim GroupID As String
        Dim LastGroupID As String
        Dim NextGroupID As String
        Dim CurrItem As dbGroupMember = Nothing
        Dim CurrBox As dbBox = Nothing
        Dim ChannelCount As Integer
        Dim DataIndex As Integer
        Dim DataMap As Integer

        Try

            'init
            Status = True
            MemRecs = New Dictionary(Of String, dbGroupMember)

            ' If the device record can't be read, the call fails with an empty dictionary.
            If (Me.Boxes_GetItem(CurrBox, ItemMac) = False) Then
                Status = False

            Else

                'get channel count
                ChannelCount = CurrBox.Channels

                'get records only for devices or channels with the group loaded.  This filters out global updates to group macras
                'if device does not actually have the group for whatever reason.
                Query = "SELECT * FROM GROUPMEMLIST WHERE (MacNum='" & DbTable.GROUP_GLOB_DATA_MAC & "') AND " _
                    & "(ItemMac='" & FixString(ItemMac) & "') ORDER BY GroupID, DataIndex"
                Using Tbl As DataTable = FillDataTable(DbTable.GroupMemList, Query)
                    Rows = Tbl.Rows.Count

                    If (Rows > 0) Then

                        'init
                        LastGroupID = ""

                        'load table
                        RowCnt = Rows - 1
                        For I As Integer = 0 To RowCnt

                            Dim DataRec As DataRow = Tbl.Rows.Item(I)

                            'load record
                            GroupID = DataRec.Item("GroupID")
                            DataIndex = CInt(DataRec.Item("DataIndex"))
                            DataMap = CInt(DataRec.Item("DataMap"))

                            'if the group changed then we need a new record
                            If GroupID <> LastGroupID Then

                                'set group
                                LastGroupID = GroupID
                                CurrItem = New dbGroupMember(ChannelCount)
                                CurrItem.MacNum = DbTable.GROUP_GLOB_DATA_MAC
                                CurrItem.ItemMac = ItemMac
                                CurrItem.GroupID = GroupID

                            End If

                            'add to channel count
                            If (DataMap > 0) And (Not CurrItem Is Nothing) Then
                                If (CurrItem.ValidDataIndex(DataIndex) = True) Then
                                    If (CurrItem.SetRawDataMap(DataIndex, DataMap) = False) Then Status = False
                                End If
                            End If

                            'get group of the next item
                            If (I = RowCnt) Then
                                NextGroupID = ""
                            Else
                                NextGroupID = Tbl.Rows.Item(I + 1).Item("GroupID")
                            End If

                            'if a new record is needed
                            If (GroupID <> NextGroupID) Then
                                If Not CurrItem Is Nothing Then MemRecs.Add(GroupID, CurrItem)
                            End If
                        Next
                    End If
                End Using
            End If

            Return Status

        Catch ex As Exception
            Status = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If (Status = False) Then MemRecs.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Removes every row whose ItemMac matches, whatever its MacNum. Returns True even when nothing
    ''' was deleted. RecsChanged tells the caller whether any rows existed.
    ''' </summary>
    Public Function GroupMemList_RemoveBox(ByVal ItemMac As String, ByRef RecsChanged As Boolean) As Boolean

        Dim Cmnd As String
        Dim Recs As Integer

        Try
            RecsChanged = False
            Cmnd = "DELETE FROM GROUPMEMLIST WHERE (ItemMac='" & FixString(ItemMac) & "')"
            Recs = PerformCommand(Cmnd)
            If (Recs > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "Database Support Functions"

    Public Function GroupMemList_UpdateMembers(ByVal OldMems As dbGroupMember, ByVal NewMems As dbGroupMember) As Boolean

        Try
            ' DataIndex -1 means every data map is compared and written.
            Return GroupMemList_UpdateMembers(OldMems, NewMems, -1)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes only the rows that differ between OldMems and NewMems: all indices when DataIndex is
    ''' negative, otherwise only that index. For example, with 4 data maps and DataIndex 2, only the
    ''' row for index 2 is touched. A failed UPDATE or INSERT sets the result to False, but the
    ''' remaining indices are still written and earlier writes stay.
    ''' </summary>
    Public Function GroupMemList_UpdateMembers(ByVal OldMems As dbGroupMember, ByVal NewMems As dbGroupMember, ByVal DataIndex As Integer) As Boolean

        Dim Status As Boolean
        Dim Cmnd As String
        Dim Qry As String
        Dim WhereCond As String
        Dim OldMap As Integer
        Dim NewMap As Integer
        Dim ItemMac As String
        Dim GroupID As String
        Dim Rows As Integer
        Dim RowCnt As Integer

        Try

            'load local vars
            Status = True

            'both must be non-nothing and the same set of data
            If (((OldMems Is Nothing) Or (NewMems Is Nothing)) = True) Then
                Status = False
            ElseIf (NewMems.BaseEquals(OldMems) = False) Then
                Status = False

            Else
                'load data regarding item
                ItemMac = NewMems.ItemMac
                GroupID = NewMems.GroupID
                RowCnt = NewMems.NumDataMaps

                Using DBCmnd As DbCommand = GetDbCommand()

                    'loop and update records that are different
                    For I As Integer = 0 To RowCnt - 1
                        If (((DataIndex < 0) Or ((DataIndex >= 0) And (I = DataIndex))) = True) Then

                            'get data map values
                            OldMap = OldMems.GetRawDataMap(I)
                            NewMap = NewMems.GetRawDataMap(I)

                            'build where clause which identifies the record for this entry
                            WhereCond = " WHERE (MacNum='" & DbTable.GROUP_GLOB_DATA_MAC & "') AND " _
                                & "(ItemMac='" & FixString(ItemMac) & "') AND " _
                                & "(GroupID='" & FixString(GroupID) & "') AND " _
                                & "(DataIndex=" & CStr(I) & ")"

                            'see if record already exists
                            If (NewMap <= 0) Then
                                'nuke the old map as there should not be any record unless it has been set at some point
                                Cmnd = "DELETE FROM GROUPMEMLIST" & WhereCond
                                ' The delete runs whenever the new map is 0 or less, even if the
                                ' old one was too, so a leftover row is removed regardless.
                                DBCmnd.CommandText = Cmnd
                                Call PerformCommand(DBCmnd)

                                'if nothing changed then don't update device
                            ElseIf (NewMap <> OldMap) Then
                                'check if the record exists
                                Qry = "SELECT 1 FROM GROUPMEMLIST" & WhereCond
                                ' Only reached when the map changed. An unchanged positive map is
                                ' never written, even if its row is missing.
                                Rows = ExecuteIntQuery(Qry)

                                If (Rows > 0) Then
                                    'if a record exists then update it
                                    Cmnd = "UPDATE GROUPMEMLIST SET DataMap=" & CStr(NewMap) & WhereCond
                                    DBCmnd.CommandText = Cmnd
                                    If (PerformCommand(DBCmnd) = 0) Then Status = False
                                Else
                                    'if a record doesn't exist then create it.  This allows autocreation of macras
                                    'for devices as needed
                                    Cmnd = "INSERT INTO GROUPMEMLIST ([MacNum], [ItemMac], [GroupID], " _
                                        & "[DataIndex], [DataMap]) VALUES" _
                                        & " ('" & FixString(DbTable.GROUP_GLOB_DATA_MAC) & "', '" _
                                        & FixString(ItemMac) & "', '" & FixString(GroupID) & "', " _
                                        & CStr(I) & ", " & CStr(NewMap) & ")"
                                    DBCmnd.CommandText = Cmnd
                                    If (PerformCommand(DBCmnd) = 0) Then Status = False
                                End If
                            End If
                        End If
                    Next

                End Using
            End If

            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' True when any membership row, whatever its MacNum, refers to a device with no BOXES row or
    ''' one marked Missing. An exception also returns False.
    ''' </summary>
    Public Function GroupMemList_MissingRecsExist() As Boolean

        Dim Qry As String
        Dim Recs As Integer
        Dim Status As Boolean

        Try
            Status = False
            Qry = "SELECT COUNT(*) FROM " _
                    & "(SELECT DISTINCT A.ItemMac FROM GROUPMEMLIST AS A LEFT OUTER JOIN " _
                    & "BOXES AS B ON A.ItemMac=B.MacNum WHERE (B.MacNum IS Null) OR " _
                    & "(B.ScanState=" & CInt(ScanStates.StateIgnored) & "))"
            Recs = ExecuteIntQuery(Qry)
            If (Recs > 0) Then Status = True

            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Status
        End Try

    End Function

    ''' <summary>
    ''' An empty ItemMac lists missing devices of every MAC. The entries carry only MacNum, ItemMac
    ''' and GroupID, with no data maps.
    ''' </summary>
    Public Function GroupMemList_GetMissingBaseRecs(ByVal ItemMac As String, ByRef GroupRecs As List(Of dbGroupMember)) As Boolean

        Dim Status As Boolean
        Dim Qry As String
        Dim Rec As DataRow
        Dim NewRec As dbGroupMember

        Try

            'init status
            Status = False

            'init return list
            GroupRecs = New List(Of dbGroupMember)

            'get all member groups that don't exist or are marked as missing in the devices file
            Qry = "SELECT DISTINCT A.ItemMac, A.GroupID FROM " _
                    & "GROUPMEMLIST AS A LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " _
                    & "WHERE ((B.MacNum IS Null) OR (B.ScanState=" & CInt(ScanStates.StateIgnored) & ")) "
            If (Len(ItemMac) > 0) Then
                Qry = Qry & "AND (A.ItemMac='" & FixString(ItemMac) & "') "
            End If
            Qry = Qry & "ORDER BY A.ItemMac, A.GroupID"
            Using Tbl As DataTable = FillDataTable(DbTable.GroupMemList, Qry)
                For Each Rec In Tbl.Rows
                    'create a new record base carrying only the MAC address
                    NewRec = New dbGroupMember()
                    NewRec.MacNum = DbTable.GROUP_GLOB_DATA_MAC
                    NewRec.ItemMac = Rec.Item("ItemMac")
                    NewRec.GroupID = Rec.Item("GroupID")
                    GroupRecs.Add(NewRec)
                Next
                ' Status becomes True only after every row is read, so on failure the list is
                ' returned empty.
                Status = True
            End Using

            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Status
        Finally
            If (Status = False) Then GroupRecs.Clear()
        End Try

    End Function

    ''' <summary>
    ''' The result is set through the function name, so finishing without an exception returns True,
    ''' also when no type qualifies. Only fully scanned devices with at least one positive data map
    ''' count.
    ''' </summary>
    Public Function GroupMemList_GetTypesWithMems(ByRef MemTypes As HashSet(Of Integer)) As Boolean

        Dim Qry As String
        Dim Rec As DataRow

        Try
            'init
            GroupMemList_GetTypesWithMems = True
            MemTypes = New HashSet(Of Integer)

            'get
            Qry = "SELECT DISTINCT B.DevType FROM BOXES AS B " _
                    & "WHERE (B.ScanState=" & CInt(ScanStates.StateLoaded) & ") AND " _
                    & "(EXISTS (SELECT DISTINCT G.ItemMac FROM GROUPMEMLIST AS G " _
                    & "WHERE (G.ItemMac=B.MacNum) AND (G.DataMap > 0))) " _
                    & "ORDER BY B.DevType"
            Using Tbl As DataTable = FillDataTable(DbTable.Boxes, Qry)
                For Each Rec In Tbl.Rows
                    MemTypes.Add(CInt(Rec.Item("DevType")))
                Next
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#End Region

#Region "Device MAC Change Support"

    ''' <summary>
    ''' Moves all group membership from OldMac to NewMac. When anything moved or was removed,
    ''' devices that use group members are flagged for update. Fails without changes when either MAC
    ''' is empty or whitespace.
    ''' </summary>
    Public Function GroupMemList_ReplaceDevice(ByVal OldMac As String, ByVal NewMac As String) As Boolean

        Dim Query As String
        Dim Status As Boolean
        Dim UpdateDevCond As Boolean
        Dim DestMac As String
        Dim SrcMac As String
        Dim DelReserved As HashSet(Of String) = Nothing

        Try

            'init
            Status = True
            UpdateDevCond = False

            'exit if either is empty
            If (String.IsNullOrWhiteSpace(OldMac) Or String.IsNullOrWhiteSpace(NewMac)) Then
                Status = False

            Else

                'load macs
                SrcMac = FixString(OldMac)
                DestMac = FixString(NewMac)

                Using DBCmnd As DbCommand = GetDbCommand()

                    'if new device exists in the file and will be deleted then we need to set the contact required flag so the new
                    'macras are loaded on the next contact
                    If Status Then
                        ' Existing rows for NewMac are deleted first so the moved rows don't mix
                        ' with them. If the delete fails, none of the later steps run.
                        If (GroupMemList_DeleteItems(NewMac, "", DelReserved) = False) Then
                            Status = False
                        ElseIf (DelReserved IsNot Nothing) Then
                            If (DelReserved.Count > 0) Then
                                UpdateDevCond = True
                            End If
                        End If
                    End If

                    'update ItemMac
                    If Status Then
                        Query = "UPDATE GROUPMEMLIST SET ItemMac='" & DestMac & "' WHERE (ItemMac='" & SrcMac & "')"
                        DBCmnd.CommandText = Query
                        ' Only the ItemMac move counts as a change. The MacNum update below never
                        ' sets the flag.
                        If (PerformCommand(DBCmnd) > 0) Then UpdateDevCond = True
                    End If

                    'fix mac in macras
                    If Status Then
                        Query = "UPDATE GROUPMEMLIST SET MacNum='" & DestMac & "' WHERE (MacNum='" & SrcMac & "')"
                        DBCmnd.CommandText = Query
                        ' The row count is ignored here.
                        Call PerformCommand(DBCmnd)
                    End If

                    'if conditions changed then update all other records
                    If Status Then
                        ' Runs only when rows moved or the delete reported removed entries.
                        If (UpdateDevCond AndAlso (Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupMembers) = False)) Then
                            Status = False
                        End If
                    End If

                End Using
            End If

            Return Status

        Catch ex As Exception
            Status = False
            Trace.WriteLine(ex.ToString)
            Return Status
        End Try

    End Function

#End Region

End Class
