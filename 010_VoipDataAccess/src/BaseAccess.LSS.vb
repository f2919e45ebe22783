Imports System.Data.Common
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDataAccess.DataItemsLSS
Imports VoipDeviceInfo.LSSDevice

''' <summary>
''' LSS device data: properties, endpoint numbers, accessories and their resources (inputs, relays,
''' audio inputs and outputs, NACs, zone annunciators), their audio group memberships, audio files
''' and scenarios. Every table is keyed by the device's MacNum; resources also by AccessoryNum (0 is
''' the device's own board) and their 1-based ResourceIndex. Values reach the SQL as parameters.
''' </summary>
Partial Public Class BaseAccess
    Inherits AccessHost

#Region "LSS support"

    ''' <summary>
    ''' Tables holding one kind of resource each, by LSSDeviceInfo.LSSResourceTypes.
    ''' </summary>
    Private Shared ReadOnly LssResourceTables As New Dictionary(Of Integer, String) From {
        {LSSDeviceInfo.LSSResourceTypes.Input, "LSSINPUTS"},
        {LSSDeviceInfo.LSSResourceTypes.Relay, "LSSRELAYS"},
        {LSSDeviceInfo.LSSResourceTypes.AudioInput, "LSSAUDIOINPUTS"},
        {LSSDeviceInfo.LSSResourceTypes.AudioOutput, "LSSAUDIOOUTPUTS"},
        {LSSDeviceInfo.LSSResourceTypes.NAC, "NACS"},
        {LSSDeviceInfo.LSSResourceTypes.ZoneAnnunciator, "ZONEANNUNCIATORS"}}

    ''' <summary>
    ''' Positional parameters for SQL whose ? marks follow Values in order.
    ''' </summary>
    Private Function Lss_Params(ParamArray Values() As Object) As List(Of DbParameter)
        ' Each value becomes a parameter named @P0, @P1 and so on. With ? marks only the order
        ' binds, so the names carry no meaning and Values must follow the marks in the text. For
        ' example, Lss_Params(MacNum, 2, 5) fills "(MacNum=?) AND (AccessoryNum=?) AND
        ' (ResourceIndex=?)" with MacNum, 2 and 5. Called with no arguments, it gives an empty
        ' list for a query that has no marks.
        Dim Params As New List(Of DbParameter)
        For Index As Integer = 0 To Values.Length - 1
            Params.Add(GetDbParameter("@P" & Index, Values(Index)))
        Next
        Return Params
    End Function

    ''' <summary>
    ''' Runs a SELECT whose ? marks take Params and returns its rows.
    ''' </summary>
    Private Function Lss_FillTable(TableName As String, SQL As String, Params As List(Of DbParameter)) As DataTable
        ' The returned table belongs to the caller. Every caller here wraps it in Using; the
        ' adapter lives only for the fill.
        Dim Tbl As New DataTable(TableName)
        Using dbDA As DbDataAdapter = GetDbDataAdapter(SQL)
            ' AddRange keeps the list order, and that order is how the ? marks are matched.
            dbDA.SelectCommand.Parameters.AddRange(Params.ToArray)
            dbDA.Fill(Tbl)
        End Using
        Return Tbl
    End Function

    ''' <summary>
    ''' Inserts one row of Values (column name to value). True when the row was written.
    ''' </summary>
    Private Function Lss_Insert(TableName As String, Values As Dictionary(Of String, Object)) As Boolean
        ' Builds the statement from the dictionary. For example, {MacNum, AccessoryNum} gives
        ' "INSERT INTO T ([MacNum], [AccessoryNum]) VALUES (?,?)" with the two values bound in
        ' that order.
        Dim Cols As New List(Of String)
        Dim Marks As New List(Of String)
        Dim Params As New List(Of DbParameter)
        For Each Item As KeyValuePair(Of String, Object) In Values
            ' The brackets let a column name that is also an SQL word be written as it stands.
            Cols.Add("[" & Item.Key & "]")
            Marks.Add("?")
            ' All three lists grow in the same pass, so the nth column, nth mark and nth parameter
            ' line up whatever order the dictionary yields its items in.
            Params.Add(GetDbParameter("@" & Item.Key, Item.Value))
        Next
        Dim SQL As String = "INSERT INTO " & TableName & " (" & String.Join(", ", Cols) & ") VALUES (" & String.Join(",", Marks) & ")"
        ' True only when exactly one row was affected; any other count gives False.
        ' LssResource_AddAll and LssGroupMemList_Add fold that into their result. Exceptions from
        ' PerformCommand are not caught here and reach those callers' Catch blocks.
        Return (PerformCommand(SQL, Params) = 1)
    End Function

    ''' <summary>
    ''' Inserts or updates the row found by Keys (column name to value), writing Values into it.
    ''' FillSchema gives the table its key, so the command builder can update the row it found.
    ''' </summary>
    Private Function Lss_AddEditRow(TableName As String, Keys As Dictionary(Of String, Object), Values As Dictionary(Of String, Object)) As Boolean
        ' Keys must hold at least one column, or the WHERE clause would be left with no condition.
        ' Every caller passes MacNum at least.
        Dim Conds As New List(Of String)
        Dim IsAdd As Boolean = False
        Dim NewRow As DataRow

        For Each Item As KeyValuePair(Of String, Object) In Keys
            Conds.Add("(" & Item.Key & "=?)")
        Next
        ' With Keys {MacNum, AccessoryNum} this reads "SELECT * FROM ACCESSORIES WHERE (MacNum=?)
        ' AND (AccessoryNum=?)".
        Dim SQL As String = "SELECT * FROM " & TableName & " WHERE " & String.Join(" AND ", Conds)
        Using Tbl As DataTable = New DataTable(TableName)
            Using dbDA As DbDataAdapter = GetDbDataAdapter(SQL)
                ' The same Keys dictionary is walked again, unchanged, so the parameters come in
                ' the same order as the conditions built above.
                For Each Item As KeyValuePair(Of String, Object) In Keys
                    dbDA.SelectCommand.Parameters.Add(GetDbParameter("@" & Item.Key, Item.Value))
                Next
                ' The schema is loaded before the rows, so the table already has its typed columns
                ' when NewRow is built below.
                dbDA.FillSchema(Tbl, SchemaType.Source)
                dbDA.Fill(Tbl)
                ' When no row matches, a new row is made with the key columns set, so the inserted
                ' row is one the same search would find. Otherwise only the first matching row is
                ' edited, and any further matches are left as they are.
                If (Tbl.Rows.Count = 0) Then
                    ' add new record...
                    IsAdd = True
                    NewRow = Tbl.NewRow()
                    For Each Item As KeyValuePair(Of String, Object) In Keys
                        NewRow(Item.Key) = Item.Value
                    Next
                Else
                    ' edit existing record
                    NewRow = Tbl.Rows(0)
                End If
                ' Key columns are skipped, so an edit never rewrites the columns the row was found
                ' by. The resource AddEdit methods pass Values that repeat MacNum, AccessoryNum
                ' and ResourceIndex, and those are dropped here. Every other name in Values must
                ' be a column of the table, or the row indexer throws.
                For Each Item As KeyValuePair(Of String, Object) In Values
                    If Not Keys.ContainsKey(Item.Key) Then NewRow(Item.Key) = Item.Value
                Next
                ' The builder takes its commands from the SELECT and the loaded schema. Only the
                ' command for the case at hand is set. The new row has to be added to Tbl first so
                ' it is pending as added, while the edited row is already in Tbl and changed by
                ' the assignments above.
                Using dbCB As DbCommandBuilder = GetDbCommandBuilder(dbDA)
                    If (IsAdd) Then
                        Tbl.Rows.Add(NewRow)
                        dbDA.InsertCommand = dbCB.GetInsertCommand
                    Else
                        dbDA.UpdateCommand = dbCB.GetUpdateCommand
                    End If
                    PerformUpdate(dbDA, Tbl)
                End Using
            End Using
        End Using
        ' This is reached whenever nothing threw, so the result says nothing about the row count.
        ' Failures reach the public callers as exceptions, which they catch and turn into False.
        Return True
    End Function

    ''' <summary>
    ''' The columns every resource table shares, from the dbLSSResource fields.
    ''' </summary>
    Private Function LssResource_Values(Rec As dbLSSResource) As Dictionary(Of String, Object)
        ' The key columns are included so that an insert through LssResource_AddAll writes them.
        ' The per-type _Values functions add their own columns to this dictionary.
        Return New Dictionary(Of String, Object) From {
            {"MacNum", Rec.MacNum}, {"AccessoryNum", Rec.AccessoryNum}, {"ResourceIndex", Rec.ResourceIndex},
            {"DialCode", Rec.DialCode}, {"Description", Rec.Description}}
    End Function

    ''' <summary>
    ''' Reads the shared columns back. CStr and CInt throw on a DBNull column, and the calling
    ''' GetItem turns that into False.
    ''' </summary>
    Private Sub LssResource_Fill(Rec As dbLSSResource, dr As DataRow)
        Rec.MacNum = CStr(dr("MacNum"))
        Rec.AccessoryNum = CInt(dr("AccessoryNum"))
        Rec.ResourceIndex = CInt(dr("ResourceIndex"))
        Rec.DialCode = CStr(dr("DialCode"))
        Rec.Description = CStr(dr("Description"))
    End Sub

    ''' <summary>
    ''' Inserts every record of Recs with the columns GetValues gives. True only when all were
    ''' written; an empty list writes nothing and gives True.
    ''' </summary>
    Private Function LssResource_AddAll(TableName As String, Recs As IEnumerable(Of dbLSSResource), GetValues As Func(Of dbLSSResource, Dictionary(Of String, Object))) As Boolean
        ' A failed insert lowers Result but does not stop the loop, so later records are still
        ' tried. An exception ends the loop and gives False; rows inserted before it are not
        ' removed here.
        Try
            Dim Result As Boolean = True
            If Recs IsNot Nothing Then
                For Each Rec As dbLSSResource In Recs
                    ' GetValues casts each record to the table's own subtype, so a record of
                    ' another subtype throws here and ends the loop through the Catch.
                    If Not Lss_Insert(TableName, GetValues(Rec)) Then Result = False
                Next
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates one resource row. An empty MacNum writes nothing and gives False.
    ''' </summary>
    Private Function LssResource_AddEdit(TableName As String, Rec As dbLSSResource, Values As Dictionary(Of String, Object)) As Boolean
        Try
            ' Len of a Nothing string is 0, so a missing MacNum is refused the same way as an
            ' empty one.
            If (Rec Is Nothing) OrElse (Len(Rec.MacNum) = 0) Then Return False
            ' MacNum, AccessoryNum and ResourceIndex together identify one resource. They also
            ' appear in Values but are used only as the search.
            Dim Keys As New Dictionary(Of String, Object) From {
                {"MacNum", Rec.MacNum}, {"AccessoryNum", Rec.AccessoryNum}, {"ResourceIndex", Rec.ResourceIndex}}
            Return Lss_AddEditRow(TableName, Keys, Values)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The row of one resource, or Nothing when the resource has none.
    ''' </summary>
    Private Function LssResource_GetRow(TableName As String, MacNum As String, AccessoryNum As Integer, ResourceIndex As Integer) As DataRow
        ' At most one row is expected. If more than one matches, only the first is returned.
        Dim SQL As String = "SELECT * FROM " & TableName & " WHERE (MacNum=?) AND (AccessoryNum=?) AND (ResourceIndex=?)"
        Using Tbl As DataTable = Lss_FillTable(TableName, SQL, Lss_Params(MacNum, AccessoryNum, ResourceIndex))
            If Tbl.Rows.Count > 0 Then Return Tbl.Rows(0)
        End Using
        Return Nothing
    End Function

#End Region

#Region "LSS properties and endpoint numbers"

    ''' <summary>
    ''' Inserts or updates the LSSPROPERTIES row of Rec.MacNum. An empty MacNum gives False.
    ''' </summary>
    Public Function LssProperties_AddEdit(Rec As dbLSSProperty) As Boolean
        Try
            ' MacNum is the only key. Every column listed in Values is written both when the row
            ' is inserted and when it is updated.
            If (Rec Is Nothing) OrElse (Len(Rec.MacNum) = 0) Then Return False
            Dim Values As New Dictionary(Of String, Object) From {
                {"PanelInterface", Rec.PanelInterface}, {"PanelProtocol", Rec.PanelProtocol}, {"PanelIP", Rec.PanelIP},
                {"PanelPort", Rec.PanelPort}, {"PanelSerialFormat", Rec.PanelSerialFormat}, {"EvacAllMsgID", Rec.EvacAllMsgID},
                {"EvacAllAudioGrp", Rec.EvacAllAudioGrp}, {"TrackPanelSilence", Rec.TrackPanelSilence},
                {"PulseFACPSilenceRelay", Rec.PulseFACPSilenceRelay}, {"UseTamperSwitch", Rec.UseTamperSwitch},
                {"UseKeyDisableSwitch", Rec.UseKeyDisableSwitch}, {"EndpointFunction", Rec.EndpointFunction},
                {"StopStreamOnPage", Rec.StopStreamOnPage}, {"DisableManPageOnACFail", Rec.DisableManPageOnACFail},
                {"CtrlPriority", Rec.CtrlPriority}, {"CtrlRequestTimeout", Rec.CtrlRequestTimeout}, {"PrimACU", Rec.PrimACU},
                {"DisplayAllEvents", Rec.DisplayAllEvents}}
            ' Only MacNum forms the search, so each box has at most one properties row written
            ' through here.
            Return Lss_AddEditRow("LSSPROPERTIES", New Dictionary(Of String, Object) From {{"MacNum", Rec.MacNum}}, Values)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rec is replaced only when the box has a row; otherwise False is returned.
    ''' </summary>
    Public Function LssProperties_GetItem(MacNum As String, ByRef Rec As dbLSSProperty) As Boolean
        Try
            ' Rec is left as the caller passed it when no row matches.
            Using Tbl As DataTable = Lss_FillTable("LSSPROPERTIES", "SELECT * FROM LSSPROPERTIES WHERE (MacNum=?)", Lss_Params(MacNum))
                If Tbl.Rows.Count = 0 Then Return False
                Dim dr As DataRow = Tbl.Rows(0)
                ' Rec is replaced before the columns are converted. If a conversion throws, for
                ' example on a DBNull, Rec is already a new, partly filled record while False is
                ' returned.
                Rec = New dbLSSProperty
                Rec.MacNum = CStr(dr("MacNum"))
                Rec.PanelInterface = CInt(dr("PanelInterface"))
                Rec.PanelProtocol = CInt(dr("PanelProtocol"))
                Rec.PanelIP = CStr(dr("PanelIP"))
                Rec.PanelPort = CInt(dr("PanelPort"))
                Rec.PanelSerialFormat = CStr(dr("PanelSerialFormat"))
                Rec.EvacAllMsgID = CInt(dr("EvacAllMsgID"))
                Rec.EvacAllAudioGrp = CStr(dr("EvacAllAudioGrp"))
                Rec.TrackPanelSilence = CBool(dr("TrackPanelSilence"))
                Rec.PulseFACPSilenceRelay = CBool(dr("PulseFACPSilenceRelay"))
                Rec.UseTamperSwitch = CBool(dr("UseTamperSwitch"))
                Rec.UseKeyDisableSwitch = CBool(dr("UseKeyDisableSwitch"))
                Rec.EndpointFunction = CInt(dr("EndpointFunction"))
                Rec.StopStreamOnPage = CBool(dr("StopStreamOnPage"))
                Rec.DisableManPageOnACFail = CBool(dr("DisableManPageOnACFail"))
                Rec.CtrlPriority = CInt(dr("CtrlPriority"))
                Rec.CtrlRequestTimeout = CInt(dr("CtrlRequestTimeout"))
                Rec.PrimACU = CStr(dr("PrimACU"))
                Rec.DisplayAllEvents = CBool(dr("DisplayAllEvents"))
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates the endpoint number of Rec.MacNum. An empty MacNum gives False.
    ''' </summary>
    Public Function LssModuleNum_AddEdit(Rec As dbLSSModuleNum) As Boolean
        Try
            ' The endpoint number is the only column written; MacNum alone finds the row.
            If (Rec Is Nothing) OrElse (Len(Rec.MacNum) = 0) Then Return False
            Return Lss_AddEditRow("LSSMODULENUM", New Dictionary(Of String, Object) From {{"MacNum", Rec.MacNum}},
                                  New Dictionary(Of String, Object) From {{"EndPointNum", Rec.EndPointNum}})
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The endpoint number of every box that has one, by MacNum.
    ''' </summary>
    Public Function LssModuleNum_GetEndpoints(ByRef Endpoints As Dictionary(Of String, Integer)) As Boolean
        Try
            ' Endpoints is replaced first, so the caller always gets a dictionary. It may be
            ' partly filled if the read throws midway.
            Endpoints = New Dictionary(Of String, Integer)
            ' Lss_Params() with no values gives the empty parameter list this unfiltered query
            ' needs.
            Using Tbl As DataTable = Lss_FillTable("LSSMODULENUM", "SELECT MacNum, EndPointNum FROM LSSMODULENUM", Lss_Params())
                For Each dr As DataRow In Tbl.Rows
                    ' Because the indexer assigns, a MacNum found twice keeps the later row's
                    ' number instead of throwing.
                    Endpoints(CStr(dr("MacNum"))) = CInt(dr("EndPointNum"))
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the dial code of every resource of the box from its endpoint number, accessory and
    ''' index (LSSDialCodeSupport.BuildLSSDialCode). A box without a valid endpoint number keeps its
    ''' codes. DidUpdate tells whether any code changed.
    ''' </summary>
    Public Function LssModuleNum_SynchResourceCodes(MacNum As String, ByRef DidUpdate As Boolean) As Boolean
        Try
            ' DidUpdate is cleared first, so every early return reports no change.
            DidUpdate = False
            Dim EndPointNum As Integer = ExecuteIntQuery("SELECT EndPointNum FROM LSSMODULENUM WHERE (MacNum=?)", Lss_Params(MacNum))
            ' Outside LSS_ENDPOINT_MIN..LSS_ENDPOINT_MAX the method succeeds without touching
            ' anything. So True with DidUpdate False means either nothing differed or the box has
            ' no usable endpoint.
            If (EndPointNum < LSSDialCodeSupport.LSS_ENDPOINT_MIN) Or (EndPointNum > LSSDialCodeSupport.LSS_ENDPOINT_MAX) Then Return True

            ' Walks all six tables of LssResourceTables. Group memberships carry no dial code, and
            ' scenario entries are synched by ScenarioEntrys_SynchDialCodes.
            For Each TableName As String In LssResourceTables.Values
                Dim SQL As String = "SELECT MacNum, AccessoryNum, ResourceIndex, DialCode FROM " & TableName & " WHERE (MacNum=?)"
                Using Tbl As DataTable = Lss_FillTable(TableName, SQL, Lss_Params(MacNum))
                    For Each dr As DataRow In Tbl.Rows
                        Dim AccessoryNum As Integer = CInt(dr("AccessoryNum"))
                        Dim ResourceIndex As Integer = CInt(dr("ResourceIndex"))
                        ' An empty built code is taken as no code and skipped, and a code equal to
                        ' the stored one is skipped too. So only rows whose stored code differs
                        ' are written.
                        Dim NewCode As String = LSSDialCodeSupport.BuildLSSDialCode(EndPointNum, AccessoryNum, ResourceIndex)
                        If (Len(NewCode) > 0) AndAlso (NewCode <> CStr(dr("DialCode"))) Then
                            SQL = "UPDATE " & TableName & " SET DialCode=? WHERE (MacNum=?) AND (AccessoryNum=?) AND (ResourceIndex=?)"
                            ' The update is keyed by the same three columns the row was read with.
                            ' DidUpdate is set only when the database reports a changed row.
                            If PerformCommand(SQL, Lss_Params(NewCode, MacNum, AccessoryNum, ResourceIndex)) > 0 Then DidUpdate = True
                        End If
                    Next
                End Using
            Next
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Accessories"

    ''' <summary>
    ''' Inserts or updates the accessory at Rec.AccessoryNum of Rec.MacNum. TypeLabel is not stored.
    ''' </summary>
    Public Function Accessories_AddEdit(Rec As dbAccessory) As Boolean
        Try
            If (Rec Is Nothing) OrElse (Len(Rec.MacNum) = 0) Then Return False
            ' MacNum and AccessoryNum find the row. Only the programmed and detected types are
            ' written.
            Return Lss_AddEditRow("ACCESSORIES",
                                  New Dictionary(Of String, Object) From {{"MacNum", Rec.MacNum}, {"AccessoryNum", Rec.AccessoryNum}},
                                  New Dictionary(Of String, Object) From {{"AccessoryType", Rec.AccessoryType}, {"DetectedType", Rec.DetectedType}})
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the accessory record only; AccessoryResources_Remove removes its resources.
    ''' </summary>
    Public Function Accessories_Delete(MacNum As String, AccessoryNum As Integer) As Boolean
        Try
            ' The affected count is ignored, so deleting an accessory that does not exist still
            ' gives True.
            PerformCommand("DELETE FROM ACCESSORIES WHERE (MacNum=?) AND (AccessoryNum=?)", Lss_Params(MacNum, AccessoryNum))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The box's accessories in address order. TypeLabel is the Tag of the programmed type, or
    ''' empty when the type is not in ACCESSORYTYPES.
    ''' </summary>
    Public Function Accessories_GetAll(MacNum As String, ByRef Recs As List(Of dbAccessory)) As Boolean
        Try
            Recs = New List(Of dbAccessory)
            ' The LEFT JOIN keeps accessories whose type has no ACCESSORYTYPES row. Their Tag
            ' comes back as DBNull, which the loop checks before converting.
            Dim SQL As String = "SELECT A.MacNum, A.AccessoryNum, A.AccessoryType, A.DetectedType, T.Tag FROM ACCESSORIES AS A " &
                "LEFT JOIN ACCESSORYTYPES AS T ON (T.AccessoryType=A.AccessoryType) WHERE (A.MacNum=?) ORDER BY A.AccessoryNum"
            Using Tbl As DataTable = Lss_FillTable("ACCESSORIES", SQL, Lss_Params(MacNum))
                For Each dr As DataRow In Tbl.Rows
                    Dim Rec As New dbAccessory
                    Rec.MacNum = CStr(dr("MacNum"))
                    Rec.AccessoryNum = CInt(dr("AccessoryNum"))
                    Rec.AccessoryType = CInt(dr("AccessoryType"))
                    Rec.DetectedType = CInt(dr("DetectedType"))
                    If Not IsDBNull(dr("Tag")) Then Rec.TypeLabel = CStr(dr("Tag"))
                    Recs.Add(Rec)
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On failure the caller gets an empty list rather than the rows read before the error.
            Recs = New List(Of dbAccessory)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The box's accessories keyed by their address.
    ''' </summary>
    Public Function Accessories_GetAllForBox(MacNum As String, ByRef Recs As Dictionary(Of Integer, dbAccessory)) As Boolean
        Dim List As List(Of dbAccessory) = Nothing
        ' Recs is set before the read, so a failure still leaves the caller an empty dictionary.
        Recs = New Dictionary(Of Integer, dbAccessory)
        If Not Accessories_GetAll(MacNum, List) Then Return False
        For Each Rec As dbAccessory In List
            ' Assigning by index means a repeated AccessoryNum keeps the later record.
            Recs(Rec.AccessoryNum) = Rec
        Next
        Return True
    End Function

    ''' <summary>
    ''' For each accessory of the box, the number of resource tabs of ResourceType it needs: its
    ''' highest resource index of that type, since indexes need not be continuous (0 when it has none).
    ''' </summary>
    Public Function AccessoryResources_GetNeededNums(MacNum As String, ResourceType As Integer, ByRef Res As Dictionary(Of Integer, Integer)) As Boolean
        Try
            Res = New Dictionary(Of Integer, Integer)
            ' An unknown ResourceType gives False with Res empty, before any SQL is built. The
            ' table name is taken only from LssResourceTables.
            If Not LssResourceTables.ContainsKey(ResourceType) Then Return False
            ' For each accessory row of the box, the subquery takes MAX(ResourceIndex) from that
            ' type's table for the same box and accessory. With stored indexes 1, 2 and 5, NeedNum
            ' is 5; with no rows, MAX yields NULL.
            Dim SQL As String = "SELECT A.AccessoryNum, (SELECT MAX(R.ResourceIndex) FROM " & LssResourceTables(ResourceType) & " AS R " &
                "WHERE (R.MacNum=A.MacNum) AND (R.AccessoryNum=A.AccessoryNum)) AS NeedNum FROM ACCESSORIES AS A WHERE (A.MacNum=?)"
            Using Tbl As DataTable = Lss_FillTable("ACCESSORIES", SQL, Lss_Params(MacNum))
                For Each dr As DataRow In Tbl.Rows
                    ' NULL becomes 0. Only accessories with an ACCESSORIES row are reported, so
                    ' resources stored under an AccessoryNum that has no such row never appear in
                    ' Res.
                    Res(CInt(dr("AccessoryNum"))) = If(IsDBNull(dr("NeedNum")), 0, CInt(dr("NeedNum")))
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every resource of one accessory, and their group memberships.
    ''' </summary>
    Public Function AccessoryResources_Remove(MacNum As String, AccessoryNum As Integer) As Boolean
        Try
            ' Each resource table gets its own DELETE call, and the memberships go last. An
            ' exception in any call returns False after the calls before it have run.
            For Each TableName As String In LssResourceTables.Values
                PerformCommand("DELETE FROM " & TableName & " WHERE (MacNum=?) AND (AccessoryNum=?)", Lss_Params(MacNum, AccessoryNum))
            Next
            ' Memberships are matched by box and accessory only, so rows of every ResourceType go
            ' at once.
            PerformCommand("DELETE FROM LSSGROUPMEMLIST WHERE (MacNum=?) AND (AccessoryNum=?)", Lss_Params(MacNum, AccessoryNum))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared reader for the public type lookups. Nothing reads every type; a value adds a one-mark
    ''' filter and replaces the empty parameter list to match it.
    ''' </summary>
    Private Function AccessoryTypes_Read(ByRef Recs As List(Of dbAccessoryType), AccessoryType As Integer?) As Boolean
        Try
            Recs = New List(Of dbAccessoryType)
            Dim SQL As String = "SELECT * FROM ACCESSORYTYPES"
            Dim Params As List(Of DbParameter) = Lss_Params()
            If AccessoryType.HasValue Then
                SQL &= " WHERE (AccessoryType=?)"
                Params = Lss_Params(AccessoryType.Value)
            End If
            ' ORDER BY is appended after the optional WHERE, so it stays last in both forms of the
            ' query.
            Using Tbl As DataTable = Lss_FillTable("ACCESSORYTYPES", SQL & " ORDER BY AccessoryType", Params)
                For Each dr As DataRow In Tbl.Rows
                    Dim Rec As New dbAccessoryType
                    Rec.AccessoryType = CInt(dr("AccessoryType"))
                    ' Tag and Description are converted with CStr, so a DBNull there throws and
                    ' the read gives False.
                    Rec.Tag = CStr(dr("Tag"))
                    Rec.Description = CStr(dr("Description"))
                    Rec.IsExpansion = CBool(dr("IsExpansion"))
                    Rec.Inputs = CInt(dr("Inputs"))
                    Rec.Relays = CInt(dr("Relays"))
                    Rec.AudioInputs = CInt(dr("AudioInputs"))
                    Rec.AudioOutputs = CInt(dr("AudioOutputs"))
                    Rec.Nacs = CInt(dr("Nacs"))
                    Rec.ZoneAnnunciators = CInt(dr("ZoneAnnunciators"))
                    Recs.Add(Rec)
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All accessory types in type order.
    ''' </summary>
    Public Function AccessoryTypes_GetAll(ByRef Types As List(Of dbAccessoryType)) As Boolean
        ' Nothing becomes an Integer? with no value, so no filter is added.
        Return AccessoryTypes_Read(Types, Nothing)
    End Function

    ''' <summary>
    ''' All accessory types keyed by their type.
    ''' </summary>
    Public Function AccessoryTypes_GetAll(ByRef Types As Dictionary(Of Integer, dbAccessoryType)) As Boolean
        Dim List As List(Of dbAccessoryType) = Nothing
        ' Types is replaced before the read, so a failed read leaves the caller an empty
        ' dictionary.
        Types = New Dictionary(Of Integer, dbAccessoryType)
        If Not AccessoryTypes_Read(List, Nothing) Then Return False
        For Each Rec As dbAccessoryType In List
            Types(Rec.AccessoryType) = Rec
        Next
        Return True
    End Function

    ''' <summary>
    ''' Rec is replaced only when the type exists; otherwise False is returned.
    ''' </summary>
    Public Function AccessoryTypes_GetItem(AccessoryType As Integer, ByRef Rec As dbAccessoryType) As Boolean
        Dim List As List(Of dbAccessoryType) = Nothing
        ' OrElse stops before List.Count when the read failed. A read that worked but found no
        ' such type also gives False and leaves Rec untouched.
        If Not AccessoryTypes_Read(List, AccessoryType) OrElse List.Count = 0 Then Return False
        ' The query filtered on the type, so the first row is the one asked for.
        Rec = List(0)
        Return True
    End Function

#End Region

#Region "Resources"

    ''' <summary>
    ''' DirectCast makes this work only for dbLSSInput records. The parameter is typed as
    ''' dbLSSResource so it fits the Func that LssResource_AddAll takes.
    ''' </summary>
    Private Function LssInputs_Values(Rec As dbLSSResource) As Dictionary(Of String, Object)
        Dim Item As dbLSSInput = DirectCast(Rec, dbLSSInput)
        Dim Values As Dictionary(Of String, Object) = LssResource_Values(Item)
        Values.Add("InputMode", Item.InputMode)
        Values.Add("AlarmZone", Item.AlarmZone)
        Return Values
    End Function

    Public Function LssInputs_Add(Recs As List(Of dbLSSInput)) As Boolean
        ' A List(Of dbLSSInput) passes as IEnumerable(Of dbLSSResource) through covariance. The
        ' other resource _Add methods rely on the same conversion.
        Return LssResource_AddAll("LSSINPUTS", Recs, AddressOf LssInputs_Values)
    End Function

    Public Function LssInputs_AddEdit(Rec As dbLSSInput) As Boolean
        ' Values is built from Rec before LssResource_AddEdit checks MacNum. The key columns
        ' inside it are dropped by Lss_AddEditRow.
        Return LssResource_AddEdit("LSSINPUTS", Rec, LssInputs_Values(Rec))
    End Function

    ''' <summary>
    ''' Rec is replaced only when the resource has a row; otherwise False is returned. The other
    ''' resource GetItem methods behave the same way.
    ''' </summary>
    Public Function LssInputs_GetItem(MacNum As String, AccessoryNum As Integer, ResourceIndex As Integer, ByRef Rec As dbLSSInput) As Boolean
        Try
            ' Nothing means no row has all three keys, and Rec is left as the caller passed it.
            Dim dr As DataRow = LssResource_GetRow("LSSINPUTS", MacNum, AccessoryNum, ResourceIndex)
            If dr Is Nothing Then Return False
            ' The shared columns come from LssResource_Fill, then the input's own columns. A
            ' DBNull in any of them throws after Rec was replaced, and False is returned.
            Rec = New dbLSSInput
            LssResource_Fill(Rec, dr)
            Rec.InputMode = CInt(dr("InputMode"))
            Rec.AlarmZone = CInt(dr("AlarmZone"))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The two scenario IDs are stored as plain numbers. Nothing here checks that they name
    ''' scenarios in SCENARIOS.
    ''' </summary>
    Private Function LssRelays_Values(Rec As dbLSSResource) As Dictionary(Of String, Object)
        Dim Item As dbLSSRelay = DirectCast(Rec, dbLSSRelay)
        Dim Values As Dictionary(Of String, Object) = LssResource_Values(Item)
        Values.Add("RelayMode", Item.RelayMode)
        Values.Add("ActivateScenarioID", Item.ActivateScenarioID)
        Values.Add("TrackScenario", Item.TrackScenario)
        Values.Add("PulseSecs", Item.PulseSecs)
        Values.Add("OffScenarioID", Item.OffScenarioID)
        Return Values
    End Function

    Public Function LssRelays_Add(Recs As List(Of dbLSSRelay)) As Boolean
        Return LssResource_AddAll("LSSRELAYS", Recs, AddressOf LssRelays_Values)
    End Function

    Public Function LssRelays_AddEdit(Rec As dbLSSRelay) As Boolean
        Return LssResource_AddEdit("LSSRELAYS", Rec, LssRelays_Values(Rec))
    End Function

    Public Function LssRelays_GetItem(MacNum As String, AccessoryNum As Integer, ResourceIndex As Integer, ByRef Rec As dbLSSRelay) As Boolean
        Try
            Dim dr As DataRow = LssResource_GetRow("LSSRELAYS", MacNum, AccessoryNum, ResourceIndex)
            If dr Is Nothing Then Return False
            ' Same order as LssInputs_GetItem: Rec is replaced, then the shared columns are read,
            ' then the relay columns.
            Rec = New dbLSSRelay
            LssResource_Fill(Rec, dr)
            Rec.RelayMode = CInt(dr("RelayMode"))
            Rec.ActivateScenarioID = CInt(dr("ActivateScenarioID"))
            Rec.TrackScenario = CBool(dr("TrackScenario"))
            Rec.PulseSecs = CInt(dr("PulseSecs"))
            Rec.OffScenarioID = CInt(dr("OffScenarioID"))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the audio input columns to the shared ones. The six names must match LSSAUDIOINPUTS
    ''' columns, or the insert or edit fails.
    ''' </summary>
    Private Function LssAudioInputs_Values(Rec As dbLSSResource) As Dictionary(Of String, Object)
        Dim Item As dbLSSAudioInput = DirectCast(Rec, dbLSSAudioInput)
        Dim Values As Dictionary(Of String, Object) = LssResource_Values(Item)
        Values.Add("InputType", Item.InputType)
        Values.Add("IsManPage", Item.IsManPage)
        Values.Add("AntiFeedback", Item.AntiFeedback)
        Values.Add("CodecType", Item.CodecType)
        Values.Add("InVol", Item.InVol)
        Values.Add("Vox", Item.Vox)
        Return Values
    End Function

    Public Function LssAudioInputs_Add(Recs As List(Of dbLSSAudioInput)) As Boolean
        Return LssResource_AddAll("LSSAUDIOINPUTS", Recs, AddressOf LssAudioInputs_Values)
    End Function

    Public Function LssAudioInputs_AddEdit(Rec As dbLSSAudioInput) As Boolean
        Return LssResource_AddEdit("LSSAUDIOINPUTS", Rec, LssAudioInputs_Values(Rec))
    End Function

    Public Function LssAudioInputs_GetItem(MacNum As String, AccessoryNum As Integer, ResourceIndex As Integer, ByRef Rec As dbLSSAudioInput) As Boolean
        Try
            Dim dr As DataRow = LssResource_GetRow("LSSAUDIOINPUTS", MacNum, AccessoryNum, ResourceIndex)
            If dr Is Nothing Then Return False
            ' A DBNull in any boolean or integer column throws on conversion and gives False.
            Rec = New dbLSSAudioInput
            LssResource_Fill(Rec, dr)
            Rec.InputType = CInt(dr("InputType"))
            Rec.IsManPage = CBool(dr("IsManPage"))
            Rec.AntiFeedback = CBool(dr("AntiFeedback"))
            Rec.CodecType = CInt(dr("CodecType"))
            Rec.InVol = CInt(dr("InVol"))
            Rec.Vox = CBool(dr("Vox"))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Monitor is written as given. Only LssAudioOutputs_ClearMonitors clears it on the other
    ''' outputs, so it must run before an output is saved with Monitor set.
    ''' </summary>
    Private Function LssAudioOutputs_Values(Rec As dbLSSResource) As Dictionary(Of String, Object)
        Dim Item As dbLSSAudioOutput = DirectCast(Rec, dbLSSAudioOutput)
        Dim Values As Dictionary(Of String, Object) = LssResource_Values(Item)
        Values.Add("CodecType", Item.CodecType)
        Values.Add("OutVol", Item.OutVol)
        Values.Add("Monitor", Item.Monitor)
        Return Values
    End Function

    Public Function LssAudioOutputs_Add(Recs As List(Of dbLSSAudioOutput)) As Boolean
        Return LssResource_AddAll("LSSAUDIOOUTPUTS", Recs, AddressOf LssAudioOutputs_Values)
    End Function

    Public Function LssAudioOutputs_AddEdit(Rec As dbLSSAudioOutput) As Boolean
        Return LssResource_AddEdit("LSSAUDIOOUTPUTS", Rec, LssAudioOutputs_Values(Rec))
    End Function

    ''' <summary>
    ''' Clears the monitor flag of every audio output of one accessory, so that only the output saved
    ''' next carries it.
    ''' </summary>
    Public Function LssAudioOutputs_ClearMonitors(MacNum As String, AccessoryNum As Integer) As Boolean
        Try
            ' The parameters fill the SET value first, then MacNum and AccessoryNum, in the order
            ' their marks appear in the text.
            PerformCommand("UPDATE LSSAUDIOOUTPUTS SET Monitor=? WHERE (MacNum=?) AND (AccessoryNum=?) AND " & BoolCond("Monitor", True),
                           Lss_Params(False, MacNum, AccessoryNum))
            ' True even when no output had the flag set.
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function LssAudioOutputs_GetItem(MacNum As String, AccessoryNum As Integer, ResourceIndex As Integer, ByRef Rec As dbLSSAudioOutput) As Boolean
        Try
            Dim dr As DataRow = LssResource_GetRow("LSSAUDIOOUTPUTS", MacNum, AccessoryNum, ResourceIndex)
            If dr Is Nothing Then Return False
            ' CodecType, OutVol and Monitor are read after the shared columns, and any DBNull
            ' among them gives False.
            Rec = New dbLSSAudioOutput
            LssResource_Fill(Rec, dr)
            Rec.CodecType = CInt(dr("CodecType"))
            Rec.OutVol = CInt(dr("OutVol"))
            Rec.Monitor = CBool(dr("Monitor"))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the NAC columns. The scenario IDs are stored the same way as on relays.
    ''' </summary>
    Private Function NACS_Values(Rec As dbLSSResource) As Dictionary(Of String, Object)
        Dim Item As dbNAC = DirectCast(Rec, dbNAC)
        Dim Values As Dictionary(Of String, Object) = LssResource_Values(Item)
        Values.Add("SyncProtocol", Item.SyncProtocol)
        Values.Add("Pattern", Item.Pattern)
        Values.Add("AudibleDevices", Item.AudibleDevices)
        Values.Add("VisualDevices", Item.VisualDevices)
        Values.Add("ControlMode", Item.ControlMode)
        Values.Add("ActivateScenarioID", Item.ActivateScenarioID)
        Values.Add("TrackScenario", Item.TrackScenario)
        Values.Add("OffScenarioID", Item.OffScenarioID)
        Return Values
    End Function

    Public Function NACS_Add(Recs As List(Of dbNAC)) As Boolean
        Return LssResource_AddAll("NACS", Recs, AddressOf NACS_Values)
    End Function

    Public Function NACS_AddEdit(Rec As dbNAC) As Boolean
        Return LssResource_AddEdit("NACS", Rec, NACS_Values(Rec))
    End Function

    Public Function NACS_GetItem(MacNum As String, AccessoryNum As Integer, ResourceIndex As Integer, ByRef Rec As dbNAC) As Boolean
        Try
            Dim dr As DataRow = LssResource_GetRow("NACS", MacNum, AccessoryNum, ResourceIndex)
            If dr Is Nothing Then Return False
            ' Same sequence as the other resource GetItem methods, ending with the NAC columns.
            Rec = New dbNAC
            LssResource_Fill(Rec, dr)
            Rec.SyncProtocol = CInt(dr("SyncProtocol"))
            Rec.Pattern = CInt(dr("Pattern"))
            Rec.AudibleDevices = CBool(dr("AudibleDevices"))
            Rec.VisualDevices = CBool(dr("VisualDevices"))
            Rec.ControlMode = CInt(dr("ControlMode"))
            Rec.ActivateScenarioID = CInt(dr("ActivateScenarioID"))
            Rec.TrackScenario = CBool(dr("TrackScenario"))
            Rec.OffScenarioID = CInt(dr("OffScenarioID"))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' GroupID is kept as text, as it is in LSSGROUPMEMLIST.
    ''' </summary>
    Private Function ZoneAnnunciators_Values(Rec As dbLSSResource) As Dictionary(Of String, Object)
        Dim Item As dbZoneAnnunciator = DirectCast(Rec, dbZoneAnnunciator)
        Dim Values As Dictionary(Of String, Object) = LssResource_Values(Item)
        Values.Add("Mode", Item.Mode)
        Values.Add("GroupID", Item.GroupID)
        Values.Add("MimicKey", Item.MimicKey)
        Values.Add("SilenceAudibleOnly", Item.SilenceAudibleOnly)
        Values.Add("ProgMode", Item.ProgMode)
        Return Values
    End Function

    Public Function ZoneAnnunciators_Add(Recs As List(Of dbZoneAnnunciator)) As Boolean
        Return LssResource_AddAll("ZONEANNUNCIATORS", Recs, AddressOf ZoneAnnunciators_Values)
    End Function

    Public Function ZoneAnnunciators_AddEdit(Rec As dbZoneAnnunciator) As Boolean
        Return LssResource_AddEdit("ZONEANNUNCIATORS", Rec, ZoneAnnunciators_Values(Rec))
    End Function

    Public Function ZoneAnnunciators_GetItem(MacNum As String, AccessoryNum As Integer, ResourceIndex As Integer, ByRef Rec As dbZoneAnnunciator) As Boolean
        Try
            Dim dr As DataRow = LssResource_GetRow("ZONEANNUNCIATORS", MacNum, AccessoryNum, ResourceIndex)
            If dr Is Nothing Then Return False
            ' GroupID goes through CStr and the rest through CInt or CBool; a DBNull in any of
            ' them gives False.
            Rec = New dbZoneAnnunciator
            LssResource_Fill(Rec, dr)
            Rec.Mode = CInt(dr("Mode"))
            Rec.GroupID = CStr(dr("GroupID"))
            Rec.MimicKey = CInt(dr("MimicKey"))
            Rec.SilenceAudibleOnly = CBool(dr("SilenceAudibleOnly"))
            Rec.ProgMode = CInt(dr("ProgMode"))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Group memberships"

    ''' <summary>
    ''' Adds the membership rows of Recs. True only when all were written.
    ''' </summary>
    Public Function LssGroupMemList_Add(Recs As List(Of dbLSSGroupMemList)) As Boolean
        Try
            ' An empty or Nothing list writes nothing and gives True.
            Dim Result As Boolean = True
            If Recs IsNot Nothing Then
                For Each Rec As dbLSSGroupMemList In Recs
                    Dim Values As New Dictionary(Of String, Object) From {
                        {"MacNum", Rec.MacNum}, {"AccessoryNum", Rec.AccessoryNum}, {"ResourceType", Rec.ResourceType},
                        {"ResourceIndex", Rec.ResourceIndex}, {"GroupID", Rec.GroupID}}
                    ' Each row is inserted on its own. A failed insert lowers the result, but
                    ' later rows are still tried, and nothing here checks for a membership that is
                    ' already stored.
                    If Not Lss_Insert("LSSGROUPMEMLIST", Values) Then Result = False
                Next
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every group membership of one resource.
    ''' </summary>
    Public Function LssGroupMemList_Delete(MacNum As String, AccessoryNum As Integer, ResourceType As Integer, ResourceIndex As Integer) As Boolean
        Try
            ' All four parts must match, so memberships of the same index under another
            ' ResourceType or accessory are kept.
            PerformCommand("DELETE FROM LSSGROUPMEMLIST WHERE (MacNum=?) AND (AccessoryNum=?) AND (ResourceType=?) AND (ResourceIndex=?)",
                           Lss_Params(MacNum, AccessoryNum, ResourceType, ResourceIndex))
            ' True whether or not any membership existed.
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The GroupIDs one resource is a member of, in GroupID order.
    ''' </summary>
    Public Function LssGroupMemList_GetMembers(MacNum As String, AccessoryNum As Integer, ResourceType As Integer, ResourceIndex As Integer, ByRef GroupIDs As List(Of String)) As Boolean
        Try
            ' GroupIDs is replaced first, so a resource with no memberships gives an empty list
            ' and True.
            GroupIDs = New List(Of String)
            Dim SQL As String = "SELECT GroupID FROM LSSGROUPMEMLIST WHERE (MacNum=?) AND (AccessoryNum=?) AND (ResourceType=?) AND (ResourceIndex=?) ORDER BY GroupID"
            Using Tbl As DataTable = Lss_FillTable("LSSGROUPMEMLIST", SQL, Lss_Params(MacNum, AccessoryNum, ResourceType, ResourceIndex))
                For Each dr As DataRow In Tbl.Rows
                    GroupIDs.Add(CStr(dr("GroupID")))
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Audio files and scenarios"

    ''' <summary>
    ''' The box's audio messages in MessageID order.
    ''' </summary>
    Public Function AudioFiles_GetAllForBox(MacNum As String, ByRef Recs As List(Of dbAudioFile)) As Boolean
        Try
            Recs = New List(Of dbAudioFile)
            ' Only this box's messages are read, sorted by MessageID by the query itself.
            Using Tbl As DataTable = Lss_FillTable("AUDIOFILES", "SELECT * FROM AUDIOFILES WHERE (MacNum=?) ORDER BY MessageID", Lss_Params(MacNum))
                For Each dr As DataRow In Tbl.Rows
                    Dim Rec As New dbAudioFile
                    Rec.MacNum = CStr(dr("MacNum"))
                    Rec.MessageID = CInt(dr("MessageID"))
                    ' Text columns go through CStr, so a DBNull Filename or Description throws and
                    ' gives False.
                    Rec.Filename = CStr(dr("Filename"))
                    Rec.Description = CStr(dr("Description"))
                    Rec.RepeatMode = CInt(dr("RepeatMode"))
                    Rec.RepeatValue = CInt(dr("RepeatValue"))
                    Rec.RepeatMin = CInt(dr("RepeatMin"))
                    Rec.Priority = CInt(dr("Priority"))
                    Rec.VolOffset = CInt(dr("VolOffset"))
                    Recs.Add(Rec)
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The box's scenarios in ScenarioID order; only the stateful ones when StatefulOnly is set.
    ''' LoadEntries also fills each scenario's ScenarioEntrys, in entry order.
    ''' </summary>
    Public Function Scenarios_GetAllForBox(MacNum As String, LoadEntries As Boolean, StatefulOnly As Boolean, ByRef Recs As List(Of dbScenario)) As Boolean
        Try
            Recs = New List(Of dbScenario)
            ' The box filter is always present; the stateful condition is added only when asked
            ' for.
            Dim SQL As String = "SELECT * FROM SCENARIOS WHERE (MacNum=?)"
            If StatefulOnly Then SQL &= " AND " & BoolCond("Stateful", True)
            ' ORDER BY is appended after the optional condition so the query stays valid in both
            ' forms.
            Using Tbl As DataTable = Lss_FillTable("SCENARIOS", SQL & " ORDER BY ScenarioID", Lss_Params(MacNum))
                For Each dr As DataRow In Tbl.Rows
                    Dim Rec As New dbScenario
                    Rec.MacNum = CStr(dr("MacNum"))
                    Rec.ScenarioID = CInt(dr("ScenarioID"))
                    Rec.Description = CStr(dr("Description"))
                    Rec.Stateful = CBool(dr("Stateful"))
                    Recs.Add(Rec)
                Next
            End Using
            ' Entries are read with one query per scenario, after the scenario table has been
            ' closed. With LoadEntries off, ScenarioEntrys stays as each new dbScenario made it.
            If LoadEntries Then
                For Each Rec As dbScenario In Recs
                    ' Scenario holds the ScenarioID the entry belongs to, and MacNum limits it to
                    ' this box's scenario numbering.
                    SQL = "SELECT * FROM SCENARIOENTRYS WHERE (MacNum=?) AND (Scenario=?) ORDER BY EntryIndex"
                    Using Tbl As DataTable = Lss_FillTable("SCENARIOENTRYS", SQL, Lss_Params(MacNum, Rec.ScenarioID))
                        For Each dr As DataRow In Tbl.Rows
                            Dim Entry As New dbScenarioEntry
                            Entry.MacNum = CStr(dr("MacNum"))
                            Entry.Scenario = CInt(dr("Scenario"))
                            Entry.EntryIndex = CInt(dr("EntryIndex"))
                            Entry.Invert = CBool(dr("Invert"))
                            Entry.ScenarioEntryType = CInt(dr("ScenarioEntryType"))
                            Entry.SourceDialCode = CStr(dr("SourceDialCode"))
                            Entry.ItemMac = CStr(dr("ItemMac"))
                            Entry.NextEntryOperator = CStr(dr("NextEntryOperator"))
                            Entry.NextEntryOrder = CInt(dr("NextEntryOrder"))
                            Rec.ScenarioEntrys.Add(Entry)
                        Next
                    End Using
                Next
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-points the scenario entries whose source resource belongs to MacNum at its current
    ''' endpoint number, keeping the accessory and address parts of their dial codes; a box without
    ''' a valid endpoint number changes nothing. ChangedMacs gets the boxes whose scenarios changed,
    ''' each once.
    ''' </summary>
    Public Function ScenarioEntrys_SynchDialCodes(MacNum As String, ByRef ChangedMacs As List(Of String)) As Boolean
        Try
            ' ChangedMacs is replaced first, so every early return hands back an empty list.
            ChangedMacs = New List(Of String)
            Dim EndPointNum As Integer = ExecuteIntQuery("SELECT EndPointNum FROM LSSMODULENUM WHERE (MacNum=?)", Lss_Params(MacNum))
            ' Outside LSS_ENDPOINT_MIN..LSS_ENDPOINT_MAX nothing changes and True is returned, as
            ' in LssModuleNum_SynchResourceCodes.
            If (EndPointNum < LSSDialCodeSupport.LSS_ENDPOINT_MIN) Or (EndPointNum > LSSDialCodeSupport.LSS_ENDPOINT_MAX) Then Return True
            ' ItemMac is the box whose resource an entry reads, while MacNum is the box that owns
            ' the scenario. So entries in other boxes' scenarios that point at this box are found
            ' too.
            Dim SQL As String = "SELECT MacNum, Scenario, EntryIndex, SourceDialCode FROM SCENARIOENTRYS WHERE (ItemMac=?)"
            Using Tbl As DataTable = Lss_FillTable("SCENARIOENTRYS", SQL, Lss_Params(MacNum))
                For Each dr As DataRow In Tbl.Rows
                    Dim OldEndpoint, AccessoryNum, AddressNum As Integer
                    ' Codes that do not parse are left alone. The old endpoint is discarded, and
                    ' only the accessory and address parts are reused with the current endpoint.
                    If LSSDialCodeSupport.ParseLSSDialCode(CStr(dr("SourceDialCode")), OldEndpoint, AccessoryNum, AddressNum) Then
                        Dim NewCode As String = LSSDialCodeSupport.BuildLSSDialCode(EndPointNum, AccessoryNum, AddressNum)
                        ' An empty built code, or one equal to the stored code, writes nothing.
                        If (Len(NewCode) > 0) AndAlso (NewCode <> CStr(dr("SourceDialCode"))) Then
                            SQL = "UPDATE SCENARIOENTRYS SET SourceDialCode=? WHERE (MacNum=?) AND (Scenario=?) AND (EntryIndex=?)"
                            ' The row's own MacNum, Scenario and EntryIndex values go straight in
                            ' as parameters, identifying the one entry that was read.
                            If PerformCommand(SQL, Lss_Params(NewCode, dr("MacNum"), dr("Scenario"), dr("EntryIndex"))) > 0 Then
                                ' Contains keeps each owning box once. The list names the boxes
                                ' that own the changed scenarios, which includes MacNum only when
                                ' its own scenarios changed.
                                If Not ChangedMacs.Contains(CStr(dr("MacNum"))) Then ChangedMacs.Add(CStr(dr("MacNum")))
                            End If
                        End If
                    End If
                Next
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
