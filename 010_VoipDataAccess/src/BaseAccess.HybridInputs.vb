' Adds data-access routines for per-device tables keyed by MacNum: hunt groups, hardware settings,
' hybrid inputs and hybrid props, plus a lookup into RELAYS848 code mappings. Reads go through
' FillDataTable or ExecuteIntQuery and copy row fields into record objects. Writes take one of two
' paths. Deletes and bulk updates run SQL directly through PerformCommand. The add and edit
' methods load a DataTable with its schema, add or change a row, have a command builder generate
' the INSERT or UPDATE, and pass the adapter and table to PerformUpdate. Every public method
' catches exceptions, writes them to Trace and reports failure through its return value instead of
' rethrowing.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
Inherits AccessHost


#Region "VoIP HuntGroups Table Functions"

    ''' <summary>
    ''' Deletes the single hunt-group entry matching MacNum and ItemIndex. The return value only
    ''' says whether the command ran without an exception. RecsChanged says whether a row was
    ''' actually removed, so deleting a row that does not exist returns True with RecsChanged False.
    ''' </summary>
    Public Function HuntGroups_DeleteItem(MacNum As String, ItemIndex As Integer, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            ' MacNum goes through MiscSupport.FixString before being placed inside the quoted
            ' literal. ItemIndex is an Integer and is concatenated unquoted as a number.
            Dim SQL As String = "DELETE FROM HUNTGROUPS " &
                            "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') AND (ItemIndex=" & ItemIndex & ")"
            If PerformCommand(SQL) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the HUNTGROUPS rows for one MacNum and ItemIndex as dbHuntGroup records. Rows are
    ''' sorted by ItemMode first and HuntOrder second, so entries sharing a mode stay together in
    ''' hunt sequence; for example, (mode 0, order 2) comes before (mode 1, order 1).
    ''' </summary>
    Public Function HuntGroups_GetItems(MacNum As String, ItemIndex As Integer, ByRef Recs As List(Of dbHuntGroup)) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Result = False
            ' Recs is replaced before the query so the caller always gets a list. If an exception
            ' occurs partway through the loop, the list holds only the rows read so far while the
            ' function returns False.
            Recs = New List(Of dbHuntGroup)
            SQL = "SELECT * FROM HUNTGROUPS " &
                  "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') " &
                  "AND (ItemIndex=" & ItemIndex & ") " &
                  "ORDER BY ItemMode, HuntOrder"
            Using dt As DataTable = FillDataTable("HUNTGROUPS", SQL)
                For Each dbRow As DataRow In dt.Rows
                    Dim InputRec As New dbHuntGroup
                    InputRec.MacNum = dbRow("MacNum")
                    InputRec.ItemIndex = CInt(dbRow("ItemIndex"))
                    InputRec.ItemMode = CInt(dbRow("ItemMode"))
                    InputRec.DialCode = dbRow("DialCode")
                    InputRec.HuntOrder = CInt(dbRow("HuntOrder"))
                    Recs.Add(InputRec)
                Next
                ' Result becomes True once the rows are read, including when there are none, so an
                ' empty list with True means no entries rather than failure.
                Result = True
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

#End Region


#Region "HWSettings Table Functions"

    ''' <summary>
    ''' Inserts one HWSETTINGS row from Rec using a parameterised command and returns True only when
    ''' exactly one row was affected. It does not look for an existing row with the same MacNum
    ''' first, as HWSettings_AddEdit does.
    ''' </summary>
    Public Function HWSettings_Add(Rec As dbHWSettings) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Result = False
            ' The ? markers are positional, so the parameters below must be added in the same
            ' order as this column list; the @ names only label them.
            SQL = "INSERT INTO HWSETTINGS " &
                  "([MacNum], [PageSource], [PageDest], [AbsoluteTimeout], " &
                  "[SilenceTimeout], [MusicVolume], [AlertVolume]) " &
                  "VALUES (?,?,?,?,?,?,?)"
            Using dbCmd As DbCommand = GetDbCommand(SQL)
                dbCmd.Parameters.Clear()
                dbCmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                dbCmd.Parameters.Add(GetDbParameter("@PageSource", Rec.PageSource))
                dbCmd.Parameters.Add(GetDbParameter("@PageDest", Rec.PageDest))
                dbCmd.Parameters.Add(GetDbParameter("@AbsoluteTimeout", Rec.AbsoluteTimeout))
                dbCmd.Parameters.Add(GetDbParameter("@SilenceTimeout", Rec.SilenceTimeout))
                dbCmd.Parameters.Add(GetDbParameter("@MusicVolume", Rec.MusicVolume))
                dbCmd.Parameters.Add(GetDbParameter("@AlertVolume", Rec.AlertVolume))
                If PerformCommand(dbCmd) = 1 Then Result = True
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the HWSETTINGS row for Rec.MacNum by loading it into a DataTable,
    ''' changing its fields and saving the table back through the adapter.
    ''' </summary>
    Public Function HWSettings_AddEdit(Rec As dbHWSettings) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Dim IsNewRecord As Boolean
            Dim dbRow As DataRow
            Result = True
            ' A Nothing, empty or whitespace-only MacNum returns False without touching the
            ' database.
            If String.IsNullOrWhiteSpace(Rec.MacNum) Then
                Result = False
            Else
                SQL = "SELECT * FROM HWSETTINGS WHERE (MacNum='" & MiscSupport.FixString(Rec.MacNum) & "')"
                Using dt As New DataTable("HWSETTINGS")
                    Using da As DbDataAdapter = GetDbDataAdapter(SQL)
                        ' FillSchema brings in the table's key information, which the command
                        ' builder needs to generate an UPDATE whose WHERE clause identifies the
                        ' loaded row.
                        da.FillSchema(dt, SchemaType.Source)
                        da.Fill(dt)
                        If dt.Rows.Count = 0 Then
                            IsNewRecord = True
                            ' MacNum is set only on a new row; an existing row already holds it,
                            ' so the key column is not rewritten on update.
                            dbRow = dt.NewRow()
                            dbRow("MacNum") = Rec.MacNum
                        Else
                            dbRow = dt.Rows(0)
                        End If
                        dbRow("PageSource") = Rec.PageSource
                        dbRow("PageDest") = Rec.PageDest
                        dbRow("AbsoluteTimeout") = Rec.AbsoluteTimeout
                        dbRow("SilenceTimeout") = Rec.SilenceTimeout
                        dbRow("MusicVolume") = Rec.MusicVolume
                        dbRow("AlertVolume") = Rec.AlertVolume
                        ' Only the command the row state needs is generated: an INSERT for the row
                        ' added to the table, or an UPDATE for the loaded row whose fields were
                        ' changed.
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                            If IsNewRecord Then
                                dt.Rows.Add(dbRow)
                                da.InsertCommand = cb.GetInsertCommand()
                            Else
                                da.UpdateCommand = cb.GetUpdateCommand
                            End If
                            ' The return value of PerformUpdate is not examined, so Result stays
                            ' True once this point is reached; only an exception makes the
                            ' function return False.
                            PerformUpdate(da, dt)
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
    ''' Counts HWSETTINGS rows for MacNum and returns True if at least one exists. A query failure
    ''' is traced and reported as False, the same as not found.
    ''' </summary>
    Public Function HWSettings_Exists(MacNum As String) As Boolean

        Dim SQL As String
        Dim Result As Boolean = False
        Try
            SQL = "SELECT COUNT(*) FROM HWSETTINGS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If ExecuteIntQuery(SQL) > 0 Then Result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Loads the HWSETTINGS row for MacNum into a new dbHWSettings. Rec is set to Nothing first, so
    ''' a missing row or an exception leaves the caller with Nothing and False. If several rows
    ''' match, only the first is used.
    ''' </summary>
    Public Function HWSettings_GetItem(MacNum As String, ByRef Rec As dbHWSettings) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Result = False
            Rec = Nothing
            SQL = "SELECT * FROM HWSETTINGS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            Using dt As DataTable = FillDataTable("HWSETTINGS", SQL)
                If dt.Rows.Count > 0 Then
                    Dim dbRow As DataRow = dt.Rows(0)
                    Rec = New dbHWSettings
                    Rec.MacNum = dbRow("MacNum")
                    Rec.PageSource = CInt(dbRow("PageSource"))
                    Rec.PageDest = CInt(dbRow("PageDest"))
                    Rec.AbsoluteTimeout = CInt(dbRow("AbsoluteTimeout"))
                    Rec.SilenceTimeout = CInt(dbRow("SilenceTimeout"))
                    ' The two volume columns are converted with CDbl and the page and timeout
                    ' columns with CInt. CInt rounds a fractional stored value to the nearest
                    ' whole number, with halves going to the even one, so 2.5 becomes 2.
                    Rec.MusicVolume = CDbl(dbRow("MusicVolume"))
                    Rec.AlertVolume = CDbl(dbRow("AlertVolume"))
                    Result = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' Returns the PageDest value for MacNum as an Integer, passing 0 to ExecuteIntQuery as its
    ''' second argument. If the call throws, the initial 0 is returned, so a caller cannot tell a
    ''' failure from a stored 0.
    ''' </summary>
    Public Function HWSettings_GetPageDest(MacNum As String) As Integer

        Dim SQL As String
        Dim Result As Integer = 0
        Try
            SQL = "SELECT PageDest FROM HWSETTINGS WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            Result = ExecuteIntQuery(SQL, 0)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result

    End Function

#End Region


#Region "VoIP Hybrid Inputs Table Functions"

    ''' <summary>
    ''' Copies the six HYBRIDINPUTS columns of dbRow into an existing InputRec and returns True. If
    ''' either argument is Nothing, it does nothing and returns False. The caller must create
    ''' InputRec first, since this method only fills it.
    ''' </summary>
    Private Function HybridInputs_GetRowValues(ByRef dbRow As DataRow, ByRef InputRec As dbHybridInput) As Boolean

        Dim Result As Boolean
        Try
            Result = False
            If dbRow IsNot Nothing And InputRec IsNot Nothing Then
                InputRec.MacNum = dbRow("MacNum")
                InputRec.InputNum = CInt(dbRow("InputNum"))
                InputRec.InputFunction = CInt(dbRow("InputFunction"))
                InputRec.GroupID = dbRow("GroupID")
                InputRec.RelayNum = CInt(dbRow("RelayNum"))
                InputRec.SetSysTime = dbRow("SetSysTime")
                Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Mirrors HybridInputs_GetRowValues by writing every field of InputRec, including the key
    ''' columns MacNum and InputNum, into dbRow. Add and AddEdit both rely on it, so a new column
    ''' must be added to both helpers to be read and written.
    ''' </summary>
    Private Function HybridInputs_SetRowValues(ByRef dbRow As DataRow, ByRef InputRec As dbHybridInput) As Boolean

        Dim Result As Boolean
        Try
            Result = False
            If dbRow IsNot Nothing And InputRec IsNot Nothing Then
                dbRow("MacNum") = InputRec.MacNum
                dbRow("InputNum") = InputRec.InputNum
                dbRow("InputFunction") = InputRec.InputFunction
                dbRow("GroupID") = InputRec.GroupID
                dbRow("RelayNum") = InputRec.RelayNum
                dbRow("SetSysTime") = InputRec.SetSysTime
                Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Inserts a batch of hybrid inputs in one adapter update. A Nothing or empty list counts as
    ''' success with nothing written.
    ''' </summary>
    Public Function HybridInputs_Add(InputRecs As List(Of dbHybridInput)) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Result = True
            If (InputRecs IsNot Nothing) AndAlso (InputRecs.Count > 0) Then
                ' The condition 1=2 matches no rows, so the query only supplies the table's
                ' columns and schema for building new rows and the INSERT command.
                SQL = "SELECT * FROM HYBRIDINPUTS WHERE 1=2"
                Using dt As New DataTable("HYBRIDINPUTS")
                    Using da As DbDataAdapter = GetDbDataAdapter(SQL)
                        da.FillSchema(dt, SchemaType.Source)
                        da.Fill(dt)
                        For Each InputRec As dbHybridInput In InputRecs
                            Dim dbRow As DataRow = dt.NewRow
                            ' A record that cannot be copied is left out and makes the result
                            ' False, but the remaining rows are still inserted, so False does not
                            ' mean nothing was written.
                            If (HybridInputs_SetRowValues(dbRow, InputRec)) Then
                                dt.Rows.Add(dbRow)
                            Else
                                Result = False
                            End If
                        Next
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                            da.InsertCommand = cb.GetInsertCommand()
                            PerformUpdate(da, dt)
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
    ''' Inserts or updates the HYBRIDINPUTS row identified by the record's MacNum and InputNum,
    ''' following the same load, modify and save steps as HWSettings_AddEdit.
    ''' </summary>
    Public Function HybridInputs_AddEdit(InputRec As dbHybridInput) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Dim IsNewRecord As Boolean
            Dim dbRow As DataRow
            Result = True
            ' Len returns 0 for Nothing as well as for an empty string. Unlike the check in
            ' HWSettings_AddEdit, a whitespace-only MacNum passes here.
            If Len(InputRec.MacNum) = 0 Then
                Result = False
            Else
                SQL = "SELECT * FROM HYBRIDINPUTS " &
                      "WHERE (MacNum='" & MiscSupport.FixString(InputRec.MacNum) & "') " &
                      "AND (InputNum=" & InputRec.InputNum & ")"
                Using dt As New DataTable("HYBRIDINPUTS")
                    Using da As DbDataAdapter = GetDbDataAdapter(SQL)
                        da.FillSchema(dt, SchemaType.Source)
                        da.Fill(dt)
                        If dt.Rows.Count = 0 Then
                            IsNewRecord = True
                            dbRow = dt.NewRow()
                        Else
                            dbRow = dt.Rows(0)
                        End If
                        ' HybridInputs_SetRowValues also writes MacNum and InputNum. A new row
                        ' therefore gets its key from the record, and an existing row is rewritten
                        ' with the same key values it was selected by.
                        If Not HybridInputs_SetRowValues(dbRow, InputRec) Then
                            Result = False
                        Else
                            Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                                If IsNewRecord Then
                                    dt.Rows.Add(dbRow)
                                    da.InsertCommand = cb.GetInsertCommand()
                                Else
                                    da.UpdateCommand = cb.GetUpdateCommand
                                End If
                                PerformUpdate(da, dt)
                            End Using
                        End If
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
    ''' Removes all hybrid inputs for one MacNum. It returns True whenever the command runs, and
    ''' RecsChanged tells whether any rows were deleted.
    ''' </summary>
    Public Function HybridInputs_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            Dim SQL As String = "DELETE FROM HYBRIDINPUTS " &
                            "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If PerformCommand(SQL) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Trims the inputs stored for MacNum down to a count by deleting rows whose InputNum is
    ''' NumInputs or higher. For example, NumInputs=4 removes inputs 4, 5 and up and keeps those
    ''' numbered below 4, while NumInputs=0 removes every row for that MacNum.
    ''' </summary>
    Public Function HybridInputs_DeleteExtra(MacNum As String, NumInputs As Integer, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            Dim SQL As String = "DELETE FROM HYBRIDINPUTS " &
                                "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') " &
                                "AND (InputNum >= " & NumInputs & ")"
            If PerformCommand(SQL) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads all hybrid inputs for MacNum into a new dictionary keyed by InputNum. A row whose
    ''' values cannot be copied is skipped and makes the result False. A second row with the same
    ''' InputNum makes Dictionary.Add throw, which ends the load and returns False, leaving the
    ''' entries added so far in InputRecs.
    ''' </summary>
    Public Function HybridInputs_GetAll(ByRef InputRecs As Dictionary(Of Integer, dbHybridInput), MacNum As String) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Dim InputNum As Integer
            Result = True
            InputRecs = New Dictionary(Of Integer, dbHybridInput)
            SQL = "SELECT * FROM HYBRIDINPUTS " &
                  "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') " &
                  "ORDER BY InputNum"
            Using dt As DataTable = FillDataTable("HYBRIDINPUTS", SQL)
                For Each dbRow As DataRow In dt.Rows
                    InputNum = CInt(dbRow("InputNum"))
                    Dim InputRec As New dbHybridInput
                    If HybridInputs_GetRowValues(dbRow, InputRec) Then
                        InputRecs.Add(InputNum, InputRec)
                    Else
                        Result = False
                    End If
                Next
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads the single input identified by MacNum and InputNum. InputRec is replaced only when a
    ''' row is found, so on a miss the caller's existing object is left as it was and the function
    ''' returns False.
    ''' </summary>
    Public Function HybridInputs_GetItem(ByRef InputRec As dbHybridInput,
                                         MacNum As String, InputNum As Integer) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Result = False
            SQL = "SELECT * FROM HYBRIDINPUTS " &
                  "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') " &
                  "AND (InputNum=" & InputNum & ")"
            Using dt As DataTable = FillDataTable("HYBRIDINPUTS", SQL)
                If dt.Rows.Count > 0 Then
                    Dim dbRow As DataRow = dt.Rows(0)
                    InputRec = New dbHybridInput
                    If HybridInputs_GetRowValues(dbRow, InputRec) Then Result = True
                End If
            End Using
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Collects the InputNum values stored for MacNum into a new set, so a caller can test which
    ''' inputs exist without loading whole records. An empty set with True means none are stored;
    ''' False is returned only on an exception.
    ''' </summary>
    Public Function HybridInputs_GetLoadedNums(MacNum As String,
                                               ByRef InputNums As HashSet(Of Integer)) As Boolean

        Dim SQL As String
        Dim InputNum As Integer
        Try
            InputNums = New HashSet(Of Integer)
            SQL = "SELECT InputNum FROM HYBRIDINPUTS " &
                  "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') " &
                  "ORDER BY InputNum"
            Using dt As DataTable = FillDataTable("HYBRIDINPUTS", SQL)
                If dt.Rows.Count > 0 Then
                    For Each dbRow As DataRow In dt.Rows
                        InputNum = CInt(dbRow("InputNum"))
                        InputNums.Add(InputNum)
                    Next
                End If
            End Using
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets SetSysTime to one value for all inputs of MacNum. The extra condition skips rows
    ''' already holding that value, so RecsChanged is True only when at least one row actually
    ''' changed. Calling it twice with the same value gives RecsChanged True and then False.
    ''' </summary>
    Public Function HybridInputs_UpdateSetSysTime(MacNum As String, SetSysTime As String, ByRef RecsChanged As Boolean) As Boolean

        Dim SQL As String
        Try
            RecsChanged = False
            SQL = "UPDATE HYBRIDINPUTS " &
                  "SET SetSysTime='" & MiscSupport.FixString(SetSysTime) & "' " &
                  "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') " &
                  "AND (SetSysTime <> '" & MiscSupport.FixString(SetSysTime) & "')"
            If PerformCommand(SQL) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region


#Region "VoIP Hybrid Props Table Functions"

    ''' <summary>
    ''' Inserts or updates the HYBRIDPROPS row for PropsRec.MacNum with the same load, modify and
    ''' save steps as HWSettings_AddEdit. MacNum is set only on a new row, and every other listed
    ''' column is overwritten from PropsRec.
    ''' </summary>
    Public Function HybridProps_AddEdit(PropsRec As dbHybridProps) As Boolean

        Dim Result As Boolean
        Try
            Dim SQL As String
            Dim IsNewRecord As Boolean
            Dim dbRow As DataRow
            Result = True
            ' Len treats Nothing and an empty string alike, returning False without a query, but a
            ' whitespace-only MacNum is accepted.
            If Len(PropsRec.MacNum) = 0 Then
                Result = False
            Else
                SQL = "SELECT * FROM HYBRIDPROPS WHERE (MacNum='" & MiscSupport.FixString(PropsRec.MacNum) & "')"
                Using dt As New DataTable("HYBRIDPROPS")
                    Using da As DbDataAdapter = GetDbDataAdapter(SQL)
                        da.FillSchema(dt, SchemaType.Source)
                        da.Fill(dt)
                        If dt.Rows.Count = 0 Then
                            IsNewRecord = True
                            dbRow = dt.NewRow()
                            dbRow("MacNum") = PropsRec.MacNum
                        Else
                            dbRow = dt.Rows(0)
                        End If
                        dbRow("AccessDialCode") = PropsRec.AccessDialCode
                        dbRow("DetectCardFaults") = PropsRec.DetectCardFaults
                        dbRow("CrossPointsReset") = PropsRec.CrossPointsReset
                        dbRow("ConfirmationTone") = PropsRec.ConfirmationTone
                        dbRow("OWPreAnnounce") = PropsRec.OWPreAnnounce
                        dbRow("SwitchFailNotify") = PropsRec.SwitchFailNotify
                        dbRow("RingbackTimeout") = PropsRec.RingbackTimeout
                        dbRow("QueueTimeout") = PropsRec.QueueTimeout
                        dbRow("DigitalCorrect") = PropsRec.DigitalCorrect
                        dbRow("DigitalInterval") = PropsRec.DigitalInterval
                        dbRow("NTPCorrect") = PropsRec.NTPCorrect
                        dbRow("NTPHour") = PropsRec.NTPHour
                        dbRow("NTPMinutes") = PropsRec.NTPMinutes
                        dbRow("AutoNumType") = PropsRec.AutoNumType
                        dbRow("FirstAutoCode") = PropsRec.FirstAutoCode
                        dbRow("AllowCodeConflicts") = PropsRec.AllowCodeConflicts
                        dbRow("MicVOX") = PropsRec.MicVOX
                        dbRow("DirectCtrlSense") = PropsRec.DirectCtrlSense
                        dbRow("SilencePeriod") = PropsRec.SilencePeriod
                        dbRow("EmergLevel") = PropsRec.EmergLevel
                        dbRow("EmergRelayLevel") = PropsRec.EmergRelayLevel
                        dbRow("SignGroup") = PropsRec.SignGroup
                        dbRow("EmergXferPage") = PropsRec.EmergXferPage
                        dbRow("EmergXferGroup") = PropsRec.EmergXferGroup
                        dbRow("EmergXferTimeout") = PropsRec.EmergXferTimeout
                        dbRow("AppServerAddr") = PropsRec.AppServerAddr
                        dbRow("AppServerPort") = PropsRec.AppServerPort
                        dbRow("CodecType") = PropsRec.CodecType
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                            If IsNewRecord Then
                                dt.Rows.Add(dbRow)
                                da.InsertCommand = cb.GetInsertCommand()
                            Else
                                da.UpdateCommand = cb.GetUpdateCommand
                            End If
                            PerformUpdate(da, dt)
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
    ''' Returns True when the dial code appears in a RELAYS848 code mapping of either kind: a plain
    ''' dial-code mapping, or a hybrid-system follow mapping that points at one of the hybrid follow
    ''' functions. An empty code returns False without a query.
    ''' </summary>
    Public Function HybridProps_CodeMappingsExist(DialCode As String) As Boolean

        Dim SQL As String
        Dim Fields As String
        Dim FuncIDs As List(Of Integer)
        Dim Result As Boolean = False
        Try
            If Len(DialCode) > 0 AndAlso Not Result Then        ' see if dialing code is mapped to an interface function
                ' The list holds the numeric value of every member of
                ' DeviceEnums.HybridSysFollowFuncs, so a member added to that enum is included in
                ' the check without changing this code.
                FuncIDs = New List(Of Integer)(CType([Enum].GetValues(GetType(DeviceEnums.HybridSysFollowFuncs)), Integer()))
                ' Build_FieldMatchCond turns the IDs into a SQL condition on FollowRelay, which is
                ' ANDed with the HybridSysFollow format test below.
                Fields = Build_FieldMatchCond("FollowRelay", FuncIDs)
                ' The parentheses group the test as a FollowCode match AND (DialCodeOnly OR
                ' (HybridSysFollow AND relay match)). A DialCodeOnly mapping therefore counts
                ' whatever its FollowRelay holds.
                SQL = "SELECT COUNT(*) FROM RELAYS848 " &
                      "WHERE (FollowCode='" & MiscSupport.FixString(DialCode) & "') " &
                      "AND ((FollowFormat=" & DeviceEnums.CodeMapFormats.DialCodeOnly & ") " &
                      "OR ((FollowFormat=" & DeviceEnums.CodeMapFormats.HybridSysFollow & ") AND " & Fields & "))"
                If ExecuteIntQuery(SQL) > 0 Then Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

#End Region


End Class
