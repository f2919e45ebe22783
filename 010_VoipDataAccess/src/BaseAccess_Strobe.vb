' Stores and reads per-device strobe settings in the STROBE table, keyed by MacNum, and subnet
' records in the SUBNETS table, as part of the shared base data-access class. Reads fill
' DataTables through the query helpers. The single-field setters send UPDATE statements that only
' match when the stored value differs, so the affected-row count tells the caller whether anything
' changed. The add/edit methods load the matching row with its schema, then either change it or
' create a new one, and let a command builder generate the INSERT or UPDATE. Sync-master logic
' links STROBE to BOXES, and the address lookup groups adjacent subnet records that share the same
' subnet and mask. Most methods catch every exception, write it to Trace and return False or a
' default value.
Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Inserts one STROBE row. The placeholders are positional "?" markers, so the parameters must
    ''' be added in the same order as the column list. The "@" names only label the values.
    ''' </summary>
    Public Function Strobe_Add(Rec As dbStrobe) As Boolean

        Dim SQL As String
        Dim Result As Boolean = Nothing

        Try
            Result = False
            SQL = "INSERT INTO STROBE ([MacNum], [SyncMaster], [StrobeGroup], [SendAudio], [StrobePriority]) VALUES (?,?,?,?,?)"
            Using dbCmd As DbCommand = GetDbCommand(SQL)
                dbCmd.Parameters.Clear()
                dbCmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                dbCmd.Parameters.Add(GetDbParameter("@SyncMaster", Rec.SyncMaster))
                dbCmd.Parameters.Add(GetDbParameter("@StrobeGroup", Rec.StrobeGroup))
                dbCmd.Parameters.Add(GetDbParameter("@SendAudio", Rec.SendAudio))
                dbCmd.Parameters.Add(GetDbParameter("@StrobePriority", Rec.StrobePriority))
                ' True is returned only when exactly one row is affected. Any other count, such as
                ' 0, leaves Result False, and so does an exception, which is traced.
                If PerformCommand(dbCmd) = 1 Then
                    Result = True
                End If
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Upserts a strobe record keyed by MacNum. A null or empty MacNum gives a Len of 0 and returns
    ''' False without touching the database. Otherwise the method returns True unless an exception
    ''' is thrown.
    ''' </summary>
    Public Function Strobe_AddEdit(StrobeRec As dbStrobe) As Boolean

        Dim SQL As String
        Dim Result As Boolean

        Try
            Result = True
            If (Len(StrobeRec.MacNum) = 0) Then
                Result = False
            Else
                Dim IsAdd As Boolean = False
                Dim NewRow As DataRow
                ' The MAC is placed into the SQL text after FixString rather than passed as a
                ' parameter, so a lookup finds at most the rows whose MacNum matches that escaped
                ' text.
                SQL = "SELECT * FROM STROBE WHERE (MacNum='" & FixString(StrobeRec.MacNum) & "')"
                Using StrobeTbl As DataTable = New DataTable("STROBE")
                    Using dbDA As DbDataAdapter = GetDbDataAdapter(SQL)
                        ' FillSchema loads the column definitions before Fill, so that NewRow
                        ' produces a row with the table's columns and the command builder has
                        ' source metadata to generate commands from.
                        dbDA.FillSchema(StrobeTbl, SchemaType.Source)
                        dbDA.Fill(StrobeTbl)
                        If (StrobeTbl.Rows.Count = 0) Then
                            ' add new record...
                            IsAdd = True
                            ' The new row stays detached until Rows.Add further down. Only MacNum
                            ' is set here, because an existing row already carries its key.
                            NewRow = StrobeTbl.NewRow()
                            NewRow("MacNum") = StrobeRec.MacNum
                        Else
                            ' edit existing record
                            NewRow = StrobeTbl.Rows(0)
                        End If
                        ' The four setting columns are written in both the add and the edit
                        ' branch, so an existing row is fully overwritten from StrobeRec.
                        NewRow("SyncMaster") = StrobeRec.SyncMaster
                        NewRow("StrobeGroup") = StrobeRec.StrobeGroup
                        NewRow("SendAudio") = StrobeRec.SendAudio
                        NewRow("StrobePriority") = StrobeRec.StrobePriority
                        Using dbCB As DbCommandBuilder = GetDbCommandBuilder(dbDA)
                            If (IsAdd) Then
                                StrobeTbl.Rows.Add(NewRow)
                                ' Only the command the row state needs is generated: an added row
                                ' is sent through InsertCommand, and a modified existing row
                                ' through UpdateCommand.
                                dbDA.InsertCommand = dbCB.GetInsertCommand
                            Else
                                dbDA.UpdateCommand = dbCB.GetUpdateCommand
                            End If
                            ' What PerformUpdate returns is not inspected, so Result stays True
                            ' whenever this call returns without throwing.
                            PerformUpdate(dbDA, StrobeTbl)
                        End Using
                    End Using
                End Using
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Turns SyncMaster off on every master row except ExcludeMacNum and returns the affected MACs
    ''' through ClearedMacs. ClearedMacs is always replaced with a new list first. Example: masters
    ''' A, B and C with B excluded clear A and C, giving ClearedMacs = [A, C], and then flag those
    ''' boxes for update.
    ''' </summary>
    Public Function Strobe_ClearSyncMaster(ExcludeMacNum As String, ByRef ClearedMacs As List(Of String)) As Boolean

        Dim SQL As String
        Dim Result As Boolean
        Dim TempMac As String
        Dim NewRow As DataRow

        Try
            Result = True
            ClearedMacs = New List(Of String)
            ' BoolCond builds the boolean comparison for the column, so the query does not depend
            ' on how the database stores True.
            SQL = "SELECT * FROM STROBE WHERE " & BoolCond("SyncMaster", True)
            ' A blank or whitespace ExcludeMacNum adds no filter, so every master is selected for
            ' clearing.
            If Not String.IsNullOrWhiteSpace(ExcludeMacNum) Then
                SQL &= " AND (MacNum <> '" & FixString(ExcludeMacNum) & "')"
            End If
            Using StrobeTbl As DataTable = New DataTable("STROBE")
                Using dbDA As DbDataAdapter = GetDbDataAdapter(SQL)
                    dbDA.FillSchema(StrobeTbl, SchemaType.Source)
                    dbDA.Fill(StrobeTbl)
                    For Each NewRow In StrobeTbl.Rows
                        TempMac = NewRow("MacNum")
                        ' This repeats the exclusion in code. When the SQL filter was skipped for
                        ' a whitespace value, this only skips a row whose MAC equals that same
                        ' whitespace string.
                        If (TempMac <> ExcludeMacNum) Then
                            NewRow("SyncMaster") = False
                            ClearedMacs.Add(TempMac)
                        End If
                    Next
                    ' The update and the box flagging run only when at least one row changed. With
                    ' no other masters, nothing is written and True is returned.
                    If (ClearedMacs.Count > 0) Then
                        ' must recalc sync conflicts for boxes
                        Using dbCB As DbCommandBuilder = GetDbCommandBuilder(dbDA)
                            dbDA.UpdateCommand = dbCB.GetUpdateCommand
                            PerformUpdate(dbDA, StrobeTbl)
                        End Using
                        ' The STROBE changes are already saved at this point, so a failure here
                        ' returns False even though the masters were cleared.
                        If Not Boxes_SetUpdateRequired(True, ClearedMacs) Then
                            Result = False
                        End If
                    End If
                End Using
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True when at least one row has this MAC. A query error also returns False, so a
    ''' failure reads the same as "not present".
    ''' </summary>
    Public Function Strobe_Exists(MacNum As String) As Boolean

        Dim SQL As String
        Dim Result As Boolean = False

        Try
            SQL = "SELECT COUNT(*) FROM STROBE WHERE (MacNum='" & FixString(MacNum) & "')"
            If ExecuteIntQuery(SQL) > 0 Then Result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function


    ''' <summary>
    ''' Collects the MAC of every sync-master row into a new set, so a duplicate MAC appears once.
    ''' If an exception is thrown partway through, SyncMacs keeps what was added so far and False is
    ''' returned.
    ''' </summary>
    Public Function Strobe_GetAllMasters(ByRef SyncMacs As HashSet(Of String)) As Boolean

        Dim SQL As String
        Dim Result As Boolean
        Dim TempMac As String

        Try
            Result = True
            SyncMacs = New HashSet(Of String)
            SQL = "SELECT * FROM STROBE WHERE " & BoolCond("SyncMaster", True)
            Using StrobeTbl As DataTable = FillDataTable("STROBE", SQL)
                For Each NewRow As DataRow In StrobeTbl.Rows
                    TempMac = NewRow("MacNum")
                    SyncMacs.Add(TempMac)
                Next
            End Using
            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Loads the first row for the MAC into a new dbStrobe. When no row exists, StrobeRec is left
    ''' as passed in and False is returned.
    ''' </summary>
    Public Function Strobe_GetItem(MacNum As String, ByRef StrobeRec As dbStrobe) As Boolean

        Dim SQL As String
        Dim Result As Boolean
        Dim NewRow As DataRow

        Try
            Result = False
            SQL = "SELECT * FROM STROBE WHERE (MacNum='" & FixString(MacNum) & "')"
            Using StrobeTbl As DataTable = FillDataTable("STROBE", SQL)
                If (StrobeTbl.Rows.Count > 0) Then
                    NewRow = StrobeTbl.Rows(0)
                    StrobeRec = New dbStrobe
                    StrobeRec.MacNum = NewRow("MacNum")
                    ' Values are assigned straight from the row. A DBNull or a failed conversion
                    ' throws, which is caught and returns False, but StrobeRec has already been
                    ' replaced by a partly filled object.
                    StrobeRec.SyncMaster = NewRow("SyncMaster")
                    StrobeRec.StrobeGroup = NewRow("StrobeGroup")
                    StrobeRec.SendAudio = NewRow("SendAudio")
                    StrobeRec.StrobePriority = NewRow("StrobePriority")
                    Result = True
                End If
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Counts sync masters that also have a BOXES row, because the inner join drops STROBE rows
    ''' without one. It leaves out ExcludeMacNum when that is given, and any box meeting the
    ''' sync-leader-conflict condition. It returns 0 on error.
    ''' </summary>
    Public Function Strobe_GetNumSyncMaster(ExcludeMacNum As String) As Integer

        Dim SQL, AddCond As String
        Dim Result As Integer = Nothing

        Try
            Result = 0
            SQL = "SELECT COUNT(*) FROM STROBE AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum WHERE " & BoolCond("A.SyncMaster", True)
            If Not String.IsNullOrWhiteSpace(ExcludeMacNum) Then
                SQL &= " AND (A.MacNum <> '" & FixString(ExcludeMacNum) & "')"
            End If
            ' The condition is built against alias "B", the BOXES side of the join. An empty
            ' string means there is no condition, and then no box is excluded.
            AddCond = DevConds_Build(New DevConditionParams("B", DevConditionTypes.SyncLeaderConflict))
            If (AddCond.Length > 0) Then SQL &= " AND (NOT " & AddCond & ")"
            Result = ExecuteIntQuery(SQL)
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Sets StrobeGroup and SendAudio only when either one differs. Example: stored "G1"/False with
    ''' a request of "G1"/True matches through the SendAudio clause, so 1 row changes and
    ''' RecsChanged is True. A request of "G1"/False matches no row and leaves RecsChanged False,
    ''' yet still returns True.
    ''' </summary>
    Public Function Strobe_SetStrobeGroupVals(StrobeRec As dbStrobe, ByRef RecsChanged As Boolean) As Boolean

        Dim SQL, TempGroup As String

        Try
            RecsChanged = False
            ' The escaped group is used in both the SET and the WHERE clause, so the inequality
            ' test compares the same text that would be written.
            TempGroup = FixString(StrobeRec.StrobeGroup)
            SQL = "UPDATE STROBE SET StrobeGroup='" & TempGroup & "', SendAudio=" & FixBool(StrobeRec.SendAudio) & " WHERE " &
                    "(MacNum='" & FixString(StrobeRec.MacNum) & "') AND ((StrobeGroup <> '" & TempGroup & "') OR " &
                    BoolCond("SendAudio", Not StrobeRec.SendAudio) & ")"
            If (PerformCommand(SQL) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same changed-only pattern for SendAudio alone. True means the statement ran; RecsChanged
    ''' tells a real change apart from a missing MAC or an unchanged value.
    ''' </summary>
    Public Function Strobe_SetSendAudio(MacNum As String, SendAudio As Boolean, ByRef RecsChanged As Boolean) As Boolean

        Dim SQL As String

        Try
            RecsChanged = False
            SQL = "UPDATE STROBE SET SendAudio=" & FixBool(SendAudio) & " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    BoolCond("SendAudio", Not SendAudio)
            If (PerformCommand(SQL) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Priority is an Integer concatenated directly into the SQL. The WHERE clause skips the write
    ''' when the stored priority already equals it.
    ''' </summary>
    Public Function Strobe_SetPriority(MacNum As String, Priority As Integer, ByRef RecsChanged As Boolean) As Boolean

        Dim SQL As String

        Try
            RecsChanged = False
            SQL = "UPDATE STROBE SET StrobePriority=" & Priority & " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND (StrobePriority <> " & Priority & ")"
            If (PerformCommand(SQL) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Changes only this MAC's row. Other masters are not touched here; Strobe_ClearSyncMaster is
    ''' the method that turns them off.
    ''' </summary>
    Public Function Strobe_SetSyncMaster(MacNum As String, SyncMaster As Boolean, ByRef RecsChanged As Boolean) As Boolean

        Dim SQL As String

        Try
            RecsChanged = False
            SQL = "UPDATE STROBE SET SyncMaster=" & FixBool(SyncMaster) & " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    BoolCond("SyncMaster", Not SyncMaster)
            If (PerformCommand(SQL) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True when strobe boxes exist, more of them than conflict boxes, and the sync-master
    ''' count is not exactly one, meaning it is zero or several. Example: 5 strobe boxes and 2
    ''' conflicts give 5 &gt; 2, so 0 or 2 masters return True and 1 master returns False. With 5
    ''' and 5, it returns False.
    ''' </summary>
    Public Function Strobe_SyncConflictsExist() As Boolean

        Dim Result As Boolean = Nothing
        Dim StrobeCount, SyncCount As Integer

        Try
            Result = False
            StrobeCount = Me.Boxes_GetNumForDevCondition(DevConditionTypes.HasStrobeProps)
            If (StrobeCount > 0) Then
                SyncCount = Me.Boxes_GetNumForDevCondition(DevConditionTypes.SyncLeaderConflict)
                If (StrobeCount > SyncCount) Then
                    ' at least one box selected for strobe, and no sync leader
                    If (Me.Strobe_GetNumSyncMaster("") <> 1) Then Result = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Copies every subnet column from dbRow into the existing Rec. Both must be non-null,
    ''' otherwise False is returned and nothing is copied.
    ''' </summary>
    Private Function Subnets_GetRowValues(ByRef dbRow As DataRow, ByRef Rec As dbSubnet) As Boolean

        Dim Result As Boolean = Nothing

        Try
            Result = False
            If ((Not dbRow Is Nothing) And (Not Rec Is Nothing)) Then
                ' A DBNull in any column throws on conversion. The exception is caught and False
                ' returned, with Rec left partly filled up to that column.
                Rec.SubnetID = dbRow("SubnetID")
                Rec.Active = dbRow("Active")
                Rec.Subnet = dbRow("Subnet")
                Rec.Description = dbRow("Description")
                Rec.SeqNum = dbRow("SeqNum")
                Rec.NetMask = dbRow("NetMask")
                Rec.Gateway = dbRow("Gateway")
                Rec.DNS1 = dbRow("DNS1")
                Rec.DNS2 = dbRow("DNS2")
                Rec.CIDR = dbRow("CIDR")
                Rec.LegacySubnet = dbRow("LegacySubnet")
                Rec.LegacySeqNum = dbRow("LegacySeqNum")
                Rec.ScanPrimary = dbRow("ScanPrimary")
                Rec.ScanSecondary = dbRow("ScanSecondary")
                Rec.ScanRouter = dbRow("ScanRouter")
                Rec.UseRangePorts = dbRow("UseRangePorts")
                Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Upserts a subnet keyed by SubnetID, following the same load, modify or create, and
    ''' command-builder path as Strobe_AddEdit. A SubnetID of 0 or less is rejected with False
    ''' before any query runs.
    ''' </summary>
    Public Function Subnets_AddEdit(Rec As dbSubnet) As Boolean

        Dim SQL As String
        Dim Result As Boolean = Nothing
        Dim NewRow As DataRow
        Dim IsAdd As Boolean = Nothing

        Try
            Result = True
            If (Rec.SubnetID <= 0) Then
                Result = False
            Else
                SQL = "SELECT * FROM SUBNETS WHERE SubnetID=" & Rec.SubnetID
                Using SubnetTbl As DataTable = New DataTable("SUBNETS")
                    Using dbDA As DbDataAdapter = GetDbDataAdapter(SQL)
                        dbDA.FillSchema(SubnetTbl, SchemaType.Source)
                        dbDA.Fill(SubnetTbl)
                        If (SubnetTbl.Rows.Count = 0) Then
                            ' add new record...
                            IsAdd = True
                            NewRow = SubnetTbl.NewRow()
                            NewRow("SubnetID") = Rec.SubnetID
                        Else
                            ' edit existing record
                            NewRow = SubnetTbl.Rows(0)
                        End If
                        NewRow("Active") = Rec.Active
                        NewRow("Subnet") = Rec.Subnet
                        NewRow("Description") = Rec.Description
                        NewRow("SeqNum") = Rec.SeqNum
                        NewRow("NetMask") = Rec.NetMask
                        NewRow("Gateway") = Rec.Gateway
                        NewRow("DNS1") = Rec.DNS1
                        NewRow("DNS2") = Rec.DNS2
                        NewRow("CIDR") = Rec.CIDR
                        NewRow("LegacySubnet") = Rec.LegacySubnet
                        NewRow("LegacySeqNum") = Rec.LegacySeqNum
                        NewRow("ScanPrimary") = Rec.ScanPrimary
                        NewRow("ScanSecondary") = Rec.ScanSecondary
                        NewRow("ScanRouter") = Rec.ScanRouter
                        NewRow("UseRangePorts") = Rec.UseRangePorts
                        Using dbCB As DbCommandBuilder = GetDbCommandBuilder(dbDA)
                            If (IsAdd) Then
                                SubnetTbl.Rows.Add(NewRow)
                                dbDA.InsertCommand = dbCB.GetInsertCommand
                            Else
                                dbDA.UpdateCommand = dbCB.GetUpdateCommand
                            End If
                            PerformUpdate(dbDA, SubnetTbl)
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' True when any subnet has Active set to false. A query error gives False, which reads the
    ''' same as all subnets being active.
    ''' </summary>
    Public Function Subnets_AnyInactive() As Boolean

        Dim SQL As String
        Dim Count As Integer = Nothing
        Dim Result As Boolean = Nothing

        Try
            Result = False
            SQL = "SELECT COUNT(*) FROM SUBNETS WHERE " & BoolCond("Active", False)
            Count = ExecuteIntQuery(SQL)
            If (Count > 0) Then Result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' The affected-row count is ignored, so True is returned even when no subnet had this ID. Only
    ''' an exception gives False.
    ''' </summary>
    Public Function Subnets_Delete(SubnetID As Integer) As Boolean

        Dim SQL As String
        Dim Result As Boolean

        Try
            SQL = "DELETE FROM SUBNETS WHERE (SubnetID=" & SubnetID & ")"
            PerformCommand(SQL)
            Result = True
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Removes every subnet row. True means the statement ran without throwing.
    ''' </summary>
    Public Function Subnets_DeleteAll() As Boolean

        Dim SQL As String
        Dim Result As Boolean

        Try
            SQL = "DELETE FROM SUBNETS"
            PerformCommand(SQL)
            Result = True
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' True when no subnet with a different ID has this description. Example: when editing subnet 7
    ''' named "Lab", the result is True if only 7 uses "Lab" and False if subnet 3 uses it too.
    ''' Errors return False, so a failure is treated as not unique.
    ''' </summary>
    Public Function Subnets_DescUnique(Description As String, SubnetID As Integer) As Boolean

        Dim SQL As String
        Dim Count As Integer = Nothing

        Try
            SQL = "SELECT COUNT(*) FROM SUBNETS WHERE (SubnetID <> " & SubnetID & ") AND (Description='" & FixString(Description) & "')"
            Count = ExecuteIntQuery(SQL)
            If (Count = 0) Then Return True Else Return False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' True when another subnet ID already has the same subnet address and mask, with the record's
    ''' own ID left out. Errors return False.
    ''' </summary>
    Public Function Subnets_Exists(SubnetID As Integer, SubnetAddr As String, NetMask As String) As Boolean

        Dim SQL As String
        Dim Result As Boolean = False

        Try
            SQL = "SELECT COUNT(*) FROM SUBNETS WHERE (Subnet='" & FixString(SubnetAddr) & "') AND (NetMask='" & FixString(NetMask) & "') AND (SubnetID <> " & SubnetID & ")"
            If ExecuteIntQuery(SQL) > 0 Then Result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Finds the subnet record that contains the address. The first record that contains it decides
    ''' the outcome. Adjacent records with the same subnet and mask form a group, which is resolved
    ''' by address-range and legacy matches.
    ''' </summary>
    Public Function Subnets_FindForAddress(IPAddr As String, ActiveOnly As Boolean, ByRef LookupRecs As List(Of dbSubnet)) As dbSubnet

        ' IPAddr must be a valid ip address (dotted string)
        ' if params.LookupRecs is Nothing, then we will retrieve a set of subnet records
        ' now also check ranges...
        '   as we loop through:
        '   - keep track of all subnet recs with an address range match (List(Of int))
        '   - keep track of all subnet recs with legacy match
        '   - when get another record where subnet doesn't match, then:
        '       - if we have one addr range match, then that is the record we want
        '       - else if we have at least one legacy match, then that is what we want
        Dim Result As dbSubnet = Nothing
        Dim ndx, ndx2, Limit, IdxMatch1 As Integer
        Dim IPNum As UInt32
        Dim CheckRec, NxtRec As dbSubnet
        Dim GotFirst As Boolean
        Dim TempList As List(Of dbIPRange) = Nothing
        Dim AddrRanges As List(Of Integer)
        Dim Legacy As List(Of Integer)

        Try
            If Not String.IsNullOrWhiteSpace(IPAddr) Then
                ' When no list is supplied, it is loaded here and handed back through ByRef. The
                ' caller can then reuse it, together with its cached computed values and ranges. A
                ' failed load clears the list, and Nothing is returned.
                If (LookupRecs Is Nothing) Then
                    If Not Subnets_GetAllForLookup(LookupRecs, ActiveOnly) Then
                        If (LookupRecs IsNot Nothing) Then LookupRecs.Clear()
                    End If
                End If
                If (Not LookupRecs Is Nothing) Then
                    If (LookupRecs.Count > 0) Then
                        Limit = LookupRecs.Count - 1
                        ' The address is converted to a number for the subnet and range tests. A
                        ' result of 0 skips the whole search, so Nothing is returned.
                        IPNum = Nortavio.Common.IPSupport.IPStringToUInt32(IPAddr)
                        If (IPNum > 0) Then
                            ' before attempting a best match, we must ensure that both the
                            ' subnet mask and the subnet address have been computed
                            For ndx = 0 To Limit
                                CheckRec = LookupRecs(ndx)
                                ' ActiveOnly skips inactive records in this outer loop even when
                                ' the caller supplied the list.
                                If (Not ActiveOnly) Or CheckRec.Active Then
                                    ' Address values are computed at most once per record.
                                    ' ComputeFailed stops a repeat attempt, and such a record can
                                    ' never match.
                                    If Not CheckRec.ValuesComputed AndAlso Not CheckRec.ComputeFailed Then
                                        CheckRec.ComputeAddressValues()
                                    End If
                                    If CheckRec.ValuesComputed AndAlso (CheckRec.AddressOnSubnet(IPNum)) Then
                                        ' GotFirst ends the outer loop after this first containing
                                        ' record even when its group resolves to no match, so
                                        ' later records are never tried.
                                        GotFirst = True
                                        If (ndx = Limit) Then
                                            Result = CheckRec
                                        Else
                                            NxtRec = LookupRecs(ndx + 1)
                                            ' When the next record has a different subnet or mask,
                                            ' this record is alone in its group and is taken
                                            ' without any range or legacy test.
                                            If (CheckRec.Subnet <> NxtRec.Subnet) Or (CheckRec.NetMask <> NxtRec.NetMask) Then
                                                Result = CheckRec
                                            Else
                                                AddrRanges = New List(Of Integer)
                                                Legacy = New List(Of Integer)
                                                ' loop through the next sub-net recs until they aren't the same as this rec
                                                ' for each could also be an addr range match and/or an legacy match
                                                For ndx2 = ndx To Limit
                                                    NxtRec = LookupRecs(ndx2)
                                                    If (CheckRec.Subnet <> NxtRec.Subnet) Or (CheckRec.NetMask <> NxtRec.NetMask) Then Exit For
                                                    If Not NxtRec.ValuesComputed AndAlso Not NxtRec.ComputeFailed Then
                                                        NxtRec.ComputeAddressValues()
                                                    End If
                                                    If (NxtRec.ValuesComputed) AndAlso (NxtRec.AddressOnSubnet(IPNum)) Then
                                                        ' also note the values for address ranges, if they exists
                                                        If (NxtRec.DefinedRanges Is Nothing) Then
                                                            TempList = Nothing
                                                            If IPRanges_GetAll(NxtRec.SubnetID, TempList) Then
                                                                NxtRec.DefinedRanges = TempList
                                                            Else
                                                                NxtRec.DefinedRanges = New List(Of dbIPRange)
                                                            End If
                                                        End If

                                                        If NxtRec.AddressInRanges(IPNum) Then AddrRanges.Add(ndx2)
                                                        If NxtRec.AddressForLegacy(IPAddr) Then Legacy.Add(ndx2)
                                                    End If
                                                Next
                                                ' Example group with indices 4, 5 and 6: ranges [5]
                                                ' pick 5; no ranges and legacy [5, 6] pick 5; ranges
                                                ' [4, 6] and legacy [6] pick 6; ranges [4, 6] and
                                                ' legacy [5] give Nothing, as do two empty lists.
                                                If AddrRanges.Count = 1 Then
                                                    ' have to have exactly one address range match.  Too confusing
                                                    '   to have more than one
                                                    IdxMatch1 = AddrRanges(0)
                                                    Result = LookupRecs(IdxMatch1)
                                                ElseIf Legacy.Count > 0 Then
                                                    IdxMatch1 = Legacy(0)
                                                    If AddrRanges.Count = 0 Then
                                                        ' use the 1st legacy match
                                                        Result = LookupRecs(IdxMatch1)
                                                    ElseIf AddrRanges.Contains(IdxMatch1) Then
                                                        ' the legacy match matched an addr range too, so use it
                                                        Result = LookupRecs(IdxMatch1)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    If GotFirst Then Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Overload that returns all subnets, or only the active ones, with SubnetSortTypes.None.
    ''' </summary>
    Public Function Subnets_GetAll(ByRef SubnetRecs As List(Of dbSubnet), ActiveOnly As Boolean) As Boolean

        Return Subnets_GetAll(SubnetRecs, ActiveOnly, SubnetSortTypes.None)

    End Function

End Class
