' Finds dial code problems in a SQLite configuration database: codes of the wrong length, and
' codes that clash because one code is a prefix of, or equal to, another. The bulk scan reads
' codes from nine sources into a list of dbCodeItem, sorts them, and walks the sorted list in runs
' where the first code is a prefix of the codes after it. It then drops runs that only repeat a
' device code held in the global static cache. The per-item check instead calls one helper per
' table, sharing device type and failover dictionaries that are built once per call. The length
' cleanup flags the owning BOXES rows before it clears the codes, and small helpers build the SQL
' LIKE and equality conditions these queries need.
Imports System.Data.SQLite
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceMibs
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common.Primitives

Partial Public Class BaseAccess
    Inherits AccessHost


    ''' <summary>
    ''' Works in flag-then-clear pairs for each supervise code column. In each pair, the UPDATE
    ''' BOXES statement must run before the clear. It finds the affected boxes through EXISTS on the
    ''' bad values, so once the codes are blanked or deleted, no box would be flagged. Success and
    ''' AnyChanged both come from PerformMultiCommands; any other path returns False.
    ''' </summary>
    Private Function DialCodes_ClearBadLengthSupervise(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean

        'Attempts to clear any supervise dial codes that do not meet the required length of Codes within a voip system
        'Returns True if successful, otherwise False

        Try
            ' The False result set here is what the Return at the end gives back when the length
            ' is out of range or an exception is caught.
            DialCodes_ClearBadLengthSupervise = False
            AnyChanged = False
            ' Only lengths from 1 to 11 are processed. Any other length issues no SQL, so the
            ' result stays False and AnyChanged stays False.
            If (CodeLength > 0) And (CodeLength <= 11) Then
                Dim sqlCmds As New List(Of String)
                Dim goodCond As String
                Dim badCond As String

                Dim tmpStr As String
                Dim UpdPattern As String
                Dim DelPattern As String
                ' The pattern is CodeLength underscores, and in SQL LIKE each underscore matches
                ' exactly one character. For CodeLength 4 the pattern is '____': '1234' matches
                ' and is kept, while '123' and '12345' fail and are treated as bad. Only the
                ' length is tested, not which characters are used.
                goodCond = DialCodes_GetLengthString(CodeLength)
                ' {0} is the child table and {1} its code column. A box is flagged only if one of
                ' its rows in that table has a non-empty code of the wrong length, and only if it
                ' also meets BoolCond on UpdateRequired with False.
                UpdPattern = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & BoolCond("UpdateRequired", False) & " AND (EXISTS (SELECT A.MacNum FROM {0} AS A WHERE (A.MacNum=BOXES.MacNum) AND (A.{1} <> '') AND (A.{1} NOT LIKE '" & goodCond & "')))"
                ' Bad codes in these columns are blanked rather than deleted, because the row
                ' itself holds other settings. Empty codes are left alone by the <> '' test.
                DelPattern = "UPDATE {0} SET {1}='' WHERE ({1} <> '') AND ({1} NOT LIKE '" & goodCond & "')"

                ' The same two patterns are applied in turn to INPUTS.DestCode,
                ' CHANNELS.SupExtDialCode, INPUTCHANNELS.SupExtDialCode and
                ' PROPERTIES.GfSupExtDialCode, with each flag statement placed before its clear.
                tmpStr = String.Format(UpdPattern, "INPUTS", "DestCode")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(DelPattern, "INPUTS", "DestCode")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(UpdPattern, "CHANNELS", "SupExtDialCode")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(DelPattern, "CHANNELS", "SupExtDialCode")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(UpdPattern, "INPUTCHANNELS", "SupExtDialCode")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(DelPattern, "INPUTCHANNELS", "SupExtDialCode")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(UpdPattern, "PROPERTIES", "GfSupExtDialCode")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(DelPattern, "PROPERTIES", "GfSupExtDialCode")
                sqlCmds.Add(tmpStr)

                badCond = goodCond
                ' In DEVSUPERITEMS the code is the whole row, so rows are removed instead of
                ' blanked. The filter is narrowed to ItemType SupExtNum, and there is no <> ''
                ' test. An empty ItemText of that type also fails the length pattern, so it is
                ' flagged and deleted too.
                UpdPattern = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & BoolCond("UpdateRequired", False) & " AND (EXISTS (SELECT A.MacNum FROM {0} AS A WHERE (A.MacNum=BOXES.MacNum) AND (A.{1} NOT LIKE '" & badCond & "') AND (A.ItemType=" & CodeListItemTypes.SupExtNum & ")))"
                DelPattern = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & badCond & "') AND (ItemType=" & CodeListItemTypes.SupExtNum & ")"

                tmpStr = String.Format(UpdPattern, "DEVSUPERITEMS", "ItemText")
                sqlCmds.Add(tmpStr)
                tmpStr = String.Format(DelPattern, "DEVSUPERITEMS", "ItemText")
                sqlCmds.Add(tmpStr)

                ' All ten statements are handed over as one list, in the order they were added.
                ' The flag and clear order inside each pair depends on that ordering being kept.
                DialCodes_ClearBadLengthSupervise = PerformMultiCommands(sqlCmds, AnyChanged)
            End If
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return DialCodes_ClearBadLengthSupervise

    End Function

    ''' <summary>
    ''' Runs the full scan with DetectOnly False, so every conflicting run is collected rather than
    ''' stopping at the first one.
    ''' </summary>
    Public Function DialCodes_GetAllConflicts(ByRef Conflicts As List(Of dbCodeItem)) As Boolean

        'Returns True if the function successfully completed without error otherwise returns False
        'Conflicts will contain all detected Code/DialCode/.../etc conflicts

        Try
            DialCodes_GetAllConflicts = DialCodes_GetAllConflicts(False, Conflicts)
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Works in two phases. First it loads every code from nine sources into AllItems, each tagged
    ''' with a CodeType and, where the source has them, its device fields. Then it sorts the list
    ''' and scans it for runs of codes that begin with the same leading code. Each run is one
    ''' conflict group, appended whole to Conflicts. The exception is a single channel or code list
    ''' channel code paired with an identical static cache code whose cache entry points at the same
    ''' device; that pair is dropped.
    ''' </summary>
    Public Function DialCodes_GetAllConflicts(ByVal DetectOnly As Boolean, ByRef Conflicts As List(Of dbCodeItem)) As Boolean

        'Attempts to detect conflicts between dialcodes assigned within a voip system
        'Returns True if the function successfully completed without error otherwise False
        'If DetectOnly="True" then the function will only check for the possibility of conflicts
        'and return immediately if any found

        Dim CodesTable As String
        Dim RowData As DataRow
        Dim ItemOne As dbCodeItem
        Dim ItemTwo As dbCodeItem
        Dim CodeType As CodeTypes = Nothing
        Dim AllItems As List(Of dbCodeItem)
        Dim AddCodes As List(Of dbCodeItem)
        Dim MacNum As String
        Dim ConflictDevice As String
        Dim ConflictParent As String
        Dim FieldName As String
        Dim TypeField As String
        Dim AllOne As Boolean
        Dim MatchFound As Boolean
        Dim ItemUpper As Integer
        Dim ThisOne As Integer
        Dim NextIndex As Integer
        Dim cmpOne As Integer
        Dim CacheIndex As Integer
        Dim CmpTwo As Integer
        Dim tmpStr As String
        Dim WorkCond As String
        Dim FieldList As List(Of Integer)
        Dim CountA As Integer
        Dim CountB As Integer
        Dim CountC As Integer
        Dim ParentA As Integer
        Dim ItemIndex As Integer
        Dim MustMatchType As Boolean
        Dim FoundDev As Integer = Nothing
        Dim UnsafeConflictFound As Boolean
        Dim devTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim failovers As Dictionary(Of String, dbFailover) = Nothing
        Dim MyParam(1) As Object

        Try
            ' The result starts True. A failed lookup below turns it False but does not stop the
            ' scan, so callers can receive both conflicts and a False result.
            DialCodes_GetAllConflicts = True
            Conflicts = New List(Of dbCodeItem)
            AllItems = New List(Of dbCodeItem)
            AddCodes = New List(Of dbCodeItem)
            'Build all necessary lookup tables
            If Not DevTypes_GetAll(devTypes) Then DialCodes_GetAllConflicts = False
            If Not Failover_GetAll(failovers) Then DialCodes_GetAllConflicts = False

            ' Each pass sets up one source: the table name passed to FillDataTable, the column
            ' holding the code, and the query. Cases 8 and 9 also set TypeField, because their
            ' CodeType comes from each row instead of being fixed.
            For CodesTableIndex As Integer = 1 To 9
                MustMatchType = False
                tmpStr = String.Empty
                CodesTable = String.Empty
                FieldName = String.Empty
                TypeField = String.Empty
                ' CodeType is reset to 0 on every pass. This keeps a value from an earlier source
                ' from carrying into case 8, which never assigns one.
                CodeType = Nothing
                Select Case CodesTableIndex
                Case 1 ' Channels
                    CodesTable = "CHANNELS"
                    FieldName = "DialCode"
                    ' Only channels on boxes whose ScanState is StateLoaded are read. The NETWORK
                    ' join supplies EditDHCP and EditIP, which are used to work out the channel's
                    ' IP address below.
                    tmpStr = "SELECT C.MacNum, C.Channel, C.DialCode, B.IPAddress, B.DevType, N.EditDHCP, N.EditIP " &
                             "FROM (CHANNELS AS C INNER JOIN BOXES AS B ON C.MacNum=B.MacNum) " &
                             "INNER JOIN NETWORK AS N ON B.MacNum=N.MacNum WHERE (C.DialCode <> '') AND (B.ScanState=" & ScanStates.StateLoaded & ")"
                    CodeType = CodeTypes.ChannelCode
                Case 2 ' Static Cache
                    CodesTable = "STATICCACHE"
                    FieldName = "DialCode"
                    tmpStr = "SELECT DISTINCT DialCode FROM STATICCACHE"
                    CodeType = CodeTypes.StaticCacheCode
                Case 3 ' Groups
                    CodesTable = "GROUPS"
                    FieldName = "GroupID"
                    tmpStr = "SELECT DISTINCT GroupID FROM GROUPS"
                    CodeType = CodeTypes.GroupCacheCode
                Case 4 ' CodeTrans
                    CodesTable = "CODETRANS"
                    FieldName = "DialCode"
                    tmpStr = "SELECT DISTINCT DialCode FROM CODETRANS"
                    CodeType = CodeTypes.TranslateCode
                Case 5 ' Relay Group
                    CodesTable = "RELAYGROUP"
                    FieldName = "DialCode"
                    tmpStr = "SELECT DISTINCT DialCode FROM RELAYGROUP"
                    CodeType = CodeTypes.ControlGroupCode
                Case 6 ' Hybrid Props
                    CodesTable = "HYBRIDPROPS"
                    FieldName = "AccessDialCode"
                    tmpStr = "SELECT A.MacNum, A.AccessDialCode, B.DevType FROM HYBRIDPROPS AS A " &
                             "INNER JOIN BOXES AS B ON A.MacNum=B.MacNum WHERE (A.AccessDialCode <> '') AND (B.ScanState=" & ScanStates.StateLoaded & ")"
                    CodeType = CodeTypes.SystemAccessCode
                Case 7 ' Virtual Codes
                    CodesTable = "VIRTCODES"
                    FieldName = "DialCode"
                    tmpStr = "SELECT A.MacNum, A.DialCode, B.DevType FROM VIRTCODES AS A " &
                             "INNER JOIN BOXES AS B ON A.MacNum=B.MacNum WHERE (A.DialCode <> '') AND (B.ScanState=" & ScanStates.StateLoaded & ")"
                    CodeType = CodeTypes.VirtRelayCode
                Case 8 ' CODEMISC
                    CodesTable = "CODEMISC"
                    FieldName = "DialCode"
                    TypeField = "ItemType"
                    MustMatchType = False
                    FieldList = New List(Of Integer)
                    FieldList.Add(CodeListItemTypes.SystemsDirector)
                    FieldList.Add(CodeListItemTypes.SystemsPortal)
                    ' Build_FieldMatchCond limits CODEMISC rows to the SystemsDirector and
                    ' SystemsPortal item types.
                    WorkCond = Build_FieldMatchCond("A.ItemType", FieldList)
                    tmpStr = "SELECT A.*, B.DevType FROM CODEMISC AS A " &
                             "INNER JOIN BOXES AS B ON A.MacNum=B.MacNum " &
                             "WHERE " & WorkCond & " AND (A.DialCode <> '') AND (B.ScanState=" & ScanStates.StateLoaded & ")"
                Case 9 ' CodeList
                    CodesTable = "CODELIST"
                    FieldName = "DialCode"
                    TypeField = "ItemType"
                    MustMatchType = True
                    FieldList = New List(Of Integer)
                    FieldList.Add(CodeListItemTypes.Group)
                    FieldList.Add(CodeListItemTypes.SystemsDirector)
                    FieldList.Add(CodeListItemTypes.SystemsPortal)
                    WorkCond = Build_FieldMatchCond("A.ItemType", FieldList)
                    ' Unlike the other device tables, CODELIST rows are kept only when the box
                    ' named by ItemMac is missing from BOXES (a NULL ScanState through the left
                    ' join) or is not loaded. Codes of loaded boxes are therefore read from their
                    ' own tables in the cases above.
                    tmpStr = "SELECT DISTINCT A.ItemMac, A.ItemIndex, A.ItemType, A.DevType, A.DialCode FROM CODELIST AS A " &
                             "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " &
                             "WHERE " & WorkCond & " AND ((B.ScanState IS Null) OR (B.ScanState <> " & ScanStates.StateLoaded & ")) "
                End Select

                If Not String.IsNullOrEmpty(tmpStr) Then
                    ' Rows are read from a DataTable that is disposed when the Using block ends.
                    ' tmpStr is reused from here on to hold each row's code.
                    Using tmpCursor = FillDataTable(CodesTable, tmpStr)
                        For Each RowData In tmpCursor.Rows
                            'Get the DialCode in RowData
                            tmpStr = CStr(RowData(FieldName))
                            If Not String.IsNullOrWhiteSpace(tmpStr) Then
                                If Not String.IsNullOrWhiteSpace(TypeField) Then
                                    ' For CODEMISC and CODELIST rows, the row's ItemType is mapped
                                    ' to a CodeType by GetCodeListCodeType, with MustMatchType
                                    ' passed as set for that source.
                                    CodeType = DeviceInfo.GetCodeListCodeType(CInt(RowData(TypeField)), MustMatchType)
                                End If
                                ' A CodeType of 0 means the row could not be given a type, so the
                                ' row is skipped and never takes part in conflict checks.
                                If CodeType <> 0 Then
                                    'Process the code into the CodeItem
                                    ItemOne = New VoipDataAccess.DataItems.dbCodeItem
                                    ItemOne.DialCode = tmpStr
                                    ItemOne.CurrentCode = tmpStr
                                    ItemOne.CodeType = CodeType
                                    Select Case CodeType
                                    Case CodeTypes.ChannelCode ' Channels
                                        ' Device fields come only from CHANNELS rows; a code list
                                        ' row resolved to ChannelCode keeps only its code.
                                        If String.IsNullOrWhiteSpace(TypeField) Then
                                            MacNum = CStr(RowData("MacNum"))
                                            ItemOne.MacNum = MacNum
                                            ItemOne.ItemIndex = CInt(RowData("Channel"))
                                            ItemOne.DevType = CInt(RowData("DevType"))
                                            ' The IP address depends on how the device is
                                            ' addressed. With EditDHCP set, the address is
                                            ' IPAddress from BOXES. Otherwise it is EditIP from
                                            ' NETWORK, replaced by the failover VirtualIP when the
                                            ' MAC number has a failover entry. So a box with
                                            ' EditDHCP False, EditIP A and a failover virtual IP B
                                            ' gets B.
                                            If CBool(RowData("EditDHCP")) Then
                                                ItemOne.IPAddr = CStr(RowData("IPAddress"))
                                            Else
                                                ItemOne.IPAddr = CStr(RowData("EditIP"))
                                                If failovers.ContainsKey(MacNum) Then
                                                    ItemOne.IPAddr = failovers(MacNum).VirtualIP
                                                End If
                                            End If
                                        End If
                                    Case CodeTypes.SystemAccessCode, CodeTypes.VirtRelayCode
                                        ItemOne.MacNum = CStr(RowData("MacNum"))
                                        ItemOne.DevType = CInt(RowData("DevType"))
                                    ' Both CODEMISC and the code list can produce these types;
                                    ' their rows carry MacNum, ItemIndex and DevType.
                                    Case CodeTypes.SystemsDirector, CodeTypes.SystemsPortal
                                        ItemOne.MacNum = CStr(RowData("MacNum"))
                                        ItemOne.ItemIndex = CInt(RowData("ItemIndex"))
                                        ItemOne.DevType = CInt(RowData("DevType"))
                                    Case CodeTypes.CodeListChannelCode, CodeTypes.CodeListDirector, CodeTypes.CodeListPortal
                                        ' Code list items are keyed by ItemMac, not MacNum. No IP
                                        ' address is set, so IPAddr keeps its default value.
                                        ItemOne.MacNum = CStr(RowData("ItemMac"))
                                        ItemOne.ItemIndex = CInt(RowData("ItemIndex"))
                                        ItemOne.DevType = CInt(RowData("DevType"))
                                    ' These types only keep the code, the current code and the
                                    ' type set above.
                                    Case CodeTypes.ovr
                                    Case CodeTypes.HybridRule
                                    Case CodeTypes.RelayAssign
                                    Case CodeTypes.RelayGroupEntry
                                    End Select
                                    AllItems.Add(ItemOne)
                                End If
                            End If
                        Next
                    End Using
                End If
            Next CodesTableIndex

            'Do a sort comparison of all Codes
            If AllItems.Count > 0 Then
                ' Sorting uses the comparison defined by dbCodeItem. The run detection below only
                ' compares an item with the items after it, so it depends on this order putting a
                ' code directly before the codes that extend it.
                AllItems.Sort()
                NextIndex = 0
                ItemUpper = AllItems.Count - 1
                ' These are the cache rows of the all-zero MAC number. The pair check below looks
                ' them up with Rows.Find on MacNum and DialCode, which needs a primary key on
                ' those two columns in this DataTable.
                tmpStr = "SELECT * FROM STATICCACHE WHERE (MacNum='00-00-00-00-00-00') ORDER BY DialCode"
                Using tmpCursor = FillDataTable("STATICCACHE", tmpStr, True)
                    ' NextIndex marks the first item not yet consumed by an earlier run. The last
                    ' item is never a run start, because nothing follows it.
                    For cmpOne = 0 To ItemUpper
                        AddCodes.Clear()
                        CountA = 0
                        CountB = 0
                        CountC = 0
                        ' Items inside a run that was already reported are skipped, so each run is
                        ' reported once, from its first item.
                        If cmpOne >= NextIndex And cmpOne < ItemUpper Then
                            AllOne = False
                            ItemOne = AllItems(cmpOne)
                            tmpStr = ItemOne.DialCode
                            For ThisOne = cmpOne + 1 To ItemUpper
                                MatchFound = False
                                ItemTwo = AllItems(ThisOne)

                                WorkCond = ItemTwo.DialCode

                                If tmpStr.Length > 0 And WorkCond.Length > 0 Then
                                    ' InStr returning 1 means ItemTwo's code starts with ItemOne's
                                    ' code. Example: sorted codes 12, 123, 1234, 13 with cmpOne at
                                    ' 12. Codes 123 and 1234 match, 13 does not, so NextIndex
                                    ' becomes 3 and the run is 12, 123, 1234. Identical codes also
                                    ' match. Only the run's first code is compared, so 12, 123,
                                    ' 124 form a single run.
                                    If InStr(WorkCond, tmpStr) = 1 Then
                                        MatchFound = True
                                    End If
                                End If

                                If MatchFound Then
                                    ' ItemOne is added once, on the first match only. CountA,
                                    ' CountB and CountC count the ChannelCode, StaticCacheCode
                                    ' and CodeListChannelCode members of the run.
                                    If Not AllOne Then
                                        AllOne = True
                                        AddCodes.Add(ItemOne)
                                        Select Case ItemOne.CodeType
                                        Case CodeTypes.ChannelCode
                                            CountA += 1
                                        Case CodeTypes.StaticCacheCode
                                            CountB += 1
                                        Case CodeTypes.CodeListChannelCode
                                            CountC += 1
                                        End Select
                                    End If
                                    AddCodes.Add(ItemTwo)
                                    Select Case ItemTwo.CodeType
                                    Case CodeTypes.ChannelCode
                                        CountA += 1
                                    Case CodeTypes.StaticCacheCode
                                        CountB += 1
                                    Case CodeTypes.CodeListChannelCode
                                        CountC += 1
                                    End Select
                                    ' When the run reaches the last item, NextIndex is moved
                                    ' there, so the outer loop starts no new run inside it.
                                    If ThisOne = ItemUpper Then
                                        NextIndex = ThisOne
                                    End If
                                Else
                                    ' The first code that does not start with ItemOne's code ends
                                    ' the run. The outer loop resumes at that item, which may
                                    ' start the next run.
                                    NextIndex = ThisOne
                                    Exit For
                                End If
                            Next ThisOne
                            ' A run made up only of CodeListChannelCode items is never reported.
                            If AddCodes.Count > 0 And AddCodes.Count = CountC Then
                                AddCodes.Clear()
                            End If
                            ' Exactly one static cache code plus one channel or code list channel
                            ' code may be the cache entry for that same device code, so the pair is checked
                            ' against the cache before being reported. Codes that only share a
                            ' prefix are always reported.
                            If (AddCodes.Count = 2) AndAlso ((CountB = 1) And ((CountA = 1) Or (CountC = 1))) Then
                                'Get both items
                                ItemOne = AddCodes(0)
                                ItemTwo = AddCodes(1)
                                ' Only an identical pair goes on to the cache check. A channel
                                ' code that is merely a prefix of a static cache code, or the
                                ' other way round, stays in AddCodes and is reported.
                                If ItemOne.DialCode = ItemTwo.DialCode Then
                                    ' The device-side item of the pair supplies the device's
                                    ' address, index and type; the other item is the static cache
                                    ' code.
                                    If (ItemOne.CodeType = CodeTypes.ChannelCode) Or (ItemOne.CodeType = CodeTypes.CodeListChannelCode) Then
                                        ConflictDevice = ItemOne.IPAddr
                                        ItemIndex = ItemOne.ItemIndex
                                        FoundDev = ItemOne.DevType
                                    Else
                                        ConflictDevice = ItemTwo.IPAddr
                                        ItemIndex = ItemTwo.ItemIndex
                                        FoundDev = ItemTwo.DevType
                                    End If
                                    ' ParentA is the parent device type found for the device's own
                                    ' type. A cache entry recorded under either type is accepted
                                    ' below.
                                    ParentA = DevTypes_FindParentType(FoundDev, devTypes, True, True)
                                    UnsafeConflictFound = False
                                    'First check if entry is cached
                                    MyParam(0) = "00-00-00-00-00-00"
                                    MyParam(1) = ItemOne.DialCode
                                    ' If no global cache row holds this code, UnsafeConflictFound
                                    ' stays False and the pair is dropped.
                                    RowData = tmpCursor.Rows.Find(MyParam)
                                    If RowData IsNot Nothing Then
                                        'Get the parent number, item index and IP address from the cache
                                        'and compare them to find out if there is really a conflict
                                        CacheIndex = CInt(RowData("Channel"))
                                        CmpTwo = CInt(RowData("DevType"))
                                        ConflictParent = CStr(RowData("IPAddress"))
                                        ' For a channel code the cache must hold the same channel
                                        ' index and IP address; for a code list channel code only
                                        ' the index is compared, since those items carry no IP
                                        ' address here.
                                        If (CountA > 0) Then
                                            If (CacheIndex <> ItemIndex) Or (ConflictParent <> ConflictDevice) Then
                                                UnsafeConflictFound = True
                                            ElseIf (CmpTwo <> FoundDev) And (CmpTwo <> ParentA) Then
                                                UnsafeConflictFound = True
                                            End If

                                        ElseIf (CountC > 0) Then
                                            If (CacheIndex <> ItemIndex) Then
                                                UnsafeConflictFound = True
                                            ElseIf (CmpTwo <> FoundDev) And (CmpTwo <> ParentA) Then
                                                UnsafeConflictFound = True
                                            End If
                                        End If
                                    End If
                                    ' A pair that the cache shows to be the same device is
                                    ' dropped, so it is not reported.
                                    If Not UnsafeConflictFound Then AddCodes.Clear()
                                End If
                            End If
                            ' Every member of the run is appended, the leading code included, so
                            ' one conflict group appears as consecutive entries in Conflicts.
                            If AddCodes.Count > 0 Then
                                For ThisOne = 0 To AddCodes.Count - 1
                                    Conflicts.Add(AddCodes(ThisOne))
                                Next ThisOne
                                AddCodes.Clear()
                            End If
                        End If
                        ' In detect-only mode the scan stops after the first run that was actually
                        ' reported. Runs dropped by the filters above do not stop it.
                        If DetectOnly AndAlso Conflicts.Count > 0 Then Exit For
                    Next cmpOne
                End Using
            End If
            ' Returns the accumulated result: True unless a lookup failed. An exception returns
            ' False and leaves whatever was already added in Conflicts.
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Builds an OR of equality tests for every leading part of the code, including the whole code.
    ''' FieldName DialCode with code 123 gives (DialCode='1') OR (DialCode='12') OR
    ''' (DialCode='123'), which matches stored codes that the given code starts with. An empty code
    ''' gives an empty string, and so does any exception.
    ''' </summary>
    Private Function DialCodes_GetCodeCondition(ByVal FieldName As String, ByVal DialCode As String) As String

        Dim WorkCode As String
        Dim LocalCmd As String
        Dim cPos As Integer
        Dim MaxPos As Integer

        Try
            LocalCmd = ""
            If DialCode.Length > 0 Then
                MaxPos = DialCode.Length
                For cPos = 1 To MaxPos
                    ' Mid is one-based, so cPos 1 takes the first character and cPos MaxPos takes
                    ' the whole code.
                    WorkCode = Mid(DialCode, 1, cPos)
                    If LocalCmd.Length > 0 Then LocalCmd = LocalCmd & " OR "
                    LocalCmd = LocalCmd & "(" & FieldName & "='" & WorkCode & "')"
                Next cPos
            End If
            DialCodes_GetCodeCondition = LocalCmd
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Runs the full item check with DetectOnly False. The Catch path falls through without a
    ''' Return, so the result is False.
    ''' </summary>
    Public Function DialCodes_GetItemConflicts(ByRef Conflicts As List(Of dbCodeItem), ByVal CodeItem As VoipDataAccess.DataItems.dbCodeItem) As Boolean

        Try
            DialCodes_GetItemConflicts = DialCodes_GetItemConflicts(Conflicts, CodeItem, False)
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Function

    ''' <summary>
    ''' Calls one conflict helper for each code source, in a fixed order: channels, groups, code
    ''' translation, relay groups, code list, hybrid access codes, CODEMISC, virtual codes, and
    ''' static cache. Each helper's results are added to one list. A failing helper sets HasErr, but
    ''' the remaining helpers still run.
    ''' </summary>
    Public Function DialCodes_GetItemConflicts(ByRef Conflicts As List(Of dbCodeItem), ByVal CodeItem As dbCodeItem, ByVal DetectOnly As Boolean) As Boolean

        'Attempts to detect any conflicts that the specified CodeItem shares with other entries in the current database
        'Returns True on success, even if the CodeItem has conflicts
        'Returns False on error
        'Any detected conflicts will be appended to the Conflicts list
        'if "DetectOnly" is True then the function will immediately exit upon detection of a single conflict, and no
        'further conflicts will be detected/added by the function.

        Dim HasErr As Boolean
        Dim SomeConflicts As List(Of dbCodeItem) = Nothing
        Dim Devtypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim Failovers As Dictionary(Of String, dbFailover) = Nothing

        Try
            HasErr = False
            ' Conflicts is replaced with a new list here, so anything the caller's list held
            ' before the call is not kept in the result.
            Conflicts = New List(Of VoipDataAccess.DataItems.dbCodeItem)
            ' A Nothing item returns False with an empty Conflicts list, without running any
            ' query.
            If CodeItem Is Nothing Then
                HasErr = True
            Else
                'Need to build dev_type and failover caches once, to reduce db load
                If Not DevTypes_GetAll(Devtypes) Then HasErr = True
                If Not Failover_GetAll(Failovers) Then HasErr = True

                'Find all unicast codes
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not Channels_GetCodeConflicts(SomeConflicts, CodeItem, Devtypes, Failovers) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Find groups
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not Groups_GetCodeConflicts(SomeConflicts, CodeItem) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Find codetrans entries
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not CodeTrans_GetCodeConflicts(SomeConflicts, CodeItem) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Find relay groups
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not RelayGroup_GetCodeConflicts(SomeConflicts, CodeItem) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Find codelist entries
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not CodeList_GetCodeConflicts(SomeConflicts, CodeItem, Devtypes) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Find hybrid access codes
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not HybridProps_GetCodeConflicts(SomeConflicts, CodeItem) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Codemisc
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not CodeMisc_GetCodeConflicts(SomeConflicts, CodeItem) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Virtual codes
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not VirtCodes_GetCodeConflicts(SomeConflicts, CodeItem) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If

                'Find static cache conflicts
                If (Not DetectOnly) Or (Conflicts.Count = 0) Then
                    If Not StaticCache_GetCodeConflicts(SomeConflicts, CodeItem, Devtypes) Then
                        HasErr = True
                    ElseIf SomeConflicts.Count > 0 Then
                        Conflicts.AddRange(SomeConflicts)
                    End If
                End If
            End If
            ' True means every lookup and helper succeeded, whether or not conflicts were found.
            ' Any failure along the way gives False, with the conflicts gathered so far still in
            ' the list.
            Return Not HasErr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Builds a length filter for a code column. With MustEqualLength, it matches values whose
    ''' length is not exactly CodeLength: for 3, (F NOT LIKE '___') matches 12 and 1234. Without it,
    ''' it matches values longer than CodeLength: for 3, (F LIKE '____%') matches 1234 and longer. A
    ''' CodeLength of 0 or less gives an empty string.
    ''' </summary>
    Private Function DialCodes_GetLengthCondition(ByVal FieldName As String, ByVal CodeLength As Integer, MustEqualLength As Boolean) As String

        Dim ReturnVal As String

        Try

            ReturnVal = ""

            If CodeLength > 0 Then
                If MustEqualLength Then
                    Dim tmpStr As String
                    tmpStr = DialCodes_GetLengthString(CodeLength)
                    ReturnVal = "(" & FieldName & " NOT LIKE '" & tmpStr & "')"
                Else
                    Dim tmpStr As String
                    tmpStr = DialCodes_GetLengthString(CodeLength + 1)
                    ReturnVal = "(" & FieldName & " LIKE '" & tmpStr & "%')"
                End If
            End If

            Return ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Returns a string of underscores, each one matching a single character in SQL LIKE. A length
    ''' of 0 gives an empty string, and a negative length makes the String constructor throw.
    ''' </summary>
    Private Function DialCodes_GetLengthString(ByVal length As Integer) As String
        DialCodes_GetLengthString = New String("_"c, length)
    End Function

    ''' <summary>
    ''' One UNION query gathers the codes from every code source. The UNION already removes
    ''' duplicate rows, and the HashSet drops any that remain. Its sources include RELAYGROUPENTRY
    ''' and LOCKDOWN, which the bulk conflict scan does not read.
    ''' </summary>
    Public Function DialCodes_GetUniqueCodes(ByRef AllCodes As HashSet(Of String)) As Boolean

        'Returns all UNIQUE codes in the system

        Dim LocalCmd As String
        Dim WorkCode As String
        Dim MatchRows As DataTable
        Dim RowData As DataRow
        Dim Success As Boolean

        Try
            Success = True
            ' A new set is always assigned, so an exception leaves the caller with an empty or
            ' partly filled set and a False result.
            AllCodes = New HashSet(Of String)
            LocalCmd = "SELECT DISTINCT DialCode FROM CHANNELS " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM STATICCACHE " &
                       "UNION " &
                       "SELECT DISTINCT GroupID AS DialCode FROM GROUPS " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM CODETRANS " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM RELAYGROUP " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM RELAYGROUPENTRY " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM CODELIST " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM LOCKDOWN " &
                       "UNION " &
                       "SELECT DISTINCT AccessDialCode AS DialCode FROM HYBRIDPROPS " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM CODEMISC " &
                       "UNION " &
                       "SELECT DISTINCT DialCode FROM VIRTCODES"


            MatchRows = FillDataTable("DIALCODES", LocalCmd)
            Using MatchRows
                For Each RowData In MatchRows.Rows
                    WorkCode = CStr(RowData("DialCode"))
                    ' Empty codes, such as blank channel codes, are kept out of the set.
                    If (WorkCode IsNot Nothing) AndAlso (WorkCode.Length > 0) Then AllCodes.Add(WorkCode)
                Next RowData
            End Using
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Asks whether the code exists in any code source, using the same table list as the unique
    ''' code query. The code is passed through FixString before it is embedded in every WHERE
    ''' clause. An empty or Nothing code returns False without querying, because Len gives 0 for
    ''' both.
    ''' </summary>
    Public Function DialCodes_Used(ByVal DialCode As String) As Boolean

        'Determines if any instance of the specified DialCode is in the database and returns TRUE if so
        'Otherwise it returns FALSE

        Dim SearchCMD As String
        Dim WorkCode As String
        Dim WorkReturn As String

        Try
            DialCodes_Used = False
            If Len(DialCode) > 0 Then
                WorkCode = FixString(DialCode)
                SearchCMD = "SELECT DISTINCT DialCode FROM CHANNELS WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM STATICCACHE WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT GroupID AS DialCode FROM GROUPS WHERE GroupID='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM CODETRANS WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM RELAYGROUP WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM RELAYGROUPENTRY WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM CODELIST WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM LOCKDOWN WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT AccessDialCode AS DialCode FROM HYBRIDPROPS WHERE AccessDialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM CODEMISC WHERE DialCode='" & WorkCode & "' " &
                            "UNION " &
                            "SELECT DISTINCT DialCode FROM VIRTCODES WHERE DialCode='" & WorkCode & "'"

                ' The query returns at most one distinct code from each table, and the UNION
                ' merges identical ones. So any returned value is a stored code equal to the one
                ' searched for.
                WorkReturn = ExecuteStrQuery(SearchCMD)
                If (WorkReturn.Length > 0) Then
                    ' The returned value is compared with the original code using text comparison,
                    ' so letter case is ignored. An empty result means the code is not used
                    ' anywhere.
                    If StrComp(DialCode, WorkReturn, CompareMethod.Text) = 0 Then
                        DialCodes_Used = True
                    End If
                End If
            End If
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return DialCodes_Used
    End Function

End Class
