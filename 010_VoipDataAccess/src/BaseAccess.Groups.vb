Imports System.Data.SQLite
Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Methods that add or update records"

    ''' <summary>
    ''' Merges the groups a device reported during load into the system default rows. A row for this
    ''' device is added only where its values still differ from the default. NeedsUpdate is raised
    ''' when the device reported less than the database holds. Returns False on any exception.
    ''' </summary>
    Public Function Groups_AddForBoxOnLoad(MacNum As String, HasGroupMulticast As Boolean, HasScope As Boolean, GroupRecs As Dictionary(Of String, DataItems.dbGroup), ByRef NeedsUpdate As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim SQL As String
        Dim GroupID As String
        Dim GroupName As String
        Dim Priority As Integer
        Dim MAddr As String
        Dim MPort As Integer
        Dim ScopeID As Integer
        Dim xGroupName As String
        Dim xMAddr As String
        Dim xMPort As Integer
        Dim xScopeID As Integer
        Dim NeedsInsertCmd As Boolean
        Dim NeedsUpdateCmd As Boolean
        Dim DefGroupChanged As Boolean
        Dim ScopedGroupAdded As Boolean
        Dim SkipCheckGroup As Boolean
        Dim UsedKeys(1) As Object
        Dim GRow As DataRow
        Dim NonScopedGroups As HashSet(Of String)
        Dim ScopedGroups As HashSet(Of String)
        Dim GroupEnum As Dictionary(Of String, DataItems.dbGroup).Enumerator

        Try
            '
            ' group records for this specific MAC address SHOULD NOT exist in the database
            ' we just assume they don't (we don't check). they shouldn't exist unless something
            ' weird happened, but we clear them out just in case somehow they do exist
            ' any changes to this function should take that into account
            '
            ' (box records already exist in the database, because those were added
            ' previously by reading the box records as well)
            ' (so, an update is never needed for any changes to box table in
            ' this function, because it is never an add for this MAC address)
            ' (so, we do not catch any errors that occur when updating box
            ' table fields)
            '
            RetVal = False
            NeedsUpdate = False
            NeedsInsertCmd = False
            NeedsUpdateCmd = False
            DefGroupChanged = False
            ScopedGroupAdded = False

            NonScopedGroups = New HashSet(Of String)
            ScopedGroups = New HashSet(Of String)

            '
            ' clear out any existing records, just in case
            SQL = "DELETE FROM GROUPS WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            PerformCommand(SQL)

            '
            ' we read the table to populate a database dataset in memory (only the
            ' system default records). that gets us a dataset with an exact copy of what
            ' a populated one would look like, not just an empty one with fields defined,
            ' which then allows us to just use a dataset function to add records, letting
            ' the system do all of the hard/messy work for us
            '
            SQL = "SELECT * FROM GROUPS WHERE MacNum='00-00-00-00-00-00'"
            Using GTable As New DataTable("GROUPS")
                Using GAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                    '
                    ' fill the table schema so the primary key is right
                    ' (for some reason it isn't always if we use an empty filter
                    ' on the read of the data, even specifying the primary key
                    ' doesn't always work)
                    GAdapter.FillSchema(GTable, SchemaType.Source)
                    '
                    ' now, read table into the dataset
                    GAdapter.Fill(GTable)
                    '
                    ' load our tracking lists
                    For Each GRow In GTable.Rows
                        GroupID = CType(GRow.Item("GroupID"), String)
                        ScopeID = CType(GRow.Item("ScopeID"), Integer)
                        If ScopeID = 0 Then
                            NonScopedGroups.Add(GroupID)
                        Else
                            ScopedGroups.Add(GroupID)
                        End If
                    Next
                    '
                    ' add the records
                    If GroupRecs Is Nothing Then
                        ' an empty set of group records - not a problem (shouldn't be possible, but it's not a problem)
                        RetVal = True
                    ElseIf GroupRecs.Count = 0 Then
                        ' an empty set of group records - not a problem
                        RetVal = True
                    Else
                        GroupEnum = GroupRecs.GetEnumerator
                        Do While GroupEnum.MoveNext
                            With GroupEnum.Current.Value
                                GroupID = .GroupID
                                GroupName = .GroupName
                                Priority = .Priority
                                MAddr = .MulticastAddr
                                MPort = .MulticastPort
                                ScopeID = .ScopeID
                            End With
                            '
                            ' if this is the default group, skip the change tracking
                            If GroupID = "999" Then
                                ' The default group 999 still gets rows added or fixed. It never
                                ' raises DefGroupChanged, ScopedGroupAdded or the name-based
                                ' NeedsUpdate.
                                SkipCheckGroup = True
                            Else
                                SkipCheckGroup = False
                            End If
                            '
                            ' remove any entries we ran into so we can track what is NOT
                            ' in the device as well
                            NonScopedGroups.Remove(GroupID)
                            ' After the loop, both sets hold only system default groups this
                            ' device did not report, and the checks at the end use them.
                            ScopedGroups.Remove(GroupID)
                            '
                            ' add a new system default record if there is none
                            UsedKeys(0) = "00-00-00-00-00-00"
                            UsedKeys(1) = GroupID
                            ' Find relies on the primary key set by FillSchema. The key values go
                            ' in as MacNum then GroupID, and that must match the order of the key
                            ' columns.
                            GRow = GTable.Rows.Find(UsedKeys)
                            If GRow Is Nothing Then
                                GRow = GTable.NewRow
                                GRow.Item("MacNum") = "00-00-00-00-00-00"
                                GRow.Item("GroupID") = GroupID
                                GRow.Item("GroupName") = GroupName
                                GRow.Item("Priority") = Priority
                                GRow.Item("MulticastAddr") = MAddr
                                GRow.Item("MulticastPort") = MPort
                                GRow.Item("ScopeID") = ScopeID
                                GTable.Rows.Add(GRow)
                                NeedsInsertCmd = True
                                If Not SkipCheckGroup Then
                                    If ScopeID = 0 Then
                                        DefGroupChanged = True
                                    Else
                                        ScopedGroupAdded = True
                                    End If
                                End If
                            Else
                                ' the system default record exists - fix it as we need to
                                xGroupName = CType(GRow.Item("GroupName"), String)
                                Dim xPriority As Integer = CType(GRow.Item("Priority"), Integer)
                                xMAddr = CType(GRow.Item("MulticastAddr"), String)
                                xMPort = CType(GRow.Item("MulticastPort"), Integer)
                                xScopeID = CType(GRow.Item("ScopeID"), Integer)
                                '
                                ' group name
                                If StrComp(xGroupName, GroupName, CompareMethod.Binary) <> 0 Then
                                    If String.IsNullOrWhiteSpace(xGroupName) And Not String.IsNullOrWhiteSpace(GroupName) Then
                                        xGroupName = GroupName
                                        GRow.Item("GroupName") = GroupName
                                        NeedsInsertCmd = True
                                        If Not SkipCheckGroup Then
                                            If xScopeID = 0 Then
                                                DefGroupChanged = True
                                            Else
                                                ScopedGroupAdded = True
                                            End If
                                        End If
                                    ElseIf Not String.IsNullOrWhiteSpace(xGroupName) And String.IsNullOrWhiteSpace(GroupName) Then
                                        ' this hasn't been implemented in the past, so I am not adding it now
                                        GroupName = xGroupName
                                        ' The stored name wins over a blank one from the device.
                                        ' NeedsUpdate reports that the device is missing data the
                                        ' database holds.
                                        If Not SkipCheckGroup Then
                                            NeedsUpdate = True
                                        End If
                                    End If
                                End If
                                '
                                ' multicast config
                                If ScopeID = 0 And xScopeID = 0 Then
                                    ' Multicast is reconciled only when both rows are non-scoped.
                                    ' For scoped groups any mismatch goes straight to the
                                    ' per-device row.
                                    If Not HasGroupMulticast Then
                                        ' non-scoped groups have multicast config in box table
                                        MAddr = xMAddr
                                        MPort = xMPort
                                    ElseIf xMAddr <> MAddr Or xMPort <> MPort Then
                                        ' A pair counts as blank only when the address is empty
                                        ' and the port is 0. Only a one-sided blank is resolved:
                                        ' an empty stored pair is filled from the device, and a
                                        ' blank pair from the device keeps the stored one. Two set
                                        ' but different pairs, or an empty address with port 5000,
                                        ' match neither branch and fall through to a per-device
                                        ' row.
                                        If (Len(xMAddr) = 0 And xMPort = 0) And (Len(MAddr) > 0 And MPort > 0) Then
                                            NeedsInsertCmd = True
                                            NeedsUpdateCmd = True
                                            xMAddr = MAddr
                                            xMPort = MPort
                                            GRow.Item("MulticastAddr") = MAddr
                                            GRow.Item("MulticastPort") = MPort
                                        ElseIf (Len(xMAddr) > 0 And xMPort > 0) And (Len(MAddr) = 0 And MPort = 0) Then
                                            NeedsUpdate = True
                                            MAddr = xMAddr
                                            MPort = xMPort
                                        End If
                                    End If
                                End If
                                '
                                ' if the groups table has the wrong data set, fix it
                                If xPriority <> Priority _
                                                Or xMAddr <> MAddr _
                                                Or xMPort <> MPort _
                                                Or xScopeID <> ScopeID _
                                                Or StrComp(xGroupName, GroupName, CompareMethod.Binary) <> 0 Then
                                    '
                                    ' add a record for this MAC address if there is none yet
                                    UsedKeys(0) = MacNum
                                    UsedKeys(1) = GroupID
                                    ' This MAC's rows were deleted above and GTable was filled
                                    ' with system default rows only. A match here can therefore
                                    ' only be a row added earlier in this loop for the same
                                    ' GroupID, so a repeated GroupID never adds a second row with
                                    ' the same key.
                                    GRow = GTable.Rows.Find(UsedKeys)
                                    If GRow Is Nothing Then
                                        ' A per-device row stores the device's own values.
                                        ' Priority and scope differences are never copied into the
                                        ' default row, so any such difference always lands here.
                                        ' Example: default priority 5, device reports 3, so a row
                                        ' for this MAC with priority 3 is added.
                                        GRow = GTable.NewRow
                                        GRow.Item("MacNum") = MacNum
                                        GRow.Item("GroupID") = GroupID
                                        GRow.Item("GroupName") = GroupName
                                        GRow.Item("Priority") = Priority
                                        GRow.Item("MulticastAddr") = MAddr
                                        GRow.Item("MulticastPort") = MPort
                                        GRow.Item("ScopeID") = ScopeID
                                        GTable.Rows.Add(GRow)
                                        NeedsInsertCmd = True
                                    End If
                                End If
                            End If
                        Loop
                        '
                        ' set up updating if we have updates to apply
                        If NeedsInsertCmd Then
                            Using CmdBuilder As DbCommandBuilder = GetDbCommandBuilder(GAdapter)
                                ' NeedsInsertCmd is also set when a system default row is changed
                                ' in place (name or multicast filled in). That is why both the
                                ' insert and the update command are built before the single
                                ' PerformUpdate.
                                GAdapter.InsertCommand = CmdBuilder.GetInsertCommand
                                GAdapter.UpdateCommand = CmdBuilder.GetUpdateCommand
                                PerformUpdate(GAdapter, GTable)
                            End Using
                        End If
                        '
                        ' we were successful
                        RetVal = True
                        ' DefGroupChanged means a non-scoped system default row was added or
                        ' named. ScopedGroupAdded means the same for a scoped row. NeedsUpdateCmd
                        ' means a multicast pair was filled into a default row. All three are
                        ' raised only after the rows are saved.
                        If DefGroupChanged Then
                            Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupCache)
                        End If
                        If ScopedGroupAdded Then
                            Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.ScopeDefs)
                        End If
                        If NeedsUpdateCmd Then
                            Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupMulticast)
                        End If
                    End If
                    '
                    ' if we don't have conflicts in groups (data conflicts only, not name conflicts),
                    ' correct db if we have conflicts that weren't corrected by adds above
                    If RetVal Then
                        If Not NeedsUpdate Then
                            ' With a missing or empty GroupRecs, both sets still hold every system
                            ' default group, so NeedsUpdate can be raised then too. A single
                            ' leftover 999 is accepted: a leftover {999} needs nothing, while
                            ' {100} or {999, 100} raises NeedsUpdate.
                            If NonScopedGroups.Count > 1 Then
                                ' if we get here and have more than one group, something went wrong -
                                ' fix it if so
                                NeedsUpdate = True
                            ElseIf NonScopedGroups.Count = 1 Then
                                ' if we get here and have only a single group but that group
                                ' does NOT have the default group name, we need an update
                                If Not NonScopedGroups.Contains("999") Then
                                    NeedsUpdate = True
                                End If
                            End If
                        End If
                        '
                        ' we check for NEEDS update first, and we only check ScopedGroups
                        ' count if HasScope is true
                        If Not NeedsUpdate And HasScope Then
                            ' Scoped leftovers count only when HasScope is True.
                            If ScopedGroups.Count > 1 Then
                                ' if we get here and have more than one group, something went wrong -
                                ' fix it if so
                                NeedsUpdate = True
                            ElseIf ScopedGroups.Count = 1 Then
                                ' if we get here and have only a single group but that group
                                ' does NOT have the default group name, we need an update
                                If Not ScopedGroups.Contains("999") Then
                                    NeedsUpdate = True
                                End If
                            End If
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        ' Returns False on any exception, including one from the initial delete. NeedsUpdate may
        ' already be partly set by then.
        Return RetVal
    End Function

    '
    ' moves all groups of one scope to another scope
    Public Function Groups_ChangeScope(OldScopeID As Integer, NewScopeID As Integer) As Boolean

        Try
            Dim RetVal As Boolean = True
            ' Scope 0 means non-scoped, so moving groups into or out of it is refused. Nothing
            ' changes and False is returned. No devices are flagged here.
            If OldScopeID = 0 Or NewScopeID = 0 Then
                RetVal = False
            Else
                Dim SQL As String = "UPDATE GROUPS SET ScopeID=" & NewScopeID & " WHERE ScopeID=" & OldScopeID
                PerformCommand(SQL)
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '
    ' removes or clears references to a scoped group for found boxes
    ' that do not support scoped groups
    Public Function Groups_CleanScopedGroup(GroupID As String) As Boolean

        Dim Index As Integer
        Dim SQL As String
        Dim RetVal As Boolean
        Dim TableName As String
        Dim FieldName As String
        Dim MacField As String
        Dim DevCond As String
        Dim ClearField As Boolean

        Try
            RetVal = True
            ' An empty GroupID does nothing and still returns True.
            If Len(GroupID) > 0 Then
                Dim Cmds As New List(Of String)
                ' The alias C must match the alias of the BOXES subquery in the NOT EXISTS clause
                ' built below. An empty condition returns False before any statement is built.
                DevCond = DevConds_Build(New DevConditionParams("C", DeviceEnums.DevConditionTypes.ScopeDefs))
                If Len(DevCond) = 0 Then
                    RetVal = False
                Else
                    ' Each entry names a table, the column holding the group and the column
                    ' holding the device MAC. Where ClearField is set, the group is a setting
                    ' inside a row, so the row is kept and the field blanked. Otherwise the whole
                    ' row is deleted.
                    For Index = 1 To 14
                        TableName = ""
                        FieldName = ""
                        MacField = ""
                        Select Case Index
                            Case 1
                                TableName = "SIPAUDIOGROUPS"
                                FieldName = "GroupID"
                                MacField = "MacNum"
                                ClearField = False
                            Case 2
                                TableName = "GROUPDTMF"
                                FieldName = "GroupID"
                                MacField = "MacNum"
                                ClearField = False
                            Case 3
                                TableName = "GROUPMEMLIST"
                                FieldName = "GroupID"
                                MacField = "ItemMac"
                                ClearField = False
                            Case 4
                                TableName = "NORTELMAPS"
                                FieldName = "GroupID"
                                MacField = "MacNum"
                                ClearField = False
                            Case 5
                                TableName = "GROUPSELECT"
                                FieldName = "GroupID"
                                MacField = "MacNum"
                                ClearField = False
                            Case 6
                                TableName = "HYBRIDINPUTS"
                                FieldName = "GroupID"
                                MacField = "MacNum"
                                ClearField = True
                            Case 7
                                TableName = "HYBRIDPROPS"
                                FieldName = "SignGroup"
                                MacField = "MacNum"
                                ClearField = True
                            Case 8
                                TableName = "HYBRIDPROPS"
                                FieldName = "EmergXferGroup"
                                MacField = "MacNum"
                                ClearField = True
                            Case 9
                                TableName = "STROBE"
                                FieldName = "StrobeGroup"
                                MacField = "MacNum"
                                ClearField = True
                            Case 10
                                TableName = "FLASHGROUPS"
                                FieldName = "GroupID"
                                MacField = "MacNum"
                                ClearField = False
                            Case 11
                                TableName = "THREATGROUPS"
                                FieldName = "GroupID"
                                MacField = "MacNum"
                                ClearField = False
                            Case 12
                                TableName = "THREATLEVELS"
                                FieldName = "ClearGroup"
                                MacField = "MacNum"
                                ClearField = True
                            Case 13
                                TableName = "SIPEXTENSIONS"
                                FieldName = "NightRingGroup"
                                MacField = "MacNum"
                                ClearField = True
                            Case 14
                                TableName = "INPUTS"
                                FieldName = "StrobeGroup"
                                MacField = "MacNum"
                                ClearField = True
                        End Select
                        If Len(TableName) > 0 Then
                            If RetVal Then
                                ' {0} is the table, {1} the group column and {2} the MAC column.
                                ' Only rows of boxes whose ScanState is 4 and that fail the
                                ' scoped-group condition are touched. Example for case 9: UPDATE
                                ' STROBE SET StrobeGroup='' WHERE (StrobeGroup='...') AND ...
                                SQL = "WHERE ({1}='" & MiscSupport.FixString(GroupID) & "') AND (EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum={0}.{2}) AND (B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & "))) AND (NOT EXISTS (SELECT C.MacNum FROM BOXES AS C WHERE (C.MacNum={0}.{2}) AND " & DevCond & "))"
                                If ClearField Then
                                    SQL = "UPDATE {0} SET {1}='' " & SQL
                                Else
                                    SQL = "DELETE FROM {0} " & SQL
                                End If
                                SQL = String.Format(SQL, TableName, FieldName, MacField)
                                Cmds.Add(SQL)
                            End If
                        End If
                    Next
                    If RetVal Then
                        ' All statements are handed over together. A failure reported by
                        ' PerformMultiCommands makes the result False.
                        If Not PerformMultiCommands(Cmds) Then
                            RetVal = False
                        End If
                    End If
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '
    ' removes the scope from all groups of a scope (or from all scoped groups
    ' when ScopeID is zero) and marks the affected boxes for resend
    Public Function Groups_ClearScope(ScopeID As Integer) As Boolean

        Dim MacNum As String
        Dim SQL As String
        Dim GroupID As String
        Dim NonDefGroupChanged As Boolean
        Dim DefGroupChanged As Boolean
        Dim MacList As HashSet(Of String)

        Try
            MacList = New HashSet(Of String)
            ' ScopeID 0 selects every scoped row, not the rows whose ScopeID is 0.
            If ScopeID = 0 Then
                SQL = "SELECT * FROM GROUPS WHERE (ScopeID <> 0)"
            Else
                SQL = "SELECT * FROM GROUPS WHERE ScopeID=" & ScopeID
            End If
            Using GTable As New DataTable("GROUPS")
                Using GAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                    GAdapter.FillSchema(GTable, SchemaType.Source)
                    GAdapter.Fill(GTable)
                    ' With no matching rows, nothing is saved or flagged and the result is still
                    ' True.
                    If GTable.Rows.Count > 0 Then
                        For Each GRow As DataRow In GTable.Rows
                            MacNum = CType(GRow.Item("MacNum"), String)
                            GroupID = CType(GRow.Item("GroupID"), String)
                            ' Only ScopeID changes, so only the update command is built below.
                            GRow.Item("ScopeID") = 0
                            If MacNum = "00-00-00-00-00-00" Then
                                If GroupID = "999" Then
                                    DefGroupChanged = True
                                Else
                                    NonDefGroupChanged = True
                                End If
                            ElseIf Not MacList.Contains(MacNum) Then
                                MacList.Add(MacNum)
                            End If
                        Next
                        Using CmdBuilder As DbCommandBuilder = GetDbCommandBuilder(GAdapter)
                            GAdapter.UpdateCommand = CmdBuilder.GetUpdateCommand
                            PerformUpdate(GAdapter, GTable)
                        End Using
                        ' When a non-default system row became non-scoped, all devices with
                        ' non-scoped groups are flagged. The narrower flags for the default group
                        ' and the listed MACs are then skipped.
                        If NonDefGroupChanged Then
                            Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupCache)
                        Else
                            If DefGroupChanged Then
                                Boxes_SetUpdateRequiredForDefaultGroup()
                            End If
                            If MacList.Count > 0 Then
                                Boxes_SetUpdateRequired(True, MacList)
                            End If
                        End If
                    End If
                End Using
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
#End Region

#Region "Methods that delete records"

    '
    ' This routine deletes all records from the database and marks all
    ' boxes found for resend as appropriate. Does NOT update you for deleting
    ' a record due to connection changes - that needs more info than we
    ' have and more complex processing, which is handled in the specific
    ' changes
    Public Function Groups_DeleteAll(FlagForUpdates As Boolean) As Boolean

        Try
            Dim RetVal As Boolean
            Dim SQL As String
            Dim NumRecs As Integer

            RetVal = True

            '
            ' do the deletes first, so we catch the WHERE clauses properly
            If RetVal Then
                ' Order matters because the last delete has no filter. The 999 rows and the scoped
                ' rows must be counted first so each count raises its own resend flag. Run the
                ' unfiltered delete first and both earlier counts would be 0.
                SQL = "DELETE FROM GROUPS WHERE GroupID='999'"
                NumRecs = PerformCommand(SQL)
                ' Flags are raised only when FlagForUpdates is set and the delete removed at least
                ' one row.
                If FlagForUpdates And NumRecs > 0 Then
                    If Not Boxes_SetUpdateRequiredForDefaultGroup() Then
                        RetVal = True
                    End If
                End If
            End If
            If RetVal Then
                SQL = "DELETE FROM GROUPS WHERE (ScopeID <> 0)"
                NumRecs = PerformCommand(SQL)
                If FlagForUpdates And NumRecs > 0 Then
                    If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.ScopeDefs) Then
                        RetVal = True
                    End If
                End If
            End If
            If RetVal Then
                SQL = "DELETE FROM GROUPS"
                NumRecs = PerformCommand(SQL)
                If FlagForUpdates And NumRecs > 0 Then
                    If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupCache) Then
                        RetVal = True
                    End If
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '
    ' This routine deletes ALL entries from the database that match
    ' the requested GroupID for any MAC address entries - but for
    ' non-MACADDR entries, it just marks the device for resend.
    ' (non-MACADDR records are always system defaults used
    ' by the devices with the matching GroupID
    Public Function Groups_DeleteEntries(GroupID As String, FlagForUpdates As Boolean) As Boolean

        Try
            Dim RetVal As Boolean
            Dim SQL As String
            Dim MacCond As String = ""
            Dim UCond As DeviceEnums.DevConditionTypes

            RetVal = True
            ' An empty GroupID returns False without touching anything.
            If Len(GroupID) = 0 Then
                RetVal = False
            Else
                '
                ' pre-fetch the where condition for marking devices for updates
                ' (we do it before any deletes so that we get a proper condition;
                ' if we do it after deletes, we always end up with an error condition
                ' and the string returned is empty)
                If FlagForUpdates Then
                    '
                    ' get the Scope ID
                    SQL = "SELECT ScopeID FROM GROUPS WHERE (GroupID='" & MiscSupport.FixString(GroupID) & "') AND (MacNum='00-00-00-00-00-00')"
                    ' The scope of the system default row chooses which set of devices is flagged.
                    ' A non-zero ScopeID selects devices with scoped groups.
                    If ExecuteIntQuery(SQL) = 0 Then
                        UCond = DeviceEnums.DevConditionTypes.GroupCache
                    Else
                        UCond = DeviceEnums.DevConditionTypes.ScopeDefs
                    End If
                    MacCond = Me.StateConds_Build(DeviceEnums.StateConditionTypes.StateForUpdate)
                End If
                ' If flagging was asked for but no MAC condition could be built, nothing is
                ' flagged or deleted and False is returned.
                If FlagForUpdates And Len(MacCond) = 0 Then
                    RetVal = False
                Else
                    '
                    ' mark the devices that use the system default entries as needing
                    ' an update, then delete the system default entries, then mark any
                    ' devices that have their own copies of the entries, and finally
                    ' delete the remaining entries
                    '
                    ' (the default group is always required, it is marked through
                    ' its own routine)
                    '
                    If RetVal Then
                        If FlagForUpdates Then
                            If GroupID = "999" Then
                                If Not Boxes_SetUpdateRequiredForDefaultGroup() Then
                                    RetVal = False
                                End If
                            Else
                                If Not Boxes_SetUpdateRequiredForDevCondition(UCond) Then
                                    RetVal = False
                                End If
                            End If
                        End If
                    End If
                    If RetVal Then
                        SQL = "DELETE FROM GROUPS WHERE (GroupID='" & MiscSupport.FixString(GroupID) & "') AND (MacNum='00-00-00-00-00-00')"
                        PerformCommand(SQL)
                    End If
                    If RetVal Then
                        If FlagForUpdates Then
                            ' This runs after the system default rows are gone and before the
                            ' final delete, because it finds boxes through their own GROUPS rows
                            ' for this GroupID. After the final delete nothing would match.
                            SQL = "UPDATE BOXES SET UpdateRequired=" & MiscSupport.FixBool(True) _
                                    & " WHERE " & MacCond _
                                    & " AND (EXISTS (SELECT G.GroupID FROM GROUPS AS G WHERE (G.MacNum=BOXES.MacNum) AND (G.GroupID='" & MiscSupport.FixString(GroupID) & "')))"
                            PerformCommand(SQL)
                        End If
                    End If
                    If RetVal Then
                        SQL = "DELETE FROM GROUPS WHERE (GroupID='" & MiscSupport.FixString(GroupID) & "')"
                        PerformCommand(SQL)
                    End If
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '
    ' this deletes all entries for one box and doesn't mark for resend
    Public Function Groups_DeleteFromBox(MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            Dim SQL As String
            '
            ' set outgoing variables
            RecsChanged = False
            '
            ' delete all existing records
            SQL = "DELETE FROM GROUPS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            ' RecsChanged reports whether any row was removed, so the caller can decide on a
            ' resend.
            If PerformCommand(SQL) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '
    ' this just deletes all entries and doesn't mark for resend. When scopes
    ' exist, only the non-scoped entries and the box specific entries are
    ' deleted; when no scopes exist, ALL entries are deleted
    Public Function Groups_DeleteNonScoped() As Boolean

        Try
            Dim RetVal As Boolean
            Dim SQL As String
            '
            ' set up return value
            RetVal = True
            ' With no scopes defined, everything is removed from both tables.
            If ScopeItems_GetNumItems() > 0 Then
                '
                ' delete all non-scoped entries entries from GROUPS
                SQL = "DELETE FROM GROUPS WHERE (ScopeID=0) OR (MacNum <> '00-00-00-00-00-00')"
                ' Only scoped system default rows remain; every per-device row goes, scoped or
                ' not.
                PerformCommand(SQL)
                '
                ' delete all non-scoped entries from FLASHGROUPS
                SQL = "DELETE FROM FLASHGROUPS WHERE (MacNum <> '00-00-00-00-00-00') OR (NOT EXISTS (SELECT G.GroupID FROM GROUPS AS G WHERE G.GroupID=FLASHGROUPS.GroupID))"
                ' This must run after the GROUPS delete. The NOT EXISTS test removes flash rows
                ' whose group no longer has any GROUPS row.
                PerformCommand(SQL)
            Else
                '
                ' delete ALL entries from groups
                SQL = "DELETE FROM GROUPS"
                PerformCommand(SQL)

                '
                ' delete ALL entries from flashgroups
                SQL = "DELETE FROM FLASHGROUPS"
                PerformCommand(SQL)
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '
    ' This deletes the group records that belong to a scope
    Public Function Groups_DeleteWithScope(ScopeID As Integer) As Boolean

        Try
            Dim RetVal As Boolean
            Dim SQL As String
            '
            ' set up return value
            RetVal = True
            ' Zero and negative IDs do nothing and return True. A zero here would otherwise hit
            ' the non-scoped rows.
            If ScopeID > 0 Then
                '
                ' delete any scoped entries
                SQL = "DELETE FROM GROUPS WHERE (ScopeID=" & ScopeID & ")"
                PerformCommand(SQL)
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "Methods that get individual data values"

    Public Function Groups_AnyScoped() As Boolean

        Dim RetVal As Boolean
        Try
            RetVal = False
            Dim SQL As String = "SELECT COUNT(*) FROM GROUPS WHERE (ScopeID > 0)"
            ' Only a positive ScopeID counts. Errors are reported as False.
            If ExecuteIntQuery(SQL) > 0 Then
                RetVal = True
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    Public Function Groups_CanEditMulticast() As Boolean

        Dim RetVal As Boolean
        Try
            RetVal = False
            ' True when any row carries an address or a port, or when some box meets the group
            ' multicast condition.
            Dim SQL As String = "SELECT COUNT(*) FROM GROUPS WHERE (MulticastAddr <> '') OR (MulticastPort > 0)"
            If ExecuteIntQuery(SQL) > 0 Then
                RetVal = True
            ElseIf Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.GroupMulticast) Then
                RetVal = True
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    Public Function Groups_DataConflictsExist() As Boolean

        Dim SQL As String
        Dim RetVal As Boolean
        Try
            RetVal = False
            SQL = "SELECT COUNT(*) FROM (SELECT DISTINCT GroupID FROM GROUPS)"
            Dim NumGroups As Integer = ExecuteIntQuery(SQL)
            If NumGroups > 0 Then
                SQL = "SELECT COUNT(*) FROM GROUPS"
                Dim NumRecs As Integer = ExecuteIntQuery(SQL)
                ' More rows than distinct IDs means some GroupID appears more than once, such as a
                ' system default row plus a per-device row. Example: 999 and 100 as defaults plus
                ' one device's row for 100 gives 2 distinct IDs against 3 rows.
                If NumGroups <> NumRecs Then
                    RetVal = True
                End If
            End If
            ' Multicast conflicts are checked only when no repeated IDs were found.
            If Not RetVal Then
                If Groups_MulticastConflictsExist() Then
                    RetVal = True
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    Public Function Groups_Exists(GroupID As String) As Boolean

        Try
            Dim RetVal As Boolean
            Dim SQL As String
            '
            ' set up initial values
            RetVal = False
            If Len(GroupID) > 0 Then
                ' Matches the GroupID on any row, system default or per-device.
                SQL = "SELECT COUNT(*) FROM GROUPS WHERE (GroupID='" & MiscSupport.FixString(GroupID) & "')"
                If ExecuteIntQuery(SQL) > 0 Then
                    RetVal = True
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

End Class
