' Maintains the GROUPDTMF and GROUPMEMLIST tables for a partial BaseAccess class, either by
' building SQL text or by editing DataTables through the inherited adapter helpers (FixString,
' PerformCommand, GetDbDataAdapter, PerformUpdate). GROUPMEMLIST rows are addressed by MacNum,
' ItemMac, GroupID and DataIndex and carry a DataMap. The GROUPMEMLIST methods treat a row whose
' MacNum is "00-00-00-00-00-00" as the shared entry and a row with a real box MacNum as that box's
' own entry. The two OnLoad methods reconcile stored rows with desired maps and flag or report
' boxes that need an update. The Delete methods remove rows by box, by item, or by item index.
' Each method catches exceptions and writes them to Trace instead of throwing.
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports System.Data.Common

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Public Methods - GROUPDTMF Table"

    ''' <summary>
    ''' Stores or clears the AutoDTMF/AutoSIP pair for one MacNum, Channel and GroupID. It returns
    ''' False without touching the table when MacNum or GroupID is blank or Channel is negative, and
    ''' also on any exception; otherwise it returns True. AnyChanged is set only when the executed
    ''' command reports affected rows.
    ''' </summary>
    Public Function GroupDTMF_Set(MacNum As String, Channel As Integer, GroupID As String, AutoDTMF As String, AutoSIP As String, ByRef AnyChanged As Boolean) As Boolean

        Dim q As String
        Dim num As Integer
        Dim fmtMac As String
        Dim fmtDTMF As String
        Dim fmtSIP As String

        Try
            GroupDTMF_Set = False
            AnyChanged = False

            ' Example: MacNum "x" with Channel -1 fails this test, so execution falls through to
            ' End Function and the False assigned above is returned.
            If ((Not String.IsNullOrWhiteSpace(MacNum)) And (Channel >= 0) And (Not String.IsNullOrWhiteSpace(GroupID))) Then
                fmtMac = FixString(MacNum)
                ' When both values are blank, no row should exist, so the row is removed instead
                ' of storing two empty strings; deleting a row that is not there still returns
                ' True.
                If (String.IsNullOrWhiteSpace(AutoDTMF) And String.IsNullOrWhiteSpace(AutoSIP)) Then
                    q = "DELETE FROM GROUPDTMF WHERE " +
                        "(MacNum='" + fmtMac + "') AND " +
                        "(Channel=" + Channel.ToString + ") AND " +
                        "(GroupID='" + FixString(GroupID) + "')"
                    If (PerformCommand(q) > 0) Then AnyChanged = True
                    GroupDTMF_Set = True
                    Exit Function
                Else
                    ' Counting first decides between INSERT and UPDATE for the MacNum, Channel and
                    ' GroupID combination.
                    q = "SELECT COUNT(*) FROM GROUPDTMF WHERE " +
                        "(MacNum='" + fmtMac + "') AND " +
                        "(Channel=" + Channel.ToString + ") AND " +
                        "(GroupID='" + FixString(GroupID) + "')"
                    num = ExecuteIntQuery(q)
                    fmtDTMF = FixString(AutoDTMF)
                    fmtSIP = FixString(AutoSIP)
                    If (num = 0) Then
                        q = "INSERT INTO GROUPDTMF ([MacNum], [Channel], [GroupID], [AutoDTMF], [AutoSIP]) VALUES ('" +
                            fmtMac + "', " +
                            Channel.ToString + ", " +
                            "'" + FixString(GroupID) + "', " +
                            "'" + fmtDTMF + "', " +
                            "'" + fmtSIP + "')"
                    Else
                        ' The extra inequality test makes the UPDATE match zero rows when both
                        ' values are already stored, so rewriting identical values leaves
                        ' AnyChanged False.
                        q = "UPDATE GROUPDTMF SET " +
                            "AutoDTMF='" + fmtDTMF + "', " +
                            "AutoSIP='" + fmtSIP + "' " +
                            "WHERE " +
                            "(MacNum='" + fmtMac + "') AND " +
                            "(Channel=" + Channel.ToString + ") AND " +
                            "(GroupID='" + FixString(GroupID) + "') AND " +
                            "((AutoDTMF <> '" + fmtDTMF + "') OR (AutoSIP <> '" + fmtSIP + "'))"
                    End If
                    If (PerformCommand(q) > 0) Then AnyChanged = True
                    GroupDTMF_Set = True
                    Exit Function
                End If
            End If
        Catch ex As Exception
            ' An exception leaves the result False, while AnyChanged keeps whatever it held when
            ' the failure happened.
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

#End Region

#Region "Public Methods - GROUPMEMLIST Table"

    '''''''''''
    ' Called when the Web interface IPPBX DS is preparing to update the 
    ' GROUPMEMLIST table, except for when only the scope of group 999 exists.
    Public Function GroupMemList_AddForBoxOnLoad(ItemMac As String, MemRecs As Dictionary(Of String, dbGroupMember)) As Boolean

        ' Reconciles the GROUPMEMLIST rows of one item (ItemMac) with MemRecs, which is keyed by
        ' GroupID and holds the desired data maps. Stored rows are walked in runs of equal GroupID
        ' and DataIndex: the shared all-zero row is kept and corrected, per-box rows are removed,
        ' and a shared row is added where a run wants a map but has none. Desired maps with no
        ' stored run are added next. The changes are written through two adapters, and boxes whose
        ' view changed are then marked UpdateRequired.
        Dim q As String
        Dim itr As Integer
        Dim lim As Integer
        Dim ok As Boolean
        Dim SWModule As String
        Dim ItemGroupID As String
        Dim ItemMacNum As String
        Dim OldGroupID As String
        Dim DataIndex As Integer
        Dim OldDataIndex As Integer
        Dim OldDataMap As Integer
        Dim DataMap As Integer
        Dim DevType As Integer

        Dim ItemGm As dbGroupMember = Nothing
        ' MacUrAlist lists the candidate boxes: loaded boxes with UpdateRequired false that match
        ' the GroupMemList device condition. Only these boxes can be flagged.
        Dim MacUrAlist As List(Of String) = Nothing
        ' MacsToFix and MacsToLeaveAlone hold the per-box rows seen in the current
        ' GroupID/DataIndex run and are cleared at each run end. BoxList_FixBoxes accumulates
        ' across all runs and is the set that finally gets UpdateRequired.
        Dim MacsToFix As HashSet(Of String) = Nothing
        Dim MacsToLeaveAlone As HashSet(Of String) = Nothing
        Dim SwModulesToChange As HashSet(Of String) = Nothing
        Dim BoxList_FixBoxes As HashSet(Of String) = Nothing
        ' Boxes with HasDefaultGroup set; only these can be flagged for a change in group "999".
        Dim BoxesThatNeedScopeHS As HashSet(Of String) = Nothing
        ' Holds keys of the form GroupID;DataIndex (for example "5;0") for every run already
        ' handled, so the MemRecs pass adds rows only for maps that have no stored run.
        Dim MemList_RowsProcessed As HashSet(Of String) = Nothing
        ' Filled by Groups_GetScopeByBox for ItemMac. A value above zero for a GroupID restricts
        ' flagging for that group to boxes in SwModulesToChange.
        Dim ScopeDict As Dictionary(Of String, Integer) = Nothing
        Dim BoxRow As DataRow
        Dim BoxSwv As Version
        Dim OldRow As DataRow
        Dim NewRow As DataRow
        Dim ErrorInfo As String
        Dim DelRows As Boolean
        Dim AddRows As Boolean
        Dim AllScope As Boolean
        Dim NeedsOB As Boolean
        Dim SawZeros As Boolean
        Dim LoadMac As Boolean
        Dim DefGrp As Boolean

        Try
            ok = True
            LoadMac = False
            DelRows = False
            AddRows = False
            ' Ordering by GroupID, DataIndex and MacNum makes the rows of one group map
            ' contiguous, and the run detection below depends on that.
            q = "SELECT * FROM GROUPMEMLIST WHERE (ItemMac='" + FixString(ItemMac) + "') " +
                "ORDER BY GroupID, DataIndex, MacNum"
            Using dtOldList As New DataTable("OLDLIST")
                Using daOldList As DbDataAdapter = GetDbDataAdapter(q)
                    daOldList.FillSchema(dtOldList, SchemaType.Source)
                    daOldList.Fill(dtOldList)
                    ' With no stored rows and no desired maps there is nothing to reconcile, so
                    ' the call returns True without querying boxes.
                    If (dtOldList.Rows.Count > 0) Then
                        LoadMac = True
                    ElseIf (MemRecs IsNot Nothing) Then
                        If (MemRecs.Count > 0) Then LoadMac = True
                    End If
                    If Not LoadMac Then Return True
                    MacUrAlist = New List(Of String)
                    MacsToFix = New HashSet(Of String)
                    MacsToLeaveAlone = New HashSet(Of String)
                    SwModulesToChange = New HashSet(Of String)
                    BoxList_FixBoxes = New HashSet(Of String)
                    MemList_RowsProcessed = New HashSet(Of String)
                    BoxesThatNeedScopeHS = New HashSet(Of String)

                    '  ***  Build MacUrAlist, which holds the boxes to consider,
                    '  ***  and SwModulesToChange, which holds the boxes
                    '  ***  whose firmware supports scope.
                    '  ***  Note that groups can have differing scope.
                    Try
                        ' ErrorInfo receives the WHERE fragment built for the GroupMemList device
                        ' condition. An empty result leaves MacUrAlist empty, so no box can be
                        ' flagged later.
                        ErrorInfo = DevConds_Build(New DevConditionParams(DevConditionTypes.GroupMemList))
                        If (ErrorInfo.Length > 0) Then
                            q = "SELECT MacNum, DevType, SoftwareMajor, " +
                                "SoftwareMinor, SoftwareBuild, UpdateRequired, HasDefaultGroup FROM BOXES " +
                                "WHERE " + BoolCond("UpdateRequired", False) + " " +
                                "AND (ScanState=" + CInt(ScanStates.StateLoaded) + ") " +
                                "AND " + ErrorInfo
                            Using BoxList As DataTable = FillDataTable("BOXES", q)
                                For Each BoxRow In BoxList.Rows
                                    SWModule = CStr(BoxRow("MacNum"))
                                    DevType = CInt(BoxRow("DevType"))
                                    ' LoadMac is reused here to hold the box's HasDefaultGroup
                                    ' flag; its earlier meaning is no longer needed after the
                                    ' early return.
                                    LoadMac = CBool(BoxRow("HasDefaultGroup"))
                                    BoxSwv = Boxes_BuildSoftVers(BoxRow)
                                    MacUrAlist.Add(SWModule)
                                    If LoadMac Then
                                        BoxesThatNeedScopeHS.Add(SWModule)
                                    End If
                                    ' Collects boxes whose firmware version has the scope feature
                                    ' for their device type; this set matters only for groups
                                    ' whose scope value is above zero.
                                    If DEVINFO(DevType).ScopeDefs.HasFeature(BoxSwv) Then
                                        SwModulesToChange.Add(SWModule)
                                    End If
                                Next
                            End Using
                        End If
                    Catch ex As Exception
                        ' A failure while listing boxes is logged and swallowed, so reconciliation
                        ' still runs with whatever boxes were collected before it.
                        Trace.WriteLine(ex.ToString)
                    End Try

                    If (MacUrAlist.Count > 0) Then
                        ' ScopeDict stays Nothing when no box qualifies, and every lookup below
                        ' checks for that.
                        Groups_GetScopeByBox(ItemMac, ScopeDict)
                    End If

                    '  ***  Assume list is presorted by groupID, Index, and then macNum with Item always first.
                    q = "SELECT * FROM GROUPMEMLIST WHERE 1=2"
                    ' The always-false WHERE clause returns no rows but gives ItemList the
                    ' GROUPMEMLIST schema, and gives the adapter a command builder that can
                    ' produce the INSERT for new shared rows.
                    Using ItemList As New DataTable("NEWLIST")
                        Using daNewList As DbDataAdapter = GetDbDataAdapter(q)
                            daNewList.FillSchema(ItemList, SchemaType.Source)
                            daNewList.Fill(ItemList)

                            If (dtOldList.Rows.Count > 0) Then
                                NeedsOB = False
                                SawZeros = False
                                lim = dtOldList.Rows.Count - 1
                                ' Rows loaded by Fill are Unchanged, so Delete only marks them
                                ' Deleted and they stay in the collection. Indices therefore
                                ' remain stable, and the look-ahead to itr + 1 still reads a live
                                ' row. Each row's values are read before it is deleted.
                                For itr = 0 To lim
                                    DataMap = 0
                                    DefGrp = False
                                    AllScope = False
                                    OldRow = dtOldList.Rows(itr)
                                    ItemMacNum = CStr(OldRow("MacNum"))
                                    OldGroupID = CStr(OldRow("GroupID"))
                                    OldDataIndex = CInt(OldRow("DataIndex"))
                                    OldDataMap = CInt(OldRow("DataMap"))
                                    If (ScopeDict IsNot Nothing AndAlso ScopeDict.ContainsKey(OldGroupID)) Then
                                        If (ScopeDict(OldGroupID) > 0) Then AllScope = True
                                    End If
                                    ' DataMap becomes the desired map for this GroupID and
                                    ' DataIndex. It stays 0 when MemRecs lacks the group, when the
                                    ' index is invalid for it, or when the stored map is zero.
                                    ' DefGrp is true only for a positive desired map.
                                    If (MemRecs IsNot Nothing) Then
                                        If (MemRecs.ContainsKey(OldGroupID)) Then
                                            ItemGm = MemRecs(OldGroupID)
                                            If ItemGm.ValidDataIndex(OldDataIndex) Then
                                                DataMap = ItemGm.GetRawDataMap(OldDataIndex)
                                                If (DataMap > 0) Then DefGrp = True
                                            End If
                                        End If
                                    End If
                                    ' Case 1, map not wanted: every row of the run is deleted, and
                                    ' a nonzero stored map means membership is lost. A shared row
                                    ' only sets SawZeros, while a per-box row puts that box in
                                    ' MacsToFix.
                                    If Not DefGrp Then
                                        OldRow.Delete()
                                        DelRows = True
                                        If (OldDataMap <> 0) Then
                                            If (ItemMacNum = "00-00-00-00-00-00") Then
                                                SawZeros = True
                                            Else
                                                MacsToFix.Add(ItemMacNum)
                                            End If
                                        End If
                                    ElseIf (ItemMacNum = "00-00-00-00-00-00") Then
                                        '  ***  There is a default group, but
                                        '  ***  only the item entry needs to be fixed, if anything.
                                        NeedsOB = True
                                        ' Case 2, map wanted and this is the shared row: the row
                                        ' is kept, and NeedsOB prevents a duplicate shared row at
                                        ' run end. A differing map is edited in place, and DelRows
                                        ' is set because the same adapter update also writes
                                        ' modifications.
                                        If (OldDataMap <> DataMap) Then
                                            OldRow("DataMap") = DataMap
                                            DelRows = True
                                            SawZeros = True
                                        End If
                                    Else
                                        '  ***  There is a default group and this box has its own entry.
                                        OldRow.Delete()
                                        DelRows = True
                                        ' Case 3, a per-box row while a shared map is wanted: the
                                        ' row is removed in favor of the shared row. A box whose
                                        ' own map already equaled the desired one is left alone;
                                        ' any other box must be updated.
                                        If (OldDataMap = DataMap) Then
                                            MacsToLeaveAlone.Add(ItemMacNum)
                                        Else
                                            MacsToFix.Add(ItemMacNum)
                                        End If
                                    End If
                                    '  ***  Now handle adding multiple item rows.
                                    If (itr = lim) Then
                                        ' An empty GroupID with DataIndex -1 stands for the end of
                                        ' the table, so the last row always closes its run.
                                        ItemGroupID = ""
                                        DataIndex = -1
                                    Else
                                        OldRow = dtOldList.Rows(itr + 1)
                                        ItemGroupID = CStr(OldRow("GroupID"))
                                        DataIndex = CInt(OldRow("DataIndex"))
                                    End If
                                    ' A run ends when the next row has a different GroupID or
                                    ' DataIndex. DataMap and DefGrp depend only on those two
                                    ' values, so their values from the last row hold for the whole
                                    ' run.
                                    If (OldGroupID <> ItemGroupID) Or (OldDataIndex <> DataIndex) Then
                                        '  ***  We hit a new group, and the current group membership has been processed.
                                        SWModule = OldGroupID + ";" + OldDataIndex.ToString
                                        MemList_RowsProcessed.Add(SWModule)
                                        ' No shared row was seen in a wanted run, so one is queued
                                        ' in ItemList. Example: only box A's row with map 3 is
                                        ' stored for group "5" index 0, and MemRecs wants 3. A's
                                        ' row is deleted and A is left alone, a shared row with
                                        ' map 3 is added, and SawZeros lets other eligible boxes
                                        ' be flagged.
                                        If (DefGrp And Not NeedsOB) Then
                                            NewRow = ItemList.NewRow
                                            NewRow("MacNum") = "00-00-00-00-00-00"
                                            NewRow("ItemMac") = ItemMac
                                            NewRow("GroupID") = OldGroupID
                                            NewRow("DataIndex") = OldDataIndex
                                            NewRow("DataMap") = DataMap
                                            ItemList.Rows.Add(NewRow)
                                            AddRows = True
                                            SawZeros = True
                                        End If
                                        ' The Count test skips the scan once every candidate box
                                        ' is flagged. Boxes in MacsToFix are always flagged. After
                                        ' a shared-row change, any other box not left alone is
                                        ' flagged if it has a default group or the group is not
                                        ' "999"; when the group's scope is above zero, it must
                                        ' also be in SwModulesToChange.
                                        If ((BoxList_FixBoxes.Count < MacUrAlist.Count) AndAlso
                                            ((SawZeros) Or ((MacsToFix.Count > 0)))) Then
                                            For Each ItemMacNum In MacUrAlist
                                                If Not BoxList_FixBoxes.Contains(ItemMacNum) Then
                                                    If (MacsToFix.Contains(ItemMacNum)) Then
                                                        BoxList_FixBoxes.Add(ItemMacNum)
                                                    ElseIf (SawZeros) AndAlso (Not MacsToLeaveAlone.Contains(ItemMacNum)) AndAlso
                                                        ((BoxesThatNeedScopeHS.Contains(ItemMacNum)) Or (OldGroupID <> "999")) Then
                                                        If (AllScope) Then
                                                            If (SwModulesToChange.Contains(ItemMacNum)) Then
                                                                BoxList_FixBoxes.Add(ItemMacNum)
                                                            End If
                                                        Else
                                                            BoxList_FixBoxes.Add(ItemMacNum)
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' Per-run state is reset here; DataMap, DefGrp and
                                        ' AllScope are instead reset at the top of each iteration.
                                        MacsToFix.Clear()
                                        MacsToLeaveAlone.Clear()
                                        NeedsOB = False
                                        SawZeros = False
                                    End If
                                Next
                            End If

                            '  ***  Now add rows for maps which should be set but aren't, if any exist.
                            '  ***  MemRecs should always contain the complete list of all desired maps.
                            If (MemRecs IsNot Nothing) Then
                                ' Second pass: adds desired maps that had no stored run.
                                If (MemRecs.Count > 0) Then
                                    Dim EMem As Dictionary(Of String, dbGroupMember).Enumerator = MemRecs.GetEnumerator
                                    While EMem.MoveNext
                                        AllScope = False
                                        With EMem.Current
                                            ItemGm = .Value
                                            OldGroupID = ItemGm.GroupID
                                            ' NumDataMaps gives the index range 0 to NumDataMaps -
                                            ' 1; a member with no maps is skipped.
                                            lim = ItemGm.NumDataMaps
                                        End With
                                        If (lim > 0) Then
                                            lim -= 1
                                            For itr = 0 To lim
                                                SWModule = OldGroupID + ";" + itr.ToString
                                                ' Keys handled by the first pass or earlier in this
                                                ' pass are skipped, so each GroupID;DataIndex gets
                                                ' at most one new shared row.
                                                If Not MemList_RowsProcessed.Contains(SWModule) Then
                                                    MemList_RowsProcessed.Add(SWModule)
                                                    DataMap = ItemGm.GetRawDataMap(itr)
                                                    ' Only a positive map creates a row; a zero desired
                                                    ' map with no stored row needs nothing.
                                                    If (DataMap > 0) Then
                                                        '  ***  Possibly need to load a row
                                                        NewRow = ItemList.NewRow
                                                        NewRow("MacNum") = "00-00-00-00-00-00"
                                                        NewRow("ItemMac") = ItemMac
                                                        NewRow("GroupID") = OldGroupID
                                                        NewRow("DataIndex") = itr
                                                        NewRow("DataMap") = DataMap
                                                        ItemList.Rows.Add(NewRow)
                                                        AddRows = True
                                                        ' Flagging follows the run-end rule without the
                                                        ' MacsToFix and MacsToLeaveAlone tests, since no
                                                        ' per-box rows exist for this map. AllScope is reset
                                                        ' per MemRecs entry and, once set, stays set for
                                                        ' that entry's remaining indices.
                                                        If ((BoxList_FixBoxes.Count < MacUrAlist.Count)) Then
                                                            If (ScopeDict IsNot Nothing AndAlso ScopeDict.ContainsKey(OldGroupID)) Then
                                                                If (ScopeDict(OldGroupID) > 0) Then AllScope = True
                                                            End If
                                                            For Each ItemMacNum In MacUrAlist
                                                                If Not BoxList_FixBoxes.Contains(ItemMacNum) Then
                                                                    If (BoxesThatNeedScopeHS.Contains(ItemMacNum)) Or (OldGroupID <> "999") Then
                                                                        If (AllScope) Then
                                                                            If (SwModulesToChange.Contains(ItemMacNum)) Then
                                                                                BoxList_FixBoxes.Add(ItemMacNum)
                                                                            End If
                                                                        Else
                                                                            BoxList_FixBoxes.Add(ItemMacNum)
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End While
                                End If
                            End If

                            '  ***  Now update the database
                            If (DelRows) AndAlso (daOldList IsNot Nothing) Then
                                ' DelRows covers deleted rows and shared rows whose DataMap was
                                ' edited, so both DELETE and UPDATE commands are generated before
                                ' dtOldList is written back.
                                Using cb As DbCommandBuilder = GetDbCommandBuilder(daOldList)
                                    daOldList.DeleteCommand = cb.GetDeleteCommand
                                    daOldList.UpdateCommand = cb.GetUpdateCommand
                                    PerformUpdate(daOldList, dtOldList)
                                End Using
                            End If
                            If (AddRows) AndAlso (daNewList IsNot Nothing) Then
                                ' ItemList holds only Added rows, so an INSERT command is all it
                                ' needs.
                                Using cb As DbCommandBuilder = GetDbCommandBuilder(daNewList)
                                    daNewList.InsertCommand = cb.GetInsertCommand
                                    PerformUpdate(daNewList, ItemList)
                                End Using
                            End If

                            ' Flagging happens only after both table writes; an exception in
                            ' either write skips it and the method returns False.
                            If (BoxList_FixBoxes.Count > 0) Then
                                Boxes_SetUpdateRequired(True, BoxList_FixBoxes)
                            End If
                        End Using
                    End Using
                End Using
            End Using

            ' ok is never cleared in this method, so reaching this line always returns True.
            Return ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '''''''''''
    ' Rebuilds the GROUPMEMLIST entries stored for a box from the passed-in list
    '   and reports whether the box needs an update.
    Public Function GroupMemList_AddOnLoad(MacNum As String, HasScope As Boolean,
                                           ListRecs As List(Of dbGroupMember),
                                           ByRef NeedsUpdate As Boolean) As Boolean

        ' The box's own rows are deleted whenever its default-group flag and scope table can be
        ' read, even if the call later returns False because the loaded-box list cannot be
        ' fetched. NeedsUpdate is raised when the shared rows and ListRecs disagree in a way a
        ' per-box row here does not cover.
        Const ItemsAndAll As String = "00-00-00-00-00-00"

        Dim q As String
        Dim lim As Integer
        Dim ok As Boolean
        Dim SWModule As String
        Dim GroupID As String
        Dim ItemMacNum As String
        Dim RowMac As String
        Dim DataIndex As Integer
        Dim DataMap As Integer
        Dim AddRows As Boolean
        Dim DelRows As Boolean
        Dim ScopeOK As Boolean
        Dim HasDefGroup As Boolean
        ' Values for DataRowCollection.Find over the primary key loaded by FillSchema. The order
        ' (shared MacNum, ItemMac, GroupID, DataIndex) must match that key's column order.
        Dim AddParams(3) As Object
        Dim OldRow As DataRow
        Dim BoxCond As BoxConditions
        Dim ItemGm As dbGroupMember
        Dim BoxList As HashSet(Of String) = Nothing
        ' Collects the keys ItemMac;GroupID;DataIndex seen in ListRecs, used both to detect
        ' duplicates and to check that each relevant shared row is requested.
        Dim MapsNeeded As HashSet(Of String) = Nothing
        Dim ScopeDict As Dictionary(Of String, Integer) = Nothing

        Try
            ok = False
            NeedsUpdate = False
            DelRows = False
            MapsNeeded = New HashSet(Of String)
            ' Both reads must succeed before anything is deleted; if either fails, the method
            ' returns False with NeedsUpdate False.
            If Not Boxes_GetHasDefaultGroup(MacNum, HasDefGroup) Then
                Return ok   ' ***  box might have been deleted
            ElseIf Not Groups_GetScopeByBox(MacNum, ScopeDict) Then
                Return ok
            End If
            ' Because the box's own rows are removed first, any per-box row written below is new,
            ' and dtOldList holds only shared rows plus those additions.
            q = "DELETE FROM GROUPMEMLIST WHERE MacNum='" + FixString(MacNum) + "'"
            PerformCommand(q)
            '  ***  Any previous entries with MacNum have been deleted.
            q = "SELECT * FROM GROUPMEMLIST WHERE MacNum='" + ItemsAndAll + "'"
            Using dtOldList As New DataTable("GROUPMEMLIST")
                Using daOldList As DbDataAdapter = GetDbDataAdapter(q)
                    daOldList.FillSchema(dtOldList, SchemaType.Source)
                    daOldList.Fill(dtOldList)
                    ' A Nothing or empty list skips the add phase and leaves MapsNeeded empty, so
                    ' the check below raises NeedsUpdate if any in-scope shared row exists.
                    If (ListRecs Is Nothing) Then
                        '  ***  Indicates that no scope is set.
                        ok = True
                    ElseIf (ListRecs.Count = 0) Then
                        '  ***  Indicates that no scope is set, but an empty list makes it unambiguous.
                        ok = True
                    Else
                        '  ***  Now add the default group entries
                        BoxCond = New BoxConditions With {
                                .UseScanState = True,
                                .ScanState = ScanStates.StateLoaded
                            }
                        ' BoxList holds the MACs of loaded boxes. If it cannot be fetched, ok
                        ' stays False and the check phase is skipped.
                        If Boxes_GetMacs(BoxList, BoxCond) Then
                            For Each ItemGm In ListRecs
                                ItemMacNum = ItemGm.ItemMac
                                GroupID = ItemGm.GroupID
                                lim = ItemGm.NumDataMaps
                                If (lim > 0) Then
                                    lim -= 1
                                    For DataIndex = 0 To lim
                                        AddRows = False
                                        SWModule = ItemMacNum + ";" + GroupID + ";" + DataIndex.ToString
                                        DataMap = ItemGm.GetRawDataMap(DataIndex)
                                        ' The same ItemMac, GroupID and DataIndex appearing twice
                                        ' in ListRecs is treated as needing an update.
                                        If (MapsNeeded.Contains(SWModule)) Then
                                            NeedsUpdate = True
                                        Else
                                            '  ***  Add members that should be in new group
                                            MapsNeeded.Add(SWModule)
                                            ' A group unknown to the box's scope table also forces
                                            ' an update.
                                            If Not ScopeDict.ContainsKey(GroupID) Then
                                                NeedsUpdate = True
                                            Else
                                                '  ***  A valid entry will be added or fixed.
                                                AddParams(0) = "00-00-00-00-00-00"
                                                AddParams(1) = ItemMacNum
                                                AddParams(2) = GroupID
                                                AddParams(3) = DataIndex
                                                OldRow = dtOldList.Rows.Find(AddParams)
                                                ' When the item is itself a loaded box, a missing
                                                ' shared row raises NeedsUpdate for a positive map
                                                ' instead of adding a per-box row. Otherwise a
                                                ' per-box row under MacNum is added. Example: no
                                                ' shared row, item not a loaded box, map 4 adds the
                                                ' row (MacNum, item, group, index, 4); map 0
                                                ' likewise adds a row holding 0.
                                                If (OldRow Is Nothing) Then
                                                    If (BoxList.Contains(ItemMacNum)) Then
                                                        If (DataMap > 0) Then NeedsUpdate = True
                                                    Else
                                                        '  ***  Box is in default group and must have this entry
                                                        AddRows = True
                                                    End If
                                                ElseIf (CInt(OldRow("DataMap")) <> DataMap) Then
                                                    ' When the shared row holds a different map, the
                                                    ' same split applies; an equal map needs neither a
                                                    ' row nor an update.
                                                    If (BoxList.Contains(ItemMacNum)) Then
                                                        NeedsUpdate = True
                                                    Else
                                                        AddRows = True
                                                    End If
                                                End If
                                                '  ***  If just needed to change some rows, then  NeedsUpdate = True
                                                If (AddRows) Then
                                                    OldRow = dtOldList.NewRow
                                                    OldRow("MacNum") = MacNum
                                                    OldRow("ItemMac") = ItemMacNum
                                                    OldRow("GroupID") = GroupID
                                                    OldRow("DataIndex") = DataIndex
                                                    OldRow("DataMap") = DataMap
                                                    dtOldList.Rows.Add(OldRow)
                                                    ' Here DelRows only records that rows were added, so
                                                    ' the INSERT below runs.
                                                    DelRows = True
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            If (DelRows) Then
                                Using cb As DbCommandBuilder = GetDbCommandBuilder(daOldList)
                                    daOldList.InsertCommand = cb.GetInsertCommand
                                    PerformUpdate(daOldList, dtOldList)
                                End Using
                            End If
                            ' ok becomes True even when NeedsUpdate was raised; the two results
                            ' are independent.
                            ok = True
                        End If
                    End If
                    ' The reverse check runs only when nothing has yet forced an update, and it
                    ' stops at the first shared row that ListRecs does not request.
                    If (ok) And (Not NeedsUpdate) Then
                        '  ***  Now check if the DB matches the passed in SR MEMLIST data.
                        For Each OldRow In dtOldList.Rows
                            ScopeOK = True
                            RowMac = CStr(OldRow("MacNum"))
                            ItemMacNum = CStr(OldRow("ItemMac"))
                            GroupID = CStr(OldRow("GroupID"))
                            DataIndex = CInt(OldRow("DataIndex"))
                            ' Only shared rows are considered, so the per-box rows added above
                            ' never count, and groups missing from the scope table are ignored.
                            If (RowMac = ItemsAndAll) AndAlso
                                (ScopeDict.ContainsKey(GroupID)) Then

                                ' Rows the box cannot see are exempt: groups with nonzero scope
                                ' when HasScope is False, and group "999" when the box has no
                                ' default group. Example: with HasScope False, group "7" with
                                ' scope 1 is skipped even if ListRecs omits it.
                                If (ScopeOK) AndAlso (Not HasScope) AndAlso (ScopeDict(GroupID) <> 0) Then
                                    ScopeOK = False
                                End If
                                If (ScopeOK) AndAlso ((GroupID = "999") And (Not HasDefGroup)) Then
                                    ScopeOK = False
                                End If
                                If (ScopeOK) Then
                                    SWModule = ItemMacNum + ";" + GroupID + ";" + DataIndex.ToString
                                    If Not MapsNeeded.Contains(SWModule) Then
                                        NeedsUpdate = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End Using
            End Using

            Return ok
        Catch ex As Exception
            ' An exception returns whatever ok was at that point, which may already be True after
            ' the add phase.
            Trace.WriteLine(ex.ToString)
            Return ok
        End Try

    End Function

    '''''''''''
    ' Deletes the stored GROUPMEMLIST data for a box,
    '   optionally only for one group.
    Public Function GroupMemList_DeleteFromDevice(MacNum As String, GroupID As String, ByRef RecsChanged As Boolean) As Boolean

        ' Removes only rows whose MacNum column equals MacNum, not rows that merely list it as
        ' ItemMac.
        Dim q As String

        Try
            RecsChanged = False
            q = "DELETE FROM GROUPMEMLIST WHERE (MacNum='" + FixString(MacNum) + "')"
            ' Len returns 0 for Nothing as well as for an empty string, so either value deletes
            ' the box's rows for all groups.
            If (Len(GroupID) > 0) Then
                q += " AND (GroupID='" + FixString(GroupID) + "')"
            End If
            If (PerformCommand(q) > 0) Then RecsChanged = True
            ' Success does not depend on rows being found; RecsChanged reports whether any were
            ' removed.
            GroupMemList_DeleteFromDevice = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes every GROUPMEMLIST row for ItemMac at DataIndex across all boxes and groups, shared
    ''' rows included. It returns True when the command runs, sets RecsChanged only if rows were
    ''' affected, and returns False on an exception.
    ''' </summary>
    Public Function GroupMemList_DeleteItemMaps(ItemMac As String, DataIndex As Integer, ByRef RecsChanged As Boolean) As Boolean

        Dim q As String

        Try
            RecsChanged = False
            q = "DELETE FROM GROUPMEMLIST WHERE " +
                "(ItemMac='" + FixString(ItemMac) + "') AND " +
                "(DataIndex=" + DataIndex.ToString + ")"
            If (PerformCommand(q) > 0) Then RecsChanged = True
            GroupMemList_DeleteItemMaps = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    '''''''''''
    ' Note that HashSet has no 'stable' sort. It returns in HashCode order
    '   when enumerated.
    Public Function GroupMemList_DeleteItems(ItemMac As String, GroupID As String, ByRef ChangedMacs As HashSet(Of String)) As Boolean

        ' Deletes all rows for ItemMac, optionally limited to GroupID, and returns in ChangedMacs
        ' the distinct MacNum values of the removed rows, including the shared value. Rows are
        ' loaded and deleted through the adapter so that their MacNums are known before removal.
        ' With nothing to delete, the result is True and the set is empty.
        Dim q As String
        Dim s As String
        Dim ok As Boolean

        Try
            ok = False
            ' ChangedMacs is always replaced with a new set, so anything the caller passed in is
            ' discarded.
            ChangedMacs = New HashSet(Of String)
            q = "SELECT * FROM GROUPMEMLIST WHERE " +
                "(ItemMac='" + FixString(ItemMac) + "') "
            ' A Nothing or empty GroupID means all groups, since Len returns 0 for both.
            If (Len(GroupID) > 0) Then
                q = q + "AND (GroupID='" + FixString(GroupID) + "') "
            End If
            q += "ORDER BY GroupID, DataIndex, MacNum"
            Using OldTable As New DataTable("GROUPMEMLIST")
                Using daOldList As DbDataAdapter = GetDbDataAdapter(q)
                    daOldList.FillSchema(OldTable, SchemaType.Source)
                    daOldList.Fill(OldTable)
                    If (OldTable.Rows.Count = 0) Then
                        '  ***  Sometimes there are none to delete.
                        ok = True
                    Else
                        For Each row As DataRow In OldTable.Rows
                            s = CStr(row("MacNum"))
                            If Not ChangedMacs.Contains(s) Then
                                ChangedMacs.Add(s)
                            End If
                            ' Delete marks each filled row as Deleted without removing it, so the
                            ' For Each enumeration is not disturbed.
                            row.Delete()
                        Next
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(daOldList)
                            daOldList.DeleteCommand = cb.GetDeleteCommand
                            PerformUpdate(daOldList, OldTable)
                            ok = True
                        End Using
                    End If
                End Using
            End Using

            Return ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return ok
        Finally
            ' On failure, the Finally block empties ChangedMacs, so a False result comes with an
            ' empty set.
            If Not ok Then
                ChangedMacs.Clear()
            End If
        End Try

    End Function

    '''''''''''
    ' Builds the list of group maps for the items on a box, from the rows
    '   stored for all boxes and the rows stored for this box.
    ' ListRecs is empty if we return 'True' and there are no matching rows in GROUPMEMLIST.
    Public Function GroupMemList_GetFullList(MacNum As String, ByRef ListRecs As List(Of dbGroupMember)) As Boolean

        ' Returns in ListRecs one dbGroupMember per ItemMac and GroupID for items the box reports
        ' with a positive channel count. Each member is filled from shared rows and overridden by
        ' the box's own rows. ListRecs is always a new list: it stays empty with a False result
        ' when the channel counts cannot be read, and with a True result when the box reports
        ' none.
        Dim q As String
        Dim ok As Boolean
        Dim SawItem As Boolean
        Dim UsingExisting As Boolean
        Dim MacNumM As String
        Dim ItemMac As String
        Dim GroupID As String
        Dim s As String
        Dim DataIndex As Integer
        Dim DataMap As Integer
        Dim ChanCount As Integer
        Dim lim As Integer
        Dim ItemGm As dbGroupMember
        Dim ItemsProcessed As HashSet(Of String)
        Dim BoxDict As Dictionary(Of String, Integer) = Nothing

        Try
            ok = True
            ListRecs = New List(Of dbGroupMember)
            ' BoxDict maps each ItemMac on the box to its channel count, which sizes each new
            ' dbGroupMember; items missing from it or with a zero count are ignored.
            If Not BoxList_GetChannelCounts(MacNum, BoxDict) Then
                ok = False
            ElseIf (BoxDict.Count > 0) Then
                '  ***  Load the group maps stored for all boxes
                '  ***  and those stored for the input mac.
                q = "SELECT * FROM GROUPMEMLIST WHERE " +
                    "((MacNum='00-00-00-00-00-00') OR " +
                    "(MacNum='" + FixString(MacNum) + "')) " +
                    "ORDER BY ItemMac, GroupID, DataIndex, MacNum DESC"
                ' Ordering by ItemMac, GroupID and DataIndex keeps each map's rows together.
                ' MacNum DESC puts the box's dash-separated MacNum ahead of the all-zero shared
                ' row, because at the first differing character the shared value has "0".
                Using BoxTable As DataTable = FillDataTable("GROUPMEMLIST", q)
                    '  ***  NOTE  Each item may have 0, 1, or 2 rows per group map.
                    ItemsProcessed = New HashSet(Of String)
                    For Each row As DataRow In BoxTable.Rows
                        '  ***  The below are used to determine when we have
                        '  ***  processed an entire group
                        SawItem = False
                        UsingExisting = False
                        ChanCount = 0
                        MacNumM = CStr(row("MacNum"))
                        ItemMac = CStr(row("ItemMac"))
                        GroupID = CStr(row("GroupID"))
                        DataIndex = CInt(row("DataIndex"))
                        DataMap = CInt(row("DataMap"))
                        ' lim is the index of the last member added, or -1 before any; only that
                        ' member can be extended, because rows arrive grouped by ItemMac and
                        ' GroupID.
                        lim = If(ListRecs.Count = 0, -1, ListRecs.Count - 1)  ' End of current set of group maps
                        ' The key ItemMac;GroupID;DataIndex records which map slots the box's own
                        ' row has already filled.
                        s = ItemMac + ";" + GroupID + ";" + DataIndex.ToString
                        If BoxDict.ContainsKey(ItemMac) Then
                            '  ***  Item exists on the device. 
                            ChanCount = BoxDict(ItemMac)
                            If (ChanCount > 0) Then
                                If (lim < 0) Then
                                    ItemGm = New dbGroupMember(ChanCount)
                                Else
                                    '  ***  See if the last entry can be reused
                                    ItemGm = ListRecs(lim)
                                    If (ItemGm.ItemMac = ItemMac) And (ItemGm.GroupID = GroupID) Then
                                        UsingExisting = True
                                    Else
                                        ItemGm = New dbGroupMember(ChanCount)
                                    End If
                                End If
                                If Not UsingExisting Then
                                    ' Members always carry the shared MacNum, even when their maps
                                    ' come from the box's own rows.
                                    ItemGm.MacNum = "00-00-00-00-00-00"
                                    ItemGm.ItemMac = ItemMac
                                    ItemGm.GroupID = GroupID
                                End If
                                ' The box's own row is always applied and records its key; a
                                ' shared row applies only if no own row with the same key came
                                ' first. Example: an own row with map 2 followed by a shared row
                                ' with map 7 for item X, group "5", index 0 leaves map 2.
                                If (MacNumM = MacNum) Then
                                    '  ***  A row stored for our macNum takes precedence.
                                    SawItem = True
                                    If Not ItemsProcessed.Contains(s) Then ItemsProcessed.Add(s)
                                ElseIf Not ItemsProcessed.Contains(s) Then
                                    SawItem = True
                                End If
                                If (SawItem) AndAlso (ItemGm.ValidDataIndex(DataIndex)) Then
                                    ' A failed SetRawDataMap makes the result False, but
                                    ' processing continues and the list still gets the other maps.
                                    If Not ItemGm.SetRawDataMap(DataIndex, DataMap) Then
                                        ok = False
                                    ElseIf UsingExisting Then
                                        ' Stores the extended member back at the last position. A
                                        ' new member is appended only after a valid map was set,
                                        ' so members with no usable row never appear.
                                        ListRecs(lim) = ItemGm
                                    Else
                                        ListRecs.Add(ItemGm)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End Using
            End If

            Return ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

#End Region

End Class
