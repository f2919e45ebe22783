' Reads the GROUPS table and reshapes its rows into group records, name maps, scope maps, counts
' and code-conflict lists. Each row pairs a GroupID with a MacNum and carries a name, priority,
' multicast address and port, and scope ID. Several methods merge the rows holding the fixed
' MacNum "00-00-00-00-00-00" with the rows of one given MacNum, letting the given MacNum's row
' win. Queries are built as strings with FixString around caller values and run through the
' inherited GetDbDataAdapter, FillDataTable or ExecuteIntQuery. List and dictionary results come
' back through ByRef parameters, which are replaced with new instances on entry; the Boolean
' methods log any exception with Trace and return False, and most also clear the output first.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Builds one dbGroup per distinct GroupID, taking each attribute only when the group's rows
    ''' agree on it. The distinct IDs and up to four lookup tables are loaded into one DataSet:
    ''' names always, the rest only when the matching Include flag is set. Each ID is then filtered
    ''' against those tables with DataTable.Select. Returns True with an empty list when GROUPS has
    ''' no rows; on any exception it logs, clears the list and returns False.
    ''' </summary>
    Public Function Groups_GetAllAvail(ByRef GroupRecs As List(Of dbGroup), ByVal IncludePriority As Boolean, ByVal IncludeMulticast As Boolean, ByVal IncludeScopeID As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim DataSet As DataSet
        Dim Query As String
        ' These name tables inside the local DataSet only; every query still reads the GROUPS
        ' database table.
        Dim GroupTable As String = "GROUPS"
        Dim NameTable As String = "GROUPNAMES"
        Dim PrioTable As String = "GROUPPRTY"
        Dim AddrTable As String = "GROUPADDR"
        Dim ScopeTable As String = "GROUPSCOPE"

        Dim RecCount As Integer
        Dim Row As DataRow
        Dim GroupID As String
        Dim GrpName As String
        Dim GrpPrio As Integer
        Dim McastAddr As String = ""
        Dim McastPort As Integer = 0
        Dim ScopeID As Integer
        Dim DataRows() As DataRow
        Dim RowRecs As dbGroup

        Try
            RetVal = True
            GroupRecs = New List(Of dbGroup)

            DataSet = New DataSet

            Try
                ' Find all GroupID values...
                Query = "SELECT DISTINCT GroupID FROM GROUPS ORDER BY GroupID"
                Using Adapter As DbDataAdapter = GetDbDataAdapter(Query)
                    ' FillSchema creates the DataSet table with the source's column definitions
                    ' before Fill loads the rows into it.
                    Adapter.FillSchema(DataSet, SchemaType.Source, GroupTable)
                    Adapter.Fill(DataSet, GroupTable)
                End Using

                RecCount = DataSet.Tables(GroupTable).Rows.Count

                ' With no groups, none of the lookup tables are loaded and the build loop is
                ' skipped.
                If RecCount > 0 Then
                    'Get the Name records for these groups...
                    Query = "SELECT DISTINCT GroupID, GroupName FROM GROUPS WHERE (GroupName <> '') ORDER BY GroupID, GroupName"
                    Using Adapter As DbDataAdapter = GetDbDataAdapter(Query)
                        Adapter.FillSchema(DataSet, SchemaType.Source, NameTable)
                        Adapter.Fill(DataSet, NameTable)
                    End Using

                    ' The priority, multicast and scope tables exist in the DataSet only when
                    ' their flags are set, so every later read of them is guarded by the same
                    ' flag.
                    If IncludePriority = True Then
                        'Get the list of priorities...
                        Query = "SELECT DISTINCT GroupID, Priority FROM GROUPS ORDER BY GroupID, Priority DESC"
                        ' Priority is sorted descending, so the first row for a group holds its
                        ' largest value; the loop takes that row even when the group's rows
                        ' disagree.
                        Using Adapter As DbDataAdapter = GetDbDataAdapter(Query)
                            Adapter.FillSchema(DataSet, SchemaType.Source, PrioTable)
                            Adapter.Fill(DataSet, PrioTable)
                        End Using
                    End If

                    If IncludeMulticast = True Then
                        ' Get the list of Multicast Addresses and Ports...
                        Query = "SELECT DISTINCT GroupID, MulticastAddr, MulticastPort FROM GROUPS " +
                                  "WHERE (MulticastAddr <> '') AND (MulticastPort > 0) " +
                                  "ORDER BY GroupID, MulticastAddr, MulticastPort"
                        Using Adapter As DbDataAdapter = GetDbDataAdapter(Query)
                            Adapter.FillSchema(DataSet, SchemaType.Source, AddrTable)
                            Adapter.Fill(DataSet, AddrTable)
                        End Using
                    End If

                    If IncludeScopeID = True Then
                        ' Get the list of ScopeID records...
                        Query = "SELECT DISTINCT GroupID, ScopeID FROM GROUPS WHERE (ScopeID > 0) ORDER BY GroupID, ScopeID"
                        Using Adapter As DbDataAdapter = GetDbDataAdapter(Query)
                            Adapter.FillSchema(DataSet, SchemaType.Source, ScopeTable)
                            Adapter.Fill(DataSet, ScopeTable)
                        End Using
                    End If

                    ' Now, build our export records...
                    For Each Row In DataSet.Tables(GroupTable).Rows
                        ' Reset our Seed values...
                        GrpName = ""
                        ' These values are kept when a lookup is skipped by its flag, finds no
                        ' row, or is ambiguous: empty name, priority 10, no multicast address,
                        ' port 0 and scope 0.
                        GrpPrio = 10            ' DEFAULT GROUP PRIORITY = 10
                        McastAddr = ""
                        McastPort = 0
                        ScopeID = 0

                        ' The filter built next is passed to DataTable.Select on every lookup
                        ' table, as all four carry a GroupID column.
                        GroupID = CStr(Row.Item("GroupID"))

                        ' Build the filter for this group...
                        Query = "GroupID='" & GroupID & "'"

                        ' Get the Name value...
                        If DataSet.Tables(NameTable).Rows.Count > 0 Then
                            DataRows = Nothing
                            DataRows = DataSet.Tables(NameTable).Select(Query)
                            If Not DataRows Is Nothing Then
                                ' A name is used only when the group has exactly one distinct
                                ' non-empty name; with two, for example "Lobby" and "Hall",
                                ' GrpName stays empty.
                                If DataRows.Length = 1 Then
                                    GrpName = CStr(DataRows(0).Item("GroupName"))
                                End If
                            End If
                        End If

                        If IncludePriority = True Then
                            If DataSet.Tables(PrioTable).Rows.Count > 0 Then
                                DataRows = Nothing
                                DataRows = DataSet.Tables(PrioTable).Select(Query)
                                If Not DataRows Is Nothing Then
                                    If DataRows.Length > 0 Then
                                        ' The first row of the descending list wins: a group whose
                                        ' rows hold priorities 3 and 7 gets 7.
                                        GrpPrio = CInt(DataRows(0).Item("Priority"))
                                    End If
                                End If
                            End If
                        End If

                        If IncludeMulticast = True Then
                            If DataSet.Tables(AddrTable).Rows.Count > 0 Then
                                DataRows = Nothing
                                DataRows = DataSet.Tables(AddrTable).Select(Query)
                                If Not DataRows Is Nothing Then
                                    ' The multicast query already dropped empty addresses and zero
                                    ' ports, so exactly one remaining address/port pair is
                                    ' required; two different pairs leave the defaults.
                                    If DataRows.Length = 1 Then
                                        With DataRows(0)
                                            McastAddr = CStr(.Item("MulticastAddr"))
                                            McastPort = CInt(.Item("MulticastPort"))
                                        End With
                                    End If
                                End If
                            End If
                        End If

                        If IncludeScopeID = True Then
                            If DataSet.Tables(ScopeTable).Rows.Count > 0 Then
                                DataRows = Nothing
                                DataRows = DataSet.Tables(ScopeTable).Select(Query)
                                If Not DataRows Is Nothing Then
                                    ' Only a single distinct positive ScopeID is taken; rows with
                                    ' zero were filtered out by the query.
                                    If DataRows.Length = 1 Then
                                        ScopeID = CInt(DataRows(0).Item("ScopeID"))
                                    End If
                                End If
                            End If
                        End If

                        ' Create our record...
                        RowRecs = New dbGroup
                        ' Every record gets the fixed MacNum, since its values are merged across
                        ' all of the group's rows rather than taken from one box's row.
                        RowRecs.MacNum = "00-00-00-00-00-00"
                        RowRecs.GroupID = GroupID
                        RowRecs.GroupName = GrpName
                        RowRecs.Priority = GrpPrio
                        RowRecs.MulticastAddr = McastAddr
                        RowRecs.MulticastPort = McastPort
                        RowRecs.ScopeID = ScopeID
                        GroupRecs.Add(RowRecs)
                    Next
                End If
            Finally
                ' The inner Finally releases the DataSet whether the build finished or threw; the
                ' exception still reaches the outer Catch.
                If Not DataSet Is Nothing Then DataSet.Dispose()
                DataSet = Nothing
            End Try

            Return RetVal

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return RetVal
        Finally
            ' Runs on both the normal return and the Catch path, but only the failure path empties
            ' the list, so False never comes with a partial list.
            If RetVal = False Then GroupRecs.Clear()
        End Try

    End Function

    ''' <summary>
    ''' Returns one record per distinct attribute combination of each group, with combinations from
    ''' fixed-MacNum rows listed before those from other MacNums. DISTINCT applies within each half
    ''' only, and UNION ALL keeps a combination that appears in both halves twice.
    ''' </summary>
    Public Function Groups_GetAllDistinct(ByRef GroupRecs As List(Of dbGroup)) As Boolean
        Dim RetVal As Boolean
        Dim Row As DataRow
        Dim RowRecs As dbGroup

        Try
            GroupRecs = New List(Of dbGroup)

            ' EntryType exists only to order the halves: 1 for fixed-MacNum rows and 2 for the
            ' rest, sorted within each GroupID.
            Dim Query As String = "SELECT DISTINCT GroupID, GroupName, Priority, MulticastAddr, " +
                                    "MulticastPort, ScopeID, 1 AS EntryType FROM GROUPS WHERE " +
                                    "(MacNum='" & FixString("00-00-00-00-00-00") & "') " +
                                    "UNION ALL SELECT DISTINCT GroupID, GroupName, Priority, MulticastAddr, " +
                                    "MulticastPort, ScopeID, 2 AS EntryType FROM GROUPS WHERE " +
                                    "(MacNum <> '" & FixString("00-00-00-00-00-00") & "') " +
                                    "ORDER BY GroupID, EntryType"
            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                For Each Row In DataTbl.Rows
                    RowRecs = New dbGroup

                    ' MacNum is set to the fixed value even for rows from the second half, so the
                    ' record does not keep the source box.
                    RowRecs.MacNum = "00-00-00-00-00-00"
                    RowRecs.GroupID = CStr(Row.Item("GroupID"))
                    RowRecs.GroupName = CStr(Row.Item("GroupName"))
                    RowRecs.Priority = CInt(Row.Item("Priority"))
                    RowRecs.MulticastAddr = CStr(Row.Item("MulticastAddr"))
                    RowRecs.MulticastPort = CInt(Row.Item("MulticastPort"))
                    RowRecs.ScopeID = CInt(Row.Item("ScopeID"))

                    GroupRecs.Add(RowRecs)
                Next

                ' RetVal starts as False by default, so an exception before this line makes the
                ' Finally clear the list and the method return False.
                RetVal = True
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False Then GroupRecs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Maps each GroupID to its name, but only for groups whose rows hold exactly one distinct
    ''' non-empty name. Groups with no name or with conflicting names are left out.
    ''' </summary>
    Public Function Groups_GetAllNames(ByRef NameRecs As Dictionary(Of String, String)) As Boolean
        Dim RetVal As Boolean
        Dim I, Ct As Integer
        Dim Row As DataRow
        Dim AddRecord As Boolean
        Dim Query As String
        Dim CurGrp, NextGrp, CurName As String
        Dim LastGroup As String = ""

        Try
            RetVal = False
            NameRecs = New Dictionary(Of String, String)

            Query = "SELECT DISTINCT GroupID, GroupName FROM GROUPS WHERE (GroupName <> '') ORDER BY GroupID, GroupName"
            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                Ct = DataTbl.Rows.Count
                If Ct > 0 Then
                    For I = 0 To Ct - 1
                        AddRecord = False
                        Row = DataTbl.Rows(I)

                        CurGrp = CStr(Row.Item("GroupID"))
                        CurName = CStr(Row.Item("GroupName"))

                        ' The rows are sorted by GroupID, so a group's rows are adjacent. A row is
                        ' added only when it is its group's first row and the next row belongs to
                        ' another group or there is none. With rows (A,"x"), (A,"y"), (B,"z"), A's
                        ' first row is followed by another A row and is skipped, A's second row is
                        ' not a first row, and B is the last row, so the map holds only B→"z".
                        If CurGrp <> LastGroup Then
                            If I = Ct - 1 Then
                                AddRecord = True
                            Else
                                NextGrp = CStr(DataTbl.Rows(I + 1).Item("GroupID"))
                                If CurGrp <> NextGrp Then AddRecord = True
                            End If
                        End If

                        ' Each group can pass the test at most once, so Dictionary.Add does not
                        ' meet a duplicate key here.
                        If AddRecord = True Then NameRecs.Add(CurGrp, CurName)
                        LastGroup = CurGrp
                    Next
                End If

                RetVal = True
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False Then NameRecs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns one record per group visible to MacNum, preferring that box's own row over the
    ''' fixed-MacNum row. The query returns both kinds of rows, sorted so each group's rows are
    ''' adjacent.
    ''' </summary>
    Public Function Groups_GetByBox(ByVal MacNum As String, ByRef GroupRecs As List(Of dbGroup)) As Boolean
        Dim RetVal As Boolean
        Dim Row As DataRow
        Dim LastRec As dbGroup = Nothing
        Dim RowRecs As dbGroup
        Dim InsertRecord As Boolean
        Dim CurGrp As String
        Dim Query As String

        Try
            GroupRecs = New List(Of dbGroup)

            Query = "SELECT G.* FROM GROUPS AS G " +
                    "WHERE (G.MacNum='00-00-00-00-00-00') OR " +
                    "(G.MacNum='" & FixString(MacNum) & "') ORDER BY G.GroupID, G.MacNum DESC"
            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                For Each Row In DataTbl.Rows
                    InsertRecord = True

                    CurGrp = CStr(Row.Item("GroupID"))
                    ' LastRec is always the last item in the list, so these checks compare the row
                    ' with the record already kept for this group.
                    If LastRec Is Nothing = False Then
                        If CurGrp = LastRec.GroupID Then
                            InsertRecord = False

                            ' A later row of the same group replaces the kept one only when the
                            ' kept record is not MacNum's own row and this row is; other
                            ' duplicates are dropped. For a group with both a fixed-MacNum row and
                            ' a MacNum row, the MacNum row ends up in the list whichever of the
                            ' two sorts first.
                            If LastRec.MacNum <> MacNum Then
                                If Row.Item("MacNum") = MacNum Then
                                    ' The record kept for this group is the list's last element,
                                    ' so removing the last index takes out exactly that record.
                                    GroupRecs.RemoveAt(GroupRecs.Count - 1)
                                    InsertRecord = True
                                End If
                            End If
                        End If
                    End If

                    If InsertRecord = True Then
                        RowRecs = New dbGroup
                        RowRecs.MacNum = CStr(Row.Item("MacNum"))
                        RowRecs.GroupID = CStr(Row.Item("GroupID"))
                        RowRecs.GroupName = CStr(Row.Item("GroupName"))
                        RowRecs.Priority = CInt(Row.Item("Priority"))
                        RowRecs.MulticastAddr = CStr(Row.Item("MulticastAddr"))
                        RowRecs.MulticastPort = CInt(Row.Item("MulticastPort"))
                        RowRecs.ScopeID = CInt(Row.Item("ScopeID"))
                        GroupRecs.Add(RowRecs)
                        ' Only inserted rows update LastRec, so a skipped duplicate never becomes
                        ' the basis for comparison.
                        LastRec = RowRecs
                    End If
                Next

                RetVal = True
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False Then GroupRecs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the same selection rule as the list overload, keyed by GroupID. ContainsKey finds
    ''' the kept record directly, so this version does not depend on a group's rows being adjacent.
    ''' The dictionary holds one entry per group, and MacNum's own row wins over the fixed-MacNum
    ''' row.
    ''' </summary>
    Public Function Groups_GetByBox(ByVal MacNum As String, ByRef GroupRecs As Dictionary(Of String, dbGroup)) As Boolean
        Dim RetVal As Boolean
        Dim Row As DataRow
        Dim RowRecs As dbGroup
        Dim InsertRecord As Boolean
        Dim CurGrp As String
        Dim Query As String

        Try
            GroupRecs = New Dictionary(Of String, dbGroup)

            Query = "SELECT G.* FROM GROUPS AS G " +
                    "WHERE (G.MacNum='00-00-00-00-00-00') OR " +
                    "(G.MacNum='" & FixString(MacNum) & "') ORDER BY G.GroupID, G.MacNum DESC"
            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                For Each Row In DataTbl.Rows
                    InsertRecord = True

                    CurGrp = CStr(Row.Item("GroupID"))
                    If GroupRecs.ContainsKey(CurGrp) = True Then
                        InsertRecord = False

                        If GroupRecs(CurGrp).MacNum <> MacNum Then
                            If Row.Item("MacNum") = MacNum Then
                                ' Remove comes before Add, because Dictionary.Add throws on an
                                ' existing key.
                                GroupRecs.Remove(CurGrp)
                                InsertRecord = True
                            End If
                        End If
                    End If

                    If InsertRecord = True Then
                        RowRecs = New dbGroup
                        RowRecs.MacNum = CStr(Row.Item("MacNum"))
                        RowRecs.GroupID = CStr(Row.Item("GroupID"))
                        RowRecs.GroupName = CStr(Row.Item("GroupName"))
                        RowRecs.Priority = CInt(Row.Item("Priority"))
                        RowRecs.MulticastAddr = CStr(Row.Item("MulticastAddr"))
                        RowRecs.MulticastPort = CInt(Row.Item("MulticastPort"))
                        RowRecs.ScopeID = CInt(Row.Item("ScopeID"))
                        GroupRecs.Add(CurGrp, RowRecs)
                    End If
                Next

                RetVal = True
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False Then GroupRecs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns every GROUPS row for one GroupID, one record per row in MacNum order, with no
    ''' merging.
    ''' </summary>
    Public Function Groups_GetByID(ByRef GroupRecs As List(Of dbGroup), ByVal GroupID As String) As Boolean
        Dim RetVal As Boolean
        Dim Row As DataRow
        Dim RowRecs As dbGroup
        Dim Query As String

        Try
            GroupRecs = New List(Of dbGroup)

            Query = "SELECT * FROM GROUPS WHERE GroupID='" & FixString(GroupID) & "' ORDER BY MacNum"
            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                For Each Row In DataTbl.Rows
                    RowRecs = New dbGroup

                    RowRecs.MacNum = CStr(Row.Item("MacNum"))
                    RowRecs.GroupID = CStr(Row.Item("GroupID"))
                    RowRecs.GroupName = CStr(Row.Item("GroupName"))
                    RowRecs.Priority = CInt(Row.Item("Priority"))
                    RowRecs.MulticastAddr = CStr(Row.Item("MulticastAddr"))
                    RowRecs.MulticastPort = CInt(Row.Item("MulticastPort"))
                    RowRecs.ScopeID = CInt(Row.Item("ScopeID"))

                    GroupRecs.Add(RowRecs)
                Next

                RetVal = True
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If RetVal = False Then GroupRecs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Lists the existing groups whose GroupID clashes with CodeItem.DialCode, each as a
    ''' GroupCacheCode item. A TranslateCode clashes with any group ID that starts with the dial
    ''' code or meets the condition from DialCodes_GetCodeCondition. Other code types clash only
    ''' with an exact match.
    ''' </summary>
    Private Function Groups_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem), ByVal CodeItem As dbCodeItem) As Boolean
        Dim RetVal As Boolean
        Dim Row As DataRow
        Dim Query As String
        Dim NextItem As dbCodeItem
        Dim NextGroup As String

        Try
            RetVal = False

            Conflicts = New List(Of dbCodeItem)
            Conflicts.Clear()

            If CodeItem.CodeType = CodeTypes.TranslateCode Then
                Query = "SELECT DISTINCT GroupID FROM GROUPS " +
                        "WHERE (GroupID LIKE '" & FixString(CodeItem.DialCode) & "%') OR " +
                        DialCodes_GetCodeCondition("GroupID", CodeItem.DialCode)
            Else
                Query = "SELECT DISTINCT GroupID FROM GROUPS " +
                        "WHERE (GroupID='" & FixString(CodeItem.DialCode) & "')"
            End If

            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                For Each Row In DataTbl.Rows
                    NextGroup = CStr(Row.Item("GroupID"))
                    ' And binds tighter than Or, so this reads: any code type other than
                    ' GroupCacheCode, or a GroupCacheCode whose matching group is not its own
                    ' CurrentCode. A group item therefore does not conflict with itself; an item
                    ' with CurrentCode "200" ignores group "200".
                    If CodeItem.CodeType <> CodeTypes.GroupCacheCode _
                            Or CodeItem.CodeType = CodeTypes.GroupCacheCode _
                            And NextGroup <> CodeItem.CurrentCode Then

                        NextItem = New dbCodeItem
                        NextItem.DialCode = NextGroup
                        ' DialCode and CurrentCode are both set to the group ID, describing the
                        ' existing group as a code item.
                        NextItem.CodeType = CodeTypes.GroupCacheCode
                        NextItem.CurrentCode = NextGroup
                        Conflicts.Add(NextItem)
                    End If
                Next

                RetVal = True
            End Using

            Return RetVal

        Catch ex As Exception
            ' There is no Finally here, so Conflicts keeps any items added before the exception
            ' while False is returned.
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Counts distinct GroupIDs in GROUPS; returns 0 if the query throws, since RetVal is set to 0
    ''' first.
    ''' </summary>
    Public Function Groups_GetNumAudio() As Integer
        Dim RetVal As Integer
        Dim Query As String

        Try
            RetVal = 0

            Query = "SELECT COUNT(*) FROM (" + _
                        "SELECT DISTINCT GroupID FROM GROUPS" + _
                    ")"
            RetVal = ExecuteIntQuery(Query)

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Counts distinct groups that have a row for MacNum or for the fixed MacNum, so a group with
    ''' both kinds of row counts once. An empty MacNum returns 0 without running a query.
    ''' </summary>
    Public Function Groups_GetNumAudio(ByVal MacNum As String) As Integer
        Dim RetVal As Integer
        Dim Query As String

        Try
            RetVal = 0

            If Len(MacNum) > 0 Then
                Query = "SELECT COUNT(*) FROM (" + _
                            "SELECT DISTINCT GroupID FROM GROUPS " + _
                            "WHERE (MacNum='" + FixString("00-00-00-00-00-00") + "') " + _
                            "OR (MacNum='" & FixString(MacNum) & "')" + _
                        ")"
                RetVal = ExecuteIntQuery(Query)
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Counts distinct groups where at least one row has a multicast address or a positive port;
    ''' either one is enough. RetVal keeps its default 0 if the query throws.
    ''' </summary>
    Public Function Groups_GetNumWithMulticast() As Integer
        Dim RetVal As Integer
        Dim Query As String

        Try
            Query = "SELECT COUNT(*) FROM (" +
                        "SELECT DISTINCT GroupID FROM GROUPS WHERE " +
                        "(MulticastAddr <> '') OR (MulticastPort > 0)" +
                    ")"
            RetVal = ExecuteIntQuery(Query)

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Maps each GroupID visible to MacNum to a ScopeID, letting MacNum's own row override the
    ''' fixed-MacNum row. The first row read for a group is added, and a later row replaces it only
    ''' if its MacNum matches. For example, scope 2 on the fixed row and scope 5 on MacNum's row
    ''' yield 5 in either row order.
    ''' </summary>
    Public Function Groups_GetScopeByBox(ByVal MacNum As String, ByRef ScopeVals As Dictionary(Of String, Integer)) As Boolean
        Dim RetVal As Boolean
        Dim Query As String
        Dim NextMac, NextGroup As String
        Dim NextScope As Integer

        Try
            RetVal = True
            ScopeVals = New Dictionary(Of String, Integer)

            Query = "SELECT MacNum, GroupID, ScopeID FROM GROUPS WHERE " +
                    "(MacNum='00-00-00-00-00-00') OR (MacNum='" & FixString(MacNum) & "') " +
                    "ORDER BY GroupID, MacNum DESC"
            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                For Each Row In DataTbl.Rows
                    NextMac = CStr(Row("MacNum"))
                    NextGroup = CStr(Row("GroupID"))
                    NextScope = CInt(Row("ScopeID"))

                    If ScopeVals.ContainsKey(NextGroup) Then
                        If NextMac = MacNum Then ScopeVals(NextGroup) = NextScope
                    Else
                        ScopeVals.Add(NextGroup, NextScope)
                    End If
                Next
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On failure ScopeVals is not cleared and may hold the groups read before the
            ' exception.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Maps each MacNum that has a row for GroupID to its ScopeID; when a MacNum has several rows,
    ''' the first one read is kept.
    ''' </summary>
    Public Function Groups_GetScopeByID(ByVal GroupID As String, ByRef ScopeVals As Dictionary(Of String, Integer)) As Boolean
        Dim RetVal As Boolean
        Dim Query As String
        Dim NextMac As String
        Dim NextScope As Integer

        Try
            RetVal = True
            ScopeVals = New Dictionary(Of String, Integer)

            Query = "SELECT MacNum, ScopeID FROM GROUPS WHERE " +
                    "(GroupID='" & FixString(GroupID) & "') ORDER BY MacNum"
            Using DataTbl As DataTable = FillDataTable("GROUPS", Query)
                For Each Row In DataTbl.Rows
                    NextMac = CStr(Row("MacNum"))
                    NextScope = CInt(Row("ScopeID"))
                    If ScopeVals.ContainsKey(NextMac) = False Then ScopeVals.Add(NextMac, NextScope)
                Next
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True when any row of the group has a multicast address or a positive port. An empty
    ''' GroupID, no such row, or a failed query gives False.
    ''' </summary>
    Public Function Groups_HasAltMulticastAddr(ByVal GroupID As String) As Boolean
        Dim Query As String
        Dim RetVal As Boolean

        Try
            RetVal = False

            If Len(GroupID) > 0 Then
                Query = "SELECT COUNT(*) FROM GROUPS WHERE (GroupID='" & FixString(GroupID) & "') " & _
                        "AND ((MulticastAddr <> '') OR (MulticastPort > 0))"

                If ExecuteIntQuery(Query) > 0 Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function
End Class
