' Keeps the STATICCACHE table, whose rows map a dial code to an IP address, channel and device
' type and are keyed by MacNum plus DialCode. Rows whose MacNum is 00-00-00-00-00-00 are treated
' as the main entry for a dial code, while rows under a box's own MacNum hold that box's values
' where they differ from the main entry. StaticCache_Build rebuilds the main entries from loaded
' channel data and prunes stale rows, StaticCache_AddForBoxOnLoad merges the entries that one box
' reports, and the remaining functions count, test or delete rows. Where rows change, boxes are
' flagged through the Boxes_ helpers so they are marked as needing an update. Each function
' catches exceptions and writes them to Trace, and the update and delete functions then return
' False.
Imports System.Data.Common
Imports System.Data.SqlTypes

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Protected Variables"

#End Region

#Region "Public Functions"

#Region "STATICCACHE Table - Database Management Functions"

    ''' <summary>
    ''' Merges the entries in Recs reported by box MacNum into the table and sets NeedsUpdate when
    ''' the box's data does not match the cache. The box's own rows are deleted first. Each record
    ''' that belongs to this box or to the main set, and that passes the length, mapping, exclusion
    ''' and parent-type checks, becomes a main row if its dial code has none. If the main row holds
    ''' different values, it becomes a box row instead. Returns False for a blank or all-zero MacNum
    ''' or on any error.
    ''' </summary>
    Public Function StaticCache_AddForBoxOnLoad(ByVal MacNum As String, ByVal Recs As List(Of dbStaticCache), ByVal MappedOnly As Boolean, ByVal ValidCodeLength As Integer, ByVal UsedCodes As HashSet(Of String), ByRef NeedsUpdate As Boolean) As Boolean
        Dim Cmd As String, Rslt As Boolean, DialCode As String, ChildRec As Boolean
        Dim ch As Integer, dt As Integer, dp As Integer, key() As Object, Rec As dbStaticCache, Row As DataRow
        Dim AddedCodesMain As New HashSet(Of String), AddedCodesChild As New HashSet(Of String), UsedCodesChild As New HashSet(Of String)
        Dim MappedCodes As HashSet(Of String) = Nothing, CodeMap As Boolean = False, DevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim Recs2 As Integer, SkipScan As Boolean = False
        Try
            Rslt = True
            NeedsUpdate = False
            ' A negative length is treated as zero, and zero switches every dial-code length check
            ' in this function off.
            ValidCodeLength = Math.Max(ValidCodeLength, 0)
            ' dt counts the incoming records; a Nothing list counts as zero, so the record loop
            ' never runs over it.
            dt = If(Recs Is Nothing, 0, Recs.Count)
            If (String.IsNullOrWhiteSpace(MacNum)) Or (MacNum = "00-00-00-00-00-00") Then
                Rslt = False
            Else
                ' The box's rows are rebuilt from Recs, so every row this box had is dropped
                ' before the merge; a later lookup of a box row can only find one added earlier in
                ' this same call.
                Cmd = "DELETE FROM STATICCACHE WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
                PerformCommand(Cmd)
                ' CodeMap stays False unless the mapping lookup succeeds; the record loop then
                ' removes codes from MappedCodes as they are accepted or rejected, so what remains
                ' afterwards are mapped codes the box did not report.
                If MappedOnly Then CodeMap = Channels_GetMappedCodes(MacNum, MappedCodes)
                ' Empty sets replace Nothing so the Contains and Remove calls below never work on
                ' a null set.
                If MappedCodes Is Nothing Then MappedCodes = New HashSet(Of String)
                If UsedCodes Is Nothing Then UsedCodes = New HashSet(Of String)
            End If
            ' With no incoming records there is nothing to merge. The final comparison only runs
            ' when main rows exist and, in mapped mode, when a non-empty mapping was found;
            ' otherwise the function returns True with NeedsUpdate False.
            If (Rslt) And (dt = 0) Then
                If StaticCache_GetNumEntries() = 0 Then
                    SkipScan = True
                ElseIf (MappedOnly) Then
                    If (Not CodeMap) Or (MappedCodes.Count = 0) Then SkipScan = True
                End If
            End If
            If (Rslt) And (Not SkipScan) Then
                ' Only main rows are loaded, so Rows.Find on the (MacNum, DialCode) key tests
                ' directly for a main entry.
                Cmd = "SELECT * FROM STATICCACHE WHERE (MacNum='00-00-00-00-00-00') ORDER BY DialCode"
                Using Tbl As New DataTable("STATICCACHE"), Adapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                    ' FillSchema brings in the primary key that Rows.Find needs; without a primary
                    ' key Find throws.
                    Adapter.FillSchema(Tbl, SchemaType.Source)
                    Adapter.Fill(Tbl)
                    ' Recs2 is the number of main rows before any are added here, and it later
                    ' bounds the scan to those original rows.
                    Recs2 = Tbl.Rows.Count
                    If (dt > 0) Then
                        ' Parent device types for each record are looked up in this table; failing
                        ' to load it fails the whole call, after the box rows have already been
                        ' deleted.
                        If Not DevTypes_GetAll(DevTypes) Then
                            Rslt = False
                        Else
                            For Each Rec In Recs
                                ' Records carrying another box's MacNum are skipped entirely.
                                If (Rec.MacNum = "00-00-00-00-00-00") Or (Rec.MacNum = MacNum) Then
                                    ChildRec = True
                                    DialCode = Rec.DialCode
                                    If (ChildRec) Then
                                        ' Example: with ValidCodeLength 3, code "1020" is rejected
                                        ' and NeedsUpdate becomes True. The code also leaves
                                        ' MappedCodes, so the final check does not count it again.
                                        If (ValidCodeLength > 0) AndAlso (DialCode.Length <> ValidCodeLength) Then
                                            ChildRec = False
                                            NeedsUpdate = True
                                            MappedCodes.Remove(DialCode)
                                        End If
                                    End If
                                    If (ChildRec) Then
                                        ' In mapped mode a code is kept only if it is still in
                                        ' MappedCodes or in the caller's UsedCodes. Once a code is
                                        ' accepted it is removed from MappedCodes, so a second
                                        ' record with the same code passes only through UsedCodes.
                                        If (MappedOnly And CodeMap) AndAlso (Not MappedCodes.Contains(DialCode)) AndAlso (Not UsedCodes.Contains(DialCode)) Then ChildRec = False
                                    End If
                                    If (ChildRec) Then
                                        ' Unknown device types pass this check because
                                        ' IsValidDevice guards the DEVINFO lookup.
                                        If (DEVINFO.IsValidDevice(Rec.DevType)) AndAlso (DEVINFO(Rec.DevType).ExcludeFromCache) Then
                                            ChildRec = False
                                            NeedsUpdate = True
                                        End If
                                    End If
                                    If (ChildRec) Then
                                        ' The record's type is replaced by the parent type found
                                        ' in DevTypes. A change counts as a mismatch, and the
                                        ' parent type is then tested against ExcludeFromCache
                                        ' again.
                                        dp = DevTypes_FindParentType(Rec.DevType, DevTypes, True)
                                        If (dp <> Rec.DevType) Then
                                            Rec.DevType = dp
                                            NeedsUpdate = True
                                            If (DEVINFO.IsValidDevice(dp)) AndAlso (DEVINFO(dp).ExcludeFromCache) Then
                                                ChildRec = False
                                            End If
                                        End If
                                    End If
                                    ' From here the code is accepted. It is remembered in
                                    ' UsedCodesChild for the final scan and removed from
                                    ' MappedCodes so the mapped-mode check ignores it.
                                    If (ChildRec) Then
                                        UsedCodesChild.Add(DialCode)
                                        MappedCodes.Remove(DialCode)
                                        ' key is reused below for the box-row lookup by
                                        ' overwriting its two elements.
                                        key = New Object() {"00-00-00-00-00-00", DialCode}
                                        Row = Tbl.Rows.Find(key)
                                        ' With no main row yet, the record becomes the main entry,
                                        ' and its code is collected for flagging boxes.
                                        If (Row Is Nothing) Then
                                            Row = Tbl.NewRow()
                                            Row("MacNum") = "00-00-00-00-00-00"
                                            Row("DialCode") = DialCode
                                            Row("IPAddress") = Rec.IPAddr
                                            Row("Channel") = Rec.Channel
                                            Row("DevType") = Rec.DevType
                                            Tbl.Rows.Add(Row)
                                            AddedCodesMain.Add(DialCode)
                                        ElseIf (Row("IPAddress") <> Rec.IPAddr) Or
                                            (Row("Channel") <> Rec.Channel) Or (Row("DevType") <> Rec.DevType) Then
                                            ' The main row exists with different values, so the
                                            ' record is stored under this box's MacNum instead.
                                            ' This lookup only finds a row when Recs held the same
                                            ' code twice, and then the first record wins.
                                            key(0) = MacNum
                                            key(1) = DialCode
                                            Row = Tbl.Rows.Find(key)
                                            If (Row Is Nothing) Then
                                                Row = Tbl.NewRow()
                                                Row("MacNum") = MacNum
                                                Row("DialCode") = DialCode
                                                Row("IPAddress") = Rec.IPAddr
                                                Row("Channel") = Rec.Channel
                                                Row("DevType") = Rec.DevType
                                                Tbl.Rows.Add(Row)
                                                AddedCodesChild.Add(DialCode)
                                            End If
                                        End If
                                    End If
                                End If
                            Next Rec
                            ' This function only ever adds rows, so only an insert command is
                            ' generated before the table is written back.
                            If (AddedCodesMain.Count > 0) Or (AddedCodesChild.Count > 0) Then
                                Using CmdBuild As DbCommandBuilder = GetDbCommandBuilder(Adapter)
                                    Adapter.InsertCommand = CmdBuild.GetInsertCommand()
                                    PerformUpdate(Adapter, Tbl)
                                End Using
                            End If
                            ' Only new main codes trigger box flagging here; box-specific rows
                            ' added above do not.
                            If (AddedCodesMain.Count > 0) Then Boxes_SetUpdateRequiredForStaticCache(AddedCodesMain)
                        End If
                    End If
                    ' The final scan runs only over a non-empty original main set and only while
                    ' no mismatch has been found, since a single mismatch already decides the
                    ' result.
                    If (Recs2 > 0) And (Not NeedsUpdate) Then
                        If (MappedOnly) Then
                            If (CodeMap) Then
                                ' Codes left in MappedCodes are mapped for the box but were not
                                ' accepted from its records. Any such code of valid length that
                                ' has a main row sets NeedsUpdate.
                                For Each DialCode In MappedCodes
                                    If (ValidCodeLength = 0) Or (DialCode.Length = ValidCodeLength) Then
                                        key = New Object() {"00-00-00-00-00-00", DialCode}
                                        Row = Tbl.Rows.Find(key)
                                        If (Row IsNot Nothing) Then
                                            NeedsUpdate = True
                                            Exit For
                                        End If
                                    End If
                                Next DialCode
                            End If
                        Else
                            ' Indexes 0 to Recs2-1 cover only rows loaded from the database,
                            ' because Rows.Add appends new rows after them. Example: with 5 loaded
                            ' rows and 2 added, only the first 5 are checked, and any of valid
                            ' length whose code the box did not supply sets NeedsUpdate.
                            For ch = 1 To Recs2
                                Row = Tbl.Rows(ch - 1)
                                If (CType(Row("MacNum"), String) = "00-00-00-00-00-00") Then
                                    DialCode = CType(Row("DialCode"), String)
                                    If ((ValidCodeLength = 0) Or (DialCode.Length = ValidCodeLength)) AndAlso (Not UsedCodesChild.Contains(DialCode)) Then
                                        NeedsUpdate = True
                                        Exit For
                                    End If
                                End If
                            Next ch
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
            Rslt = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Rebuilds the main entries from every channel with a dial code on a box in StateLoaded. It
    ''' then removes stale box rows and any rows whose address and channel now belong to another
    ''' dial code. AnyChanged is set when ClearFirst deleted rows or when the table was written
    ''' back. ValidCodeLength, where above zero, limits which added or changed codes go into
    ''' UsedCodes.
    ''' </summary>
    Public Function StaticCache_Build(ByRef AnyChanged As Boolean, ByVal ClearFirst As Boolean, ByVal ValidCodeLength As Integer) As Boolean
        Dim Cmd As String
        Dim Rslt As Boolean, IPA As String, DialCode As String, Chan As Integer, DevType As Integer
        Dim key(1) As Object, Row As DataRow, MacNum As String, EditByDHCP As Boolean, EditIP As String
        '
        Dim ChangesMade As Boolean, UpdateAll As Boolean
        ' UsedCodes collects dial codes passed to Boxes_SetUpdateRequiredForStaticCache, VirtUsed
        ' holds every code seen on a processed channel, and BoxList holds the MacNums passed to
        ' Boxes_SetUpdateRequired.
        Dim UsedCodes As New HashSet(Of String), VirtUsed As New HashSet(Of String), BoxList As New HashSet(Of String)
        '
        Dim IPAddrs As New Dictionary(Of String, String)
        Dim Fovers As Dictionary(Of String, dbFailover) = Nothing, BoxFeats As Dictionary(Of String, FeatureSet) = Nothing
        Dim DevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim FeatureList As List(Of FeatureTypes), AllowParent As Boolean
        Dim SoftVer As Version, Features As FeatureSet, ParentDone As Boolean
        Try
            Rslt = True
            AnyChanged = False
            UpdateAll = False
            UsedCodes.Clear()
            BoxList.Clear()
            VirtUsed.Clear()
            IPAddrs.Clear()
            ValidCodeLength = Math.Max(ValidCodeLength, 0)
            ChangesMade = False
            ' If no box meets the StaticCache condition, the cache is emptied and not
            ' rebuilt.
            ParentDone = Boxes_ExistForDevCondition(DevConditionTypes.StaticCache)
            If (Rslt) Then
                'Clear all entries if desired, or if no box has required flag
                If (ClearFirst) Or (Not ParentDone) Then
                    Cmd = "DELETE FROM STATICCACHE"
                    ' Only deletions requested through ClearFirst count as a change; emptying the
                    ' table because no box qualifies leaves AnyChanged False.
                    If (PerformCommand(Cmd) > 0) And (ClearFirst) Then AnyChanged = True
                    ' After a clear with qualifying boxes, every such box is flagged at once, and
                    ' UpdateAll suppresses the per-box flagging at the end.
                    If (AnyChanged) And (ParentDone) Then
                        If Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.StaticCache) Then
                            UpdateAll = True
                        Else
                            Rslt = False
                        End If
                    End If
                End If
                ' Without a qualifying box the table has been emptied and nothing is rebuilt, and
                ' the function returns True.
                If (Rslt) And (ParentDone) Then
                    If Not DevTypes_GetAll(DevTypes) Then
                        Rslt = False
                    ElseIf Not Failover_GetAll(Fovers) Then
                        Rslt = False
                    Else
                        'Retrieve the main feature list for all boxes
                        FeatureList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.MultipleLineSupport)
                        If (FeatureList.Count > 0) Then
                            ' BoxFeats stays Nothing when the group has no feature types; the
                            ' channel loop then passes Nothing features to
                            ' AllowParentTypeByFeature.
                            If Not Features_GetMultiSet(BoxFeats, FeatureList, Nothing, False) Then Rslt = False
                        End If
                        'Now add required entries for all box data to the cache table
                        If (Rslt) Then
                            ' Tbl holds every row, main and box-specific, so both passes can find
                            ' and change any of them; FillSchema supplies the primary key that
                            ' Rows.Find relies on.
                            Cmd = "SELECT * FROM STATICCACHE ORDER BY MacNum, DialCode"
                            Using Tbl As New DataTable("STATICCACHE"), Adapt As DbDataAdapter = GetDbDataAdapter(Cmd)
                                Adapt.FillSchema(Tbl, SchemaType.Source)
                                Adapt.Fill(Tbl)
                                ' Only channels with a dial code on boxes whose scan state is
                                ' StateLoaded are used. For a shared dial code, each later row
                                ' overwrites or deletes the main entry that an earlier row
                                ' wrote.
                                Cmd = "SELECT C.MacNum, C.Channel, C.DialCode, B.DevType, B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild, " &
                                    "N.EditDHCP, N.EditIP FROM (Channels AS C INNER JOIN BOXES AS B ON C.MacNum=B.MacNum) INNER JOIN " &
                                    "NETWORK AS N ON B.MacNum=N.MacNum WHERE (C.DialCode <> '') AND (B.ScanState=" &
                                    CInt(ScanStates.StateLoaded) & ") ORDER BY C.DialCode, N.EditDHCP, N.EditIP"
                                Using Chans As New DataTable("CHANNELS"), Adapt2 As DbDataAdapter = GetDbDataAdapter(Cmd)
                                    Adapt2.FillSchema(Chans, SchemaType.Source)
                                    Adapt2.Fill(Chans)
                                    ' Channel data must be read before the cache lookup further
                                    ' down, because Row is reused there for the cache row.
                                    ' Reassigning Row does not affect the enumeration of Chans.
                                    For Each Row In Chans.Rows
                                        EditByDHCP = False
                                        Features = Nothing
                                        AllowParent = False
                                        MacNum = CType(Row("MacNum"), String)
                                        DialCode = CType(Row("DialCode"), String)
                                        DevType = CType(Row("DevType"), Integer)
                                        'Get the firmware version; use it and the feature list to verify AllowByFeature
                                        If (Len(DialCode) > 0) And (Not DEVINFO(DevType).ExcludeFromCache) Then
                                            If (BoxFeats IsNot Nothing) AndAlso BoxFeats.ContainsKey(MacNum) Then Features = BoxFeats(MacNum)
                                            ' The firmware version is built from this joined row,
                                            ' which carries the software columns selected from
                                            ' BOXES.
                                            SoftVer = Boxes_BuildSoftVers(Row)
                                            AllowParent = DEVINFO(DevType).AllowParentTypeByFeature(Features, SoftVer)
                                            'Get the parent type if any - for certain types only
                                            DevType = DevTypes_FindParentType(DevType, DevTypes, True, AllowParent)
                                            'Don't add if parent type is excluded from cache
                                            If (Not DEVINFO(DevType).ExcludeFromCache) Then
                                                'Ignore download status as already should have been checked that there is no problem
                                                '  with scan of master box after last update completes
                                                Chan = CType(Row("Channel"), Integer)
                                                EditByDHCP = CType(Row("EditDHCP"), Boolean)
                                                If EditByDHCP Then
                                                    EditIP = "0.0.0.0"
                                                    IPA = "0.0.0.0"
                                                Else
                                                    ' For a static box the active address is the edit
                                                    ' address, unless the box is in the failover table,
                                                    ' in which case its virtual address is used; both
                                                    ' addresses are recorded in IPAddrs below.
                                                    EditIP = CType(Row("EditIP"), String)
                                                    IPA = EditIP
                                                    '
                                                    If Fovers.ContainsKey(MacNum) Then IPA = Fovers(MacNum).VirtualIP
                                                    'Does active address exist yet
                                                    If Not DeviceSupport.IsDefinedAddress(IPA) Then EditByDHCP = True
                                                End If
                                                ' Only main rows are looked up here; box rows for
                                                ' the code are handled in the second pass.
                                                key(0) = "00-00-00-00-00-00" : key(1) = DialCode
                                                Row = Tbl.Rows.Find(key)
                                                ' Example: code "201" with no main row and a static
                                                ' address gets a new main row, while the same code
                                                ' on a DHCP box with no main row adds nothing.
                                                If (Row Is Nothing) Then
                                                    If (Not EditByDHCP) Then
                                                        Row = Tbl.NewRow()
                                                        Row("MacNum") = "00-00-00-00-00-00"
                                                        Row("DialCode") = DialCode
                                                        Row("IPAddress") = IPA
                                                        Row("Channel") = Chan
                                                        Row("DevType") = DevType
                                                        Tbl.Rows.Add(Row)
                                                        ChangesMade = True
                                                        ' A new code joins UsedCodes only when its length is
                                                        ' valid, or at any length when ValidCodeLength is
                                                        ' zero.
                                                        If (ValidCodeLength = 0) Or (ValidCodeLength = DialCode.Length) Then UsedCodes.Add(DialCode)
                                                    End If
                                                ElseIf (EditByDHCP) Then
                                                    ' An existing main row whose box is now DHCP, or has
                                                    ' no defined address, is deleted, and its code is
                                                    ' flagged whatever its length.
                                                    Row.Delete()
                                                    ChangesMade = True
                                                    UsedCodes.Add(DialCode)
                                                ElseIf (CType(Row("IPAddress"), String) <> IPA) Or (CType(Row("Channel"), Integer) <> Chan) _
                                                    Or (CType(Row("DevType"), Integer) <> DevType) Then
                                                    ' A main row with different values is overwritten in
                                                    ' place, so for a code shared by several channels
                                                    ' the last one processed decides the main entry.
                                                    Row("IPAddress") = IPA
                                                    Row("Channel") = Chan
                                                    Row("DevType") = DevType
                                                    ChangesMade = True
                                                    If (ValidCodeLength = 0) Or (ValidCodeLength = DialCode.Length) Then UsedCodes.Add(DialCode)
                                                End If
                                                ' Each processed code, whether added, changed,
                                                ' deleted or left alone, is marked as handled so the
                                                ' second pass removes leftover box rows for it.
                                                If (Not VirtUsed.Contains(DialCode)) Then VirtUsed.Add(DialCode)
                                                ' Example: a box with edit address E and failover
                                                ' virtual address V, on channel 2 with code "201",
                                                ' records both "V:2" and "E:2" as belonging to
                                                ' "201".
                                                If (Not EditByDHCP) Then
                                                    Cmd = IPA & ":" & Chan
                                                    If (IPAddrs.ContainsKey(Cmd)) Then
                                                        IPAddrs(Cmd) = DialCode
                                                    Else
                                                        IPAddrs.Add(Cmd, DialCode)
                                                    End If
                                                    If (IPA <> EditIP) Then
                                                        Cmd = EditIP & ":" & Chan
                                                        If (IPAddrs.ContainsKey(Cmd)) Then
                                                            IPAddrs(Cmd) = DialCode
                                                        Else
                                                            IPAddrs.Add(Cmd, DialCode)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next Row
                                    ' The second pass looks only at rows loaded from the database
                                    ' and left untouched by the first pass; added or modified rows
                                    ' fail the Unchanged test.
                                    If (IPAddrs.Count > 0) Or (VirtUsed.Count > 0) Then
                                        For Each Row In Tbl.Rows
                                            ' Delete on an Unchanged row only marks it Deleted
                                            ' rather than removing it from the collection, so
                                            ' deleting inside this For Each does not disturb the
                                            ' enumeration.
                                            If Row.RowState = DataRowState.Unchanged Then
                                                MacNum = CType(Row("MacNum"), String)
                                                DialCode = CType(Row("DialCode"), String)
                                                DevType = CType(Row("DevType"), Integer)
                                                Chan = CType(Row("Channel"), Integer)
                                                IPA = CType(Row("IPAddress"), String)
                                                ' For a handled code every box row is dropped. Its
                                                ' box is flagged when there is no main row for the
                                                ' code or the main row's values differ from the box
                                                ' row.
                                                If VirtUsed.Contains(DialCode) Then
                                                    If (MacNum <> "00-00-00-00-00-00") Then
                                                        Row.Delete()
                                                        ChangesMade = True
                                                        key(0) = "00-00-00-00-00-00"
                                                        key(1) = DialCode
                                                        ' Row now refers to the main row; the For Each still
                                                        ' continues from its own enumerator.
                                                        Row = Tbl.Rows.Find(key)
                                                        If (Row Is Nothing) Then
                                                            BoxList.Add(MacNum)
                                                        ElseIf (CType(Row("IPAddress"), String) <> IPA) Or (CType(Row("Channel"), Integer) <> Chan) _
                                                            Or (CType(Row("DevType"), Integer) <> DevType) Then
                                                            BoxList.Add(MacNum)
                                                        End If
                                                    End If
                                                Else
                                                    ' A row whose code was not handled is kept unless
                                                    ' its address and channel now belong to a different
                                                    ' code in IPAddrs. In that case a main row's code is
                                                    ' flagged and marked handled, and a box row's box is
                                                    ' flagged. Example: following the case above, an
                                                    ' untouched main row for "305" at "E:2" is deleted
                                                    ' and "305" goes into UsedCodes.
                                                    EditIP = IPA & ":" & Chan
                                                    If (IPAddrs.ContainsKey(EditIP)) AndAlso (DialCode <> IPAddrs(EditIP)) Then
                                                        Row.Delete() : ChangesMade = True
                                                        If (MacNum = "00-00-00-00-00-00") Then
                                                            UsedCodes.Add(DialCode)
                                                            VirtUsed.Add(DialCode)
                                                        Else
                                                            BoxList.Add(MacNum)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next Row
                                    End If
                                    ' Delete, insert and update commands are all generated because
                                    ' the two passes can do all three.
                                    If (ChangesMade) Then
                                        Using CmdBuild As DbCommandBuilder = GetDbCommandBuilder(Adapt)
                                            Adapt.DeleteCommand = CmdBuild.GetDeleteCommand()
                                            Adapt.InsertCommand = CmdBuild.GetInsertCommand()
                                            Adapt.UpdateCommand = CmdBuild.GetUpdateCommand()
                                            PerformUpdate(Adapt, Tbl)
                                            AnyChanged = True
                                        End Using
                                        ' When UpdateAll is set, every qualifying box was already
                                        ' flagged after the clear, so the per-box flags are
                                        ' skipped.
                                        If (Not UpdateAll) Then
                                            ' A failed flagging turns the result False, but the
                                            ' table changes already written remain.
                                            If (BoxList.Count > 0) AndAlso (Not Boxes_SetUpdateRequired(True, BoxList)) Then Rslt = False
                                            If (UsedCodes.Count > 0) AndAlso (Not Boxes_SetUpdateRequiredForStaticCache(UsedCodes)) Then Rslt = False
                                        End If
                                    End If
                                End Using
                            End Using
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Rslt = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Reports whether any dial code has more than one row by comparing the total row count with
    ''' the number of distinct dial codes. Example: rows for codes "101", "101" and "102" give 3
    ''' against 2, so the result is True. An empty table or an error returns False.
    ''' </summary>
    Public Function StaticCache_DataConflictsExist() As Boolean
        Dim Count As Integer, Cmd As String, DCount As Integer, RetVal As Boolean = False
        Try
            Cmd = "SELECT COUNT(*) FROM STATICCACHE"
            Count = ExecuteIntQuery(Cmd)
            If (Count > 0) Then
                ' The derived table lets the number of distinct codes come back as a single
                ' integer.
                Cmd = "SELECT COUNT(*) FROM (SELECT DISTINCT DialCode FROM STATICCACHE)"
                DCount = ExecuteIntQuery(Cmd)
                If (DCount <> Count) Then RetVal = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Empties the whole table, and AnyChanged reports whether any row existed; no boxes are
    ''' flagged here.
    ''' </summary>
    Public Function StaticCache_DeleteAll(ByRef AnyChanged As Boolean) As Boolean
        Dim Cmd As String, Rslt As Boolean
        Try
            AnyChanged = False
            Cmd = "DELETE FROM STATICCACHE"
            If (PerformCommand(Cmd) > 0) Then AnyChanged = True
            Rslt = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Rslt = False
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Removes every box row for Rec's dial code and leaves the main row. Before that, it flags
    ''' each box not yet flagged whose row for that code differs from Rec in address, channel or
    ''' device type.
    ''' </summary>
    Public Function StaticCache_DeleteConflicts(ByVal Rec As dbStaticCache, ByRef AnyChanged As Boolean) As Boolean
        Dim Cmd As String, Rslt As Boolean
        Try
            AnyChanged = False
            ' The flag update must run before the delete, because its EXISTS subquery reads the
            ' box rows that the delete removes. A box whose row matches Rec exactly loses the row
            ' without being flagged.
            Cmd = "UPDATE BOXES SET UpdateRequired=" & MiscSupport.FixBool(True) & " WHERE " & MiscSupport.BoolCond("UpdateRequired", False) &
                " AND (EXISTS (SELECT A.MacNum FROM STATICCACHE AS A WHERE (A.MacNum=BOXES.MacNum) AND (A.DialCode='" & MiscSupport.FixString(Rec.DialCode) &
                "') AND ((A.IPAddress <> '" & MiscSupport.FixString(Rec.IPAddr) & "') OR (A.Channel <> " & Rec.Channel & ") OR (A.DevType <> " & Rec.DevType & "))))"
            PerformCommand(Cmd)
            ' AnyChanged reflects only deleted rows, not boxes flagged by the update.
            Cmd = "DELETE FROM STATICCACHE WHERE (DialCode='" & MiscSupport.FixString(Rec.DialCode) & "') AND (MacNum <> '00-00-00-00-00-00')"
            If (PerformCommand(Cmd) > 0) Then AnyChanged = True
            Rslt = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Rslt = False
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Like the overload above, but every box holding any row for the code is flagged before the
    ''' box rows are removed, whatever the row's values.
    ''' </summary>
    Public Function StaticCache_DeleteConflicts(ByVal DialCode As String, ByRef AnyChanged As Boolean) As Boolean
        Dim Cmd As String, Rslt As Boolean
        Try
            AnyChanged = False
            Cmd = "UPDATE BOXES SET UpdateRequired=" & MiscSupport.FixBool(True) & " WHERE " & MiscSupport.BoolCond("UpdateRequired", False) &
                " AND (EXISTS (SELECT A.MacNum FROM STATICCACHE AS A WHERE (A.MacNum=BOXES.MacNum) AND (A.DialCode='" & MiscSupport.FixString(DialCode) & "')))"
            PerformCommand(Cmd)
            Cmd = "DELETE FROM STATICCACHE WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "') AND (MacNum <> '00-00-00-00-00-00')"
            If (PerformCommand(Cmd) > 0) Then AnyChanged = True
            Rslt = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Rslt = False
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Deletes every row for the dial code, main and box-specific; AnyChanged tells whether any
    ''' existed.
    ''' </summary>
    Public Function StaticCache_DeleteEntry(ByVal DialCode As String, ByRef AnyChanged As Boolean) As Boolean
        Dim Cmd As String, Rslt As Boolean
        Try
            Rslt = True : AnyChanged = False
            Cmd = "DELETE FROM STATICCACHE WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "')"
            If (PerformCommand(Cmd) > 0) Then AnyChanged = True
        Catch ex As Exception
            Rslt = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Deletes a dial code's rows only when its main row matches all four given values. If the main
    ''' row differs or is absent, nothing is removed and AnyChanged stays False.
    ''' </summary>
    Public Function StaticCache_DeleteEntry(ByVal DialCode As String, ByVal IPAddr As String, ByVal Channel As Integer, ByVal DevType As Integer,
                                            ByRef AnyChanged As Boolean) As Boolean
        Dim Cmd As String, Rslt As Boolean
        Try
            Rslt = True : AnyChanged = False
            Cmd = "DELETE FROM STATICCACHE WHERE (MacNum='00-00-00-00-00-00') AND (DialCode='" & MiscSupport.FixString(DialCode) & "') AND (IPAddress='" & MiscSupport.FixString(IPAddr) & "') AND " &
                "(Channel=" & Channel & ") AND (DevType=" & DevType & ")"
            If (PerformCommand(Cmd) > 0) Then
                AnyChanged = True
                ' Once the matching main row is gone, the remaining box rows for the code are
                ' removed as well.
                Cmd = "DELETE FROM STATICCACHE WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "')"
                PerformCommand(Cmd)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Rslt = False
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Deletes rows whose device type is excluded from the cache, using condition text that
    ''' DevConds_Build produces for the STATICCACHE table.
    ''' </summary>
    Public Function StaticCache_DeleteExcluded() As Boolean
        Dim Cmd As String, Rslt As Boolean, CondSet As DevConditionParams, CondText As String
        Try
            Rslt = True
            CondSet = New DevConditionParams("STATICCACHE", DevConditionTypes.ExcludeFromCache, True)
            CondText = DevConds_Build(CondSet)
            ' An empty condition returns False without issuing any DELETE, so the statement never
            ' runs with an empty WHERE clause.
            If Len(CondText) = 0 Then
                Rslt = False
            Else
                Cmd = "DELETE FROM STATICCACHE WHERE " & CondText
                PerformCommand(Cmd)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Rslt = False
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Deletes every row stored under the given MacNum; passing 00-00-00-00-00-00 removes all main
    ''' rows. AnyChanged tells whether any row was removed.
    ''' </summary>
    Public Function StaticCache_DeleteFromDevice(ByVal MacNum As String, ByRef AnyChanged As Boolean) As Boolean
        Dim Cmd As String, Rslt As Boolean
        Try
            AnyChanged = False
            Cmd = "DELETE FROM STATICCACHE WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If (PerformCommand(Cmd) > 0) Then AnyChanged = True
            Rslt = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Rslt = False
        End Try
        Return Rslt
    End Function

    ''' <summary>
    ''' Returns True when the table holds any row, main or box-specific, for the dial code. An empty
    ''' code returns False without a query, and errors also give False.
    ''' </summary>
    Public Function StaticCache_Exists(ByVal DialCode As String) As Boolean
        Dim Cmd As String, Rslt As Boolean = False
        Try
            If Len(DialCode) > 0 Then
                Cmd = "SELECT DISTINCT DialCode FROM STATICCACHE WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "')"
                If (ExecuteStrQuery(Cmd).Length > 0) Then Rslt = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Rslt
    End Function

#End Region

#End Region

End Class
