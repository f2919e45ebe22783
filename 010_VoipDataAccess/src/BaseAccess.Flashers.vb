Imports System.Data.Common
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Execute query to determine whether any FlashGroups records refer to a specific (non-zero) MAC address.
    ''' </summary>
    ''' <returns>True if any records refer to a specific MAC address</returns>
    Public Function FlashGroups_AnyConflicts() As Boolean
        ' Any FLASHGROUPS row with a non-zero MAC is a box-specific override. An error also
        ' returns False, the same as finding none.
        Try
            'Initialize
            FlashGroups_AnyConflicts = False

            'Set up query
            Dim Query As String = "SELECT COUNT(*) FROM FLASHGROUPS WHERE (MacNum <> '00-00-00-00-00-00')"

            'Return results
            If ExecuteIntQuery(Query) > 0 Then FlashGroups_AnyConflicts = True

        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Execute query to determine whether any FlashGroups records exist for selected/all boxes.
    ''' </summary>
    ''' <returns>True if any records exist</returns>
    Public Function FlashGroups_AnyRecords() As Boolean
        ' An error returns False, the same as an empty table.
        Try
            'Initialize
            FlashGroups_AnyRecords = False

            'Set up query
            Dim Query As String = "SELECT COUNT(*) FROM FLASHGROUPS"

            'Return results
            If ExecuteIntQuery(Query) > 0 Then FlashGroups_AnyRecords = True

        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Delete FLASHGROUPS entries for one box.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="OnlyWhenNotUsed">True to only erase records when flashers tab is not used</param>
    ''' <returns>True for success</returns>
    Public Function FlashGroups_DeleteBox(ByVal MacNum As String, ByVal OnlyWhenNotUsed As Boolean) As Boolean
        Dim RecsChanged As Boolean

        Try
            ' This overload discards whether any rows were deleted.
            FlashGroups_DeleteBox = FlashGroups_DeleteBox(MacNum, OnlyWhenNotUsed, RecsChanged)
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            FlashGroups_DeleteBox = False
        End Try
    End Function

    ''' <summary>
    ''' Delete FLASHGROUPS entries for one box.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="OnlyWhenNotUsed">True to only erase records when flashers tab is not used</param>
    ''' <param name="RecsChanged">Returns True if any records were deleted.</param>
    ''' <returns>True for success</returns>
    Public Function FlashGroups_DeleteBox(ByVal MacNum As String, ByVal OnlyWhenNotUsed As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim Query As String
        Dim UseCount As Integer = 0

        Try
            'Initialize
            RecsChanged = False

            'Perform requested query
            If MacNum <> "00-00-00-00-00-00" Then
                ' UseCount stays 0 when OnlyWhenNotUsed is False, so the delete then runs
                ' unconditionally.
                If OnlyWhenNotUsed Then
                    'Set up query to check whether flashers are used
                    Query = "SELECT COUNT(*) FROM FLASHERS WHERE " &
                        "(MacNum='" & FixString(MacNum) & "') AND " &
                        BoolCond("UseGroups", True)

                    'Retrieve results
                    UseCount = ExecuteIntQuery(Query)
                End If
                ' When the box still has flashers using groups, the method returns True with
                ' RecsChanged False.
                If UseCount = 0 Then
                    'Delete groups
                    Query = "DELETE FROM FLASHGROUPS WHERE (MacNum='" & FixString(MacNum) & "')"
                    If PerformCommand(Query) > 0 Then RecsChanged = True
                End If
            End If

            'Return results
            FlashGroups_DeleteBox = True
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            FlashGroups_DeleteBox = False
        End Try
    End Function

    ''' <summary>
    ''' Delete FLASHGROUPS entries for one box where a group ID matches.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="GroupID">Group ID</param>
    ''' <param name="RecsChanged">Returns True if any records were deleted.</param>
    ''' <returns>True for success</returns>
    Public Function FlashGroups_DeleteBoxGroup(ByVal MacNum As String, ByVal GroupID As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Query As String

        Try
            'Initialize
            RecsChanged = False

            'Delete groups
            Query = "DELETE FROM FLASHGROUPS WHERE " &
                "(MacNum='" & FixString(MacNum) & "') AND " &
                "(GroupID='" & FixString(GroupID) & "')"
            ' RecsChanged stays False when no row matched, and the method still returns True.
            If PerformCommand(Query) > 0 Then RecsChanged = True

            'Return results
            FlashGroups_DeleteBoxGroup = True
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            FlashGroups_DeleteBoxGroup = False
        End Try
    End Function

    ''' <summary>
    ''' Retrieve FLASHGROUP records for one box, combining default and custom entries.
    ''' </summary>
    ''' <param name="MacNum">Target box MAC address</param>
    ''' <param name="Recs">Database records</param>
    ''' <returns>True for success</returns>
    Public Function FlashGroups_GetByBox(ByVal MacNum As String, ByRef Recs As List(Of dbFlashGroup)) As Boolean
        Dim Success As Boolean
        Dim PrevRec As dbFlashGroup = Nothing

        Try
            'Initialize
            Success = True
            Recs = New List(Of dbFlashGroup)

            'Set up query for desired or default records
            Dim Query As String = "SELECT * FROM FLASHGROUPS" &
                " WHERE (MacNum='00-00-00-00-00-00') OR " &
                "(MacNum='" & FixString(MacNum) & "') " &
                "ORDER BY GroupID, MacNum DESC"

            'Loop through all records
            Using dt As DataTable = FillDataTable("FLASHGROUPS", Query)
                ' The result holds at most one entry per GroupID. The box's own row wins over the
                ' default row; a group with only a default row keeps the default.
                For Each dr As DataRow In dt.Rows
                    Dim AddRec As Boolean = True

                    'Retrieve this record's settings
                    Dim ThisMac As String = CStr(dr.Item("MacNum"))
                    Dim ThisGroup As String = CStr(dr.Item("GroupID"))

                    'Compare to previous record
                    If PrevRec IsNot Nothing Then
                        'Here if prev exists; check for same group id
                        If ThisGroup = PrevRec.GroupID Then
                            'Here for same group; see if this record should override previous one
                            AddRec = False
                            ' Rows come ordered by GroupID and then MacNum descending, so a box's
                            ' own row normally comes before the all-zero default row for the same
                            ' group. In that case the default row falls through with AddRec False
                            ' and is dropped. This branch covers the opposite order, where the
                            ' default was added first and must be replaced by the box's row.
                            If (PrevRec.MacNum <> MacNum) AndAlso (ThisMac = MacNum) Then
                                'Here if previous is default and this is custom; replace prior record with this one
                                Recs.RemoveAt(Recs.Count - 1)
                                AddRec = True
                                PrevRec = Nothing
                            Else
                                'Here if we should ignore this duplicate record (custom one was processed first)
                            End If
                        End If
                    End If

                    If AddRec Then
                        'Here to add this record
                        PrevRec = New dbFlashGroup
                        PrevRec.MacNum = CStr(dr.Item("MacNum"))
                        PrevRec.GroupID = CStr(dr.Item("GroupID"))
                        PrevRec.FlashState = CBool(dr.Item("FlashState"))
                        Recs.Add(PrevRec)
                    End If
                Next
            End Using

        Catch ex As Exception
            'Show error and abort
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            'Make sure no data
            If Not Success Then Recs.Clear()
        End Try

        'Return results
        Return Success
    End Function

    ''' <summary>
    ''' Retrieves Flash Groups records in both on and off states and counts records over all boxes.
    ''' </summary>
    ''' <param name="MemCounts">Counts of records in "on" state</param>
    ''' <param name="NonCounts">Counts of records in "off" state</param>
    ''' <returns>True if success, False if error</returns>
    Public Function FlashGroups_GetCounts(ByRef MemCounts As Dictionary(Of String, Integer),
                                          ByRef NonCounts As Dictionary(Of String, Integer)) As Boolean
        Dim Success As Boolean

        Try
            'Initialize
            Success = True

            MemCounts = New Dictionary(Of String, Integer)
            NonCounts = New Dictionary(Of String, Integer)

            'Set up query for desired records
            Dim Query As String = "SELECT GroupID, FlashState, " &
                "COUNT(*) AS NumRecs" &
                " FROM FLASHGROUPS" &
                " GROUP BY GroupID, FlashState" &
                " ORDER BY GroupID, FlashState"

            'Loop through all groups/states
            Using dt As DataTable = FillDataTable("FLASHGROUPS", Query)
                For Each dr As DataRow In dt.Rows
                    'Retrieve this record's settings
                    Dim GroupID As String = CStr(dr.Item("GroupID"))
                    Dim FlashState As Boolean = CBool(dr.Item("FlashState"))
                    Dim NumRecs As Integer = CInt(dr.Item("NumRecs"))

                    'Add entry to lists
                    If NumRecs > 0 Then
                        ' GROUP BY gives one row per group and state, so each dictionary holds a
                        ' group at most once. The counts cover default and box-specific rows
                        ' together. A group with no rows in a state has no key, and callers must
                        ' treat a missing key as zero.
                        If FlashState Then
                            If Not MemCounts.ContainsKey(GroupID) Then _
                                MemCounts.Add(GroupID, NumRecs)
                        Else
                            If Not NonCounts.ContainsKey(GroupID) Then _
                                NonCounts.Add(GroupID, NumRecs)
                        End If
                    End If
                Next
            End Using

        Catch ex As Exception
            'Show error and abort
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        'Return results
        Return Success
    End Function

    ''' <summary>
    ''' Retrieve a list of flash groups that are present in the GROUPS table, but not in the FLASHGROUPS table,
    ''' for the default device.
    ''' </summary>
    ''' <param name="GroupsToCheck">HashSet of group ids to check (if present).  Otherwise, check all groups.</param>
    ''' <param name="Recs">Database records</param>
    ''' <returns>True for success</returns>
    Public Function FlashGroups_GetMissing(ByVal GroupsToCheck As HashSet(Of String), ByRef Recs As List(Of dbFlashGroup)) As Boolean
        ' Only groups defined for the all-zero MAC are considered, and only when no default
        ' FLASHGROUPS row exists for them yet.
        Dim Success As Boolean

        Try
            'Initialize
            Success = True
            Recs = New List(Of dbFlashGroup)

            'Set up query for desired missing entries
            Dim Query As String = "SELECT G.GROUPID FROM GROUPS AS G " &
                "WHERE " &
                "(G.MacNum='00-00-00-00-00-00') AND " &
                "(NOT EXISTS (SELECT * FROM FLASHGROUPS AS F WHERE (F.MacNum='00-00-00-00-00-00') AND (F.GroupID=G.GroupID))) " &
                "ORDER BY G.GroupID"

            'Loop through all records
            Using dt As DataTable = FillDataTable("GROUPS", Query)
                ' Blank GroupIDs are skipped. A Nothing or empty GroupsToCheck means every default
                ' group is returned.
                For Each dr As DataRow In dt.Rows
                    Dim AddRec As Boolean

                    AddRec = True
                    Dim GroupID As String = CStr(dr.Item("GroupID"))
                    If Not String.IsNullOrWhiteSpace(GroupID) Then
                        If (GroupsToCheck IsNot Nothing) AndAlso (GroupsToCheck.Count > 0) Then
                            If Not GroupsToCheck.Contains(GroupID) Then AddRec = False
                        End If
                        If AddRec Then
                            'Create default record with flash state off
                            Dim newRec As New dbFlashGroup
                            newRec.MacNum = "00-00-00-00-00-00"
                            newRec.GroupID = GroupID
                            newRec.FlashState = False
                            Recs.Add(newRec)
                        End If
                    End If
                Next
            End Using

        Catch ex As Exception
            'Show error and abort
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        'Return results
        Return Success
    End Function

    ''' <summary>
    ''' Perform any needed inserts or updates to FLASHGROUPS records, reversing any shifted entries to the
    ''' new state.  Also sets UpdateRequired flags for unshifted entries.
    ''' Performed after particular changes to GROUPS table and also when active groups are first calculated
    ''' upon startup.
    ''' </summary>
    ''' <param name="Recs">Records to set</param>
    ''' <param name="AnyChanged">Returns True if any records were added or changed</param>
    ''' <returns>True if successful, False if not.</returns>
    ''' <remarks>
    ''' To synchronize between baseset and databases:
    '''  For items not present in db, insert into db.
    '''  For items present in db, update db with baseset settings, capturing prior state.
    '''  For items present in baseset, set db to match new state.
    ''' </remarks>
    Public Function FlashGroups_SetGroups(ByVal Recs As List(Of dbFlashGroup), ByRef AnyChanged As Boolean) As Boolean
        ' Reconciles the requested default states against FLASHGROUPS. It rewrites default rows,
        ' removes box-specific rows for the affected groups, and sets UpdateRequired on boxes
        ' whose effective state changes.
        Dim Success As Boolean
        Dim Query As String, DefMac As String, GroupID As String, FlashState As Boolean
        Dim ConflictFound As Boolean
        Dim BoxMac As String, NewState As Boolean
        Dim FoundDefFlashGroup As Boolean, AddChangedBoxes As Boolean
        Dim ExistBoxes As List(Of String) = Nothing, DoneBoxes As HashSet(Of String) = Nothing, AddBoxes As HashSet(Of String) = Nothing

        Try
            'Initialize
            Success = True
            AnyChanged = False
            AddChangedBoxes = False

            ' With nothing to apply, this is a success with AnyChanged left False.
            If (Recs Is Nothing) OrElse (Recs.Count = 0) Then Return True

            ExistBoxes = New List(Of String)
            DoneBoxes = New HashSet(Of String)
            AddBoxes = New HashSet(Of String)

            ' If either condition string comes back empty, the method fails before reading or
            ' writing anything.
            Dim FlashersKey As String = DevConds_Build(New DevConditionParams("B", DevConditionTypes.FlashGroups))
            Dim NotUpdKey As String = StateConds_Build("B", StateConditionTypes.AllStatesButNotInitialized)

            If Success Then
                If (Len(FlashersKey) = 0) Or (Len(NotUpdKey) = 0) Then
                    Success = False
                Else
                    'Determine which selected boxes are not yet set for update and which have flashers
                    Query = "SELECT B.MacNum, B.UpdateRequired FROM BOXES AS B WHERE " &
                        "(B.Flashers > 0) AND " &
                        BoolCond("B.UpdateRequired", False) & " AND " &
                        NotUpdKey & " AND " &
                        FlashersKey & " AND " &
                        "(EXISTS (SELECT F.UseGroups FROM FLASHERS AS F WHERE " &
                        "(F.MacNum=B.MacNum) AND " & BoolCond("F.UseGroups", True) & ")) " &
                        "ORDER BY B.MacNum"
                    Using dt As DataTable = FillDataTable("BOXES", Query)
                        For Each dr As DataRow In dt.Rows
                            BoxMac = CStr(dr.Item("MacNum"))
                            ExistBoxes.Add(BoxMac)
                        Next
                    End Using
                End If
            End If

            If Success Then
                'Load default flash group records
                Query = "SELECT * FROM FLASHGROUPS ORDER BY GroupID, MacNum"
                Using dt As New DataTable("FLASHGROUPS")
                    Using da As DbDataAdapter = GetDbDataAdapter(Query)
                        ' FillSchema loads the key columns. The command builder needs them to
                        ' build the update and delete commands used below.
                        da.FillSchema(dt, SchemaType.Source)
                        da.Fill(dt)

                        'Update/insert baseset value based on db entry, keeping track of irregularities
                        For Each rec As dbFlashGroup In Recs
                            FoundDefFlashGroup = False
                            ConflictFound = False
                            ' DoneBoxes is rebuilt for each group, while AddBoxes grows across all
                            ' groups in Recs.
                            DoneBoxes.Clear()
                            GroupID = rec.GroupID
                            NewState = rec.FlashState
                            ' Single quotes are doubled because the GroupID is embedded in a
                            ' DataTable filter expression.
                            Query = "GroupID='" & Replace(GroupID, "'", "''") & "'"
                            ' DataTable.Select returns only current rows, so rows deleted for an
                            ' earlier entry of Recs are not seen again if a GroupID repeats.
                            Dim rows() As DataRow = dt.Select(Query)
                            If rows.Length > 0 Then
                                For Each dr As DataRow In rows
                                    'Get MAC and flash state
                                    DefMac = CStr(dr.Item("MacNum"))
                                    FlashState = CBool(dr.Item("FlashState"))

                                    'Record if default record was found.
                                    ' If it is found, update values if needed
                                    If DefMac = "00-00-00-00-00-00" Then
                                        FoundDefFlashGroup = True
                                        If FlashState <> NewState Then
                                            'If state changed at default, make sure this this flash group is set to
                                            ' update required state and others require update
                                            dr.Item("FlashState") = NewState
                                            ConflictFound = True
                                            AddChangedBoxes = True
                                        End If
                                    Else
                                        'Here if a custom record was found.  Remove it
                                        dr.Delete()
                                        AddChangedBoxes = True
                                        If FlashState = NewState Then
                                            DoneBoxes.Add(DefMac)
                                        Else
                                            AddBoxes.Add(DefMac)
                                        End If
                                    End If
                                Next
                            End If

                            'If desired case not present in table, add record here to update it
                            If Not FoundDefFlashGroup Then
                                Dim dr As DataRow = dt.NewRow
                                dr.Item("MacNum") = "00-00-00-00-00-00"
                                dr.Item("GroupID") = GroupID
                                dr.Item("FlashState") = NewState
                                dt.Rows.Add(dr)
                                AddChangedBoxes = True
                                ' A missing default row counts as off, the same state
                                ' FlashGroups_GetMissing gives new rows. Inserting it therefore
                                ' changes the effective state only when the new state is on.
                                If NewState Then
                                    ConflictFound = True
                                End If
                            End If

                            'When the default state changed, flag existing boxes without a matching custom
                            'entry for the given FlashGroup for update and remove them from the exist list
                            If ConflictFound And (ExistBoxes.Count > 0) Then
                                ' The loop walks backwards because RemoveAt shifts later items
                                ' down. A box is flagged at most once. Once flagged it leaves
                                ' ExistBoxes, so later groups in Recs skip it. Boxes found in
                                ' DoneBoxes stay in the list and can still be flagged by a later
                                ' group.
                                For i As Integer = ExistBoxes.Count - 1 To 0 Step -1
                                    BoxMac = ExistBoxes.Item(i)
                                    If AddBoxes.Contains(BoxMac) Then
                                        'If the box is already in the update required list, just remove it
                                        'from the exist list
                                        ExistBoxes.RemoveAt(i)
                                    ElseIf Not DoneBoxes.Contains(BoxMac) Then
                                        'If the box has no matching custom entry for the given FlashGroup, add the
                                        'box to the update required list and remove from the exist list
                                        AddBoxes.Add(BoxMac)
                                        ExistBoxes.RemoveAt(i)
                                    End If
                                Next
                            End If
                        Next

                        'Update database
                        If AddChangedBoxes Then
                            Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                                da.DeleteCommand = cb.GetDeleteCommand
                                da.InsertCommand = cb.GetInsertCommand
                                da.UpdateCommand = cb.GetUpdateCommand
                                PerformUpdate(da, dt)
                                AnyChanged = True
                            End Using

                            'Set update flags for irregular boxes
                            If AddBoxes.Count > 0 Then Boxes_SetUpdateRequired(True, AddBoxes)
                        End If
                    End Using
                End Using
            End If

        Catch ex As Exception
            'Show error and abort
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        'Return result
        Return Success
    End Function
    ''' <summary>
    ''' Validate FLASHGROUPS table.  If any use groups, make sure all current default entries
    ''' are present.  If none use groups, make sure the table is empty, assuming all is inactive.
    ''' </summary>
    ''' <param name="AllowAdd">True to allow adding a record</param>
    ''' <param name="AllowRemove">True to allow removing a record</param>
    ''' <returns>True for success</returns>
    Public Function FlashGroups_Validate(ByVal AllowAdd As Boolean, ByVal AllowRemove As Boolean) As Boolean
        Try
            'Assume we are validating the default list of groups
            Return FlashGroups_Validate(AllowAdd, AllowRemove, Nothing)
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Validate FLASHGROUPS table.  If any use groups, make sure all current default entries
    ''' are present.  If none use groups, make sure the table is empty, assuming all is inactive.
    ''' </summary>
    ''' <param name="AllowAdd">True to allow adding a record</param>
    ''' <param name="AllowRemove">True to allow removing a record</param>
    ''' <param name="GroupsToCheck">Optional HashSet of group IDs to check if present (assume all if not present)</param>
    ''' <returns>True for success</returns>
    Public Function FlashGroups_Validate(ByVal AllowAdd As Boolean, ByVal AllowRemove As Boolean, ByVal GroupsToCheck As HashSet(Of String)) As Boolean
        Dim Query As String

        Try
            'Initialize
            FlashGroups_Validate = True

            ' Default rows are only added while some flashers use groups. The table is only
            ' emptied when none do and no box is active.
            If Flashers_AnyUseGroups(True) Then
                'Here if we should ensure default flash group settings
                If AllowAdd Then
                    'Add any missing records
                    Dim DefFlashGroups As List(Of dbFlashGroup) = Nothing
                    ' If the lookup fails, the method returns False and nothing is added.
                    If Not FlashGroups_GetMissing(GroupsToCheck, DefFlashGroups) Then
                        FlashGroups_Validate = False
                    ElseIf (DefFlashGroups IsNot Nothing) AndAlso (DefFlashGroups.Count > 0) Then

                        'Add the missing default flash group records for all boxes
                        If Not FlashGroups_AddForMac("00-00-00-00-00-00", False, DefFlashGroups) Then
                            FlashGroups_Validate = False
                        End If
                    End If
                End If
            Else
                'Here if FLASHGROUP table contents is not needed
                If AllowRemove Then
                    'Remove if table content is not needed and none of the boxes are currently active
                    If Not FlashGroups_AnyActive() Then
                        'Delete all contents of table if not needed
                        Query = "DELETE FROM FLASHGROUPS"
                        ' The row count is ignored; emptying an already empty table is not an
                        ' error.
                        PerformCommand(Query)
                    End If
                End If
            End If

        Catch ex As Exception
            'Show error and abort
            FlashGroups_Validate = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Add flash group DTMF command data for multiple boxes/channels.
    ''' </summary>
    ''' <param name="DTMFRecs">Data to add</param>
    ''' <returns>True if success, false if error</returns>
    Public Function GroupDTMF_Add(ByVal DTMFRecs As List(Of dbGroupDTMF)) As Boolean
        Dim Query As String
        Dim Success As Boolean
        Dim dr As DataRow

        Try
            'Initialize
            Success = False
            ' Nothing or an empty list counts as success with nothing written.
            If DTMFRecs Is Nothing Then Return True
            If DTMFRecs.Count = 0 Then Return True

            'Add new records
            Query = "SELECT * FROM GROUPDTMF WHERE 1=2"
            Using dt As New DataTable("GROUPDTMF")
                Using da As DbDataAdapter = GetDbDataAdapter(Query)
                    da.FillSchema(dt, SchemaType.Source)
                    da.Fill(dt)

                    'Add an entry for each record
                    For Each GroupRec As dbGroupDTMF In DTMFRecs
                        dr = dt.NewRow
                        dr.Item("MacNum") = GroupRec.MacNum
                        dr.Item("Channel") = GroupRec.Channel
                        dr.Item("GroupID") = GroupRec.GroupID
                        dr.Item("AutoDTMF") = GroupRec.AutoDTMF
                        dr.Item("AutoSIP") = GroupRec.AutoSIP
                        dt.Rows.Add(dr)
                    Next

                    Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                        da.InsertCommand = cb.GetInsertCommand
                        PerformUpdate(da, dt)
                        ' Success is set only after PerformUpdate returns, so any failure while
                        ' adding rows returns False.
                        Success = True
                    End Using
                End Using
            End Using

        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)
        End Try

        'Return results
        Return Success
    End Function

    ''' <summary>
    ''' Clear AutoDTMF values of GROUPDTMF entries for one box.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="RecsChanged">Returns True if any records were changed.</param>
    ''' <returns>True for success</returns>
    Public Function GroupDTMF_ClearAutoDTMF(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Query As String

        Try
            'Initialize
            RecsChanged = False

            'Clear auto DTMF commands
            Query = "UPDATE GROUPDTMF SET AutoDTMF='' WHERE (MacNum='" & FixString(MacNum) & "') AND (AutoDTMF <> '')"
            Dim RecordsChanged As Integer = PerformCommand(Query)
            If RecordsChanged > 0 Then RecsChanged = True

            'Return results
            Return True
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clear AutoSIP values of GROUPDTMF entries for one box.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="RecsChanged">Returns True if any records were changed.</param>
    ''' <returns>True for success</returns>
    Public Function GroupDTMF_ClearAutoSIP(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Query As String

        Try
            'Initialize
            RecsChanged = False

            'Clear auto SIP commands
            Query = "UPDATE GROUPDTMF SET AutoSIP='' WHERE (MacNum='" & FixString(MacNum) & "') AND (AutoSIP <> '')"
            Dim RecordsChanged As Integer = PerformCommand(Query)
            If RecordsChanged > 0 Then RecsChanged = True

            'Return results
            Return True
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delete GROUPDTMF entries for one box.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="RecsChanged">Returns True if any records were deleted.</param>
    ''' <returns>True for success</returns>
    Public Function GroupDTMF_DeleteBox(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Query As String

        Try
            'Initialize
            RecsChanged = False

            'Delete group DTMF commands
            Query = "DELETE FROM GROUPDTMF WHERE " &
                "(MacNum='" & FixString(MacNum) & "')"
            ' The method returns True even when the box has no rows.
            Dim RecordsChanged As Integer = PerformCommand(Query)
            If RecordsChanged > 0 Then RecsChanged = True

            'Return results
            Return True
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delete GROUPDTMF entries for one box if both its AutoDtmf and AutoSip values are zero length
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="RecsChanged">Returns True if any records were deleted.</param>
    ''' <returns>True for success</returns>
    Public Function GroupDTMF_DeleteBoxEmpty(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Query As String

        Try
            'Initialize
            RecsChanged = False

            'Delete group DTMF commands
            Query = "DELETE FROM GROUPDTMF WHERE " &
                "(MacNum='" & FixString(MacNum) & "') AND " &
                "(AutoDTMF='') AND (AutoSIP='')"
            Dim RecordsChanged As Integer = PerformCommand(Query)
            If RecordsChanged > 0 Then RecsChanged = True

            'Return results
            Return True
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delete GROUPDTMF entries for one box for one group.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="GroupID">Target group ID</param>
    ''' <param name="RecsChanged">Returns True if any records were deleted.</param>
    ''' <returns>True for success</returns>
    Public Function GroupDTMF_DeleteBoxGroup(ByVal MacNum As String, ByVal GroupID As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Query As String

        Try
            'Initialize
            RecsChanged = False

            'Delete group DTMF commands
            Query = "DELETE FROM GROUPDTMF WHERE " &
                "(MacNum='" & FixString(MacNum) & "') AND " &
                "(GroupID='" & FixString(GroupID) & "')"
            Dim RecordsChanged As Integer = PerformCommand(Query)
            If RecordsChanged > 0 Then RecsChanged = True

            'Return results
            Return True
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Here on error
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get the GROUPDTMF record(s) specified.
    ''' </summary>
    ''' <param name="DTMFRecs">DTMF records</param>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <returns>True for success</returns>
    Public Function GroupDTMF_GetByBox(ByRef DTMFRecs As List(Of dbGroupDTMF), ByVal MacNum As String) As Boolean
        Dim Success As Boolean
        ' Success stays False until every row is read. A failed conversion of any column empties
        ' the list through the Finally block.
        Try
            'Initialize
            DTMFRecs = New List(Of dbGroupDTMF)

            'Retrieve all records for given box
            Dim Query As String = "SELECT * FROM GROUPDTMF WHERE " &
                "(MacNum='" & FixString(MacNum) & "') " &
                "ORDER BY Channel, GroupID"
            Using dt As DataTable = FillDataTable("GROUPDTMF", Query)
                For Each dr As DataRow In dt.Rows
                    'Get values to add
                    Dim GroupRec As New dbGroupDTMF
                    GroupRec.MacNum = CStr(dr.Item("MacNum"))
                    GroupRec.Channel = CInt(dr.Item("Channel"))
                    GroupRec.GroupID = CStr(dr.Item("GroupID"))
                    GroupRec.AutoDTMF = CStr(dr.Item("AutoDTMF"))
                    GroupRec.AutoSIP = CStr(dr.Item("AutoSIP"))
                    DTMFRecs.Add(GroupRec)
                Next
                Success = True
            End Using
            Return Success
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Return results
            Return Success
        Finally
            'Make sure no data
            If Not Success Then
                DTMFRecs.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Get the GROUPDTMF record(s) specified.
    ''' </summary>
    ''' <param name="DTMFRecs">DTMF records</param>
    ''' <param name="MacNum">Box MAC address</param>
    ''' <param name="Channel">Selected channel</param>
    ''' <returns>True for success</returns>
    Public Function GroupDTMF_GetByChannel(ByRef DTMFRecs As List(Of dbGroupDTMF), ByVal MacNum As String, ByVal Channel As Integer) As Boolean
        ' The rules match GroupDTMF_GetByBox: the list is either complete or empty.
        Dim Success As Boolean
        Try
            'Initialize
            DTMFRecs = New List(Of dbGroupDTMF)

            'Retrieve all records for given box/channel
            Dim Query As String = "SELECT * FROM GROUPDTMF WHERE " &
                "(MacNum='" & FixString(MacNum) & "') AND " &
                "(Channel=" & Channel & ") " &
                "ORDER BY GroupID"
            Using dt As DataTable = FillDataTable("GROUPDTMF", Query)
                For Each dr As DataRow In dt.Rows
                    'Get values to add
                    Dim GroupRec As New dbGroupDTMF
                    GroupRec.MacNum = CStr(dr.Item("MacNum"))
                    GroupRec.Channel = CInt(dr.Item("Channel"))
                    GroupRec.GroupID = CStr(dr.Item("GroupID"))
                    GroupRec.AutoDTMF = CStr(dr.Item("AutoDTMF"))
                    GroupRec.AutoSIP = CStr(dr.Item("AutoSIP"))
                    DTMFRecs.Add(GroupRec)
                Next
                Success = True
            End Using
            Return Success
        Catch ex As Exception
            'Show error and abort
            Trace.WriteLine(ex.ToString)

            'Return results
            Return Success
        Finally
            'Make sure no data
            If Not Success Then
                DTMFRecs.Clear()
            End If
        End Try
    End Function

End Class
