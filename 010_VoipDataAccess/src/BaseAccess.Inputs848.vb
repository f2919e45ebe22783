' Data-access routines for the INPUTS and INPUTS848 tables, written as part of BaseAccess.
' Inputs_SynchFunctions reads inputs whose function is still 0, joined to their BOXES and
' PROPERTIES rows. It loads feature sets for every affected MAC in one batch, then asks device
' info whether function 3 should replace 0. The INPUTS update routines build literal SQL, passing
' text through FixString and booleans through FixBool. The INPUTS848 routines add, upsert, clear
' relay destinations, delete and read rows, and CleanRelay also flags BOXES.UpdateRequired for the
' boxes it touches. Each routine traps exceptions, writes them to Trace and reports the outcome
' through its Boolean return.
Imports System.Collections.Generic
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common

Imports Nortavio.Common

Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.EtherSupport
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.SerialSupport

Partial Public Class BaseAccess
    Inherits VoipDataAccess.AccessHost

#Region "INPUTS Table"

    ''' <summary>
    ''' Passing an empty SingleMac scans every box. The result is False when the batch feature load
    ''' fails, when any update does not affect exactly one row, or when an exception is thrown.
    ''' </summary>
    Public Function Inputs_SynchFunctions(ByVal SingleMac As String) As Boolean
        Dim result As Boolean = True
        Dim SQL As String
        ' Features_GetMultiSet fills this cache keyed by MAC. If the cache stays Nothing or lacks
        ' a MAC, a Nothing feature set is passed to the device-info calls below.
        Dim featCache As Dictionary(Of String, FeatureSet) = Nothing

        Try
            '******************************************************************************************************************************
            ' This function is used to set INPUTS.function=3 for Nortavio boxes that do not have an alarm function.
            '******************************************************************************************************************************
            SQL = "SELECT I.MacNum, I.BaseIndex, I.InputNum, I.function, B.DevType, B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild, B.InputConfig, P.InputConfig AS WorkConfig " +
                  "FROM (INPUTS AS I INNER JOIN BOXES AS B ON (I.MacNum=B.MacNum)) INNER JOIN PROPERTIES AS P ON I.MacNum=P.MacNum " +
                  "WHERE (I.function=0) "
            ' VB.Len returns 0 for Nothing as well as for "", so a null SingleMac also means all
            ' boxes.
            If VB.Len(SingleMac) > 0 Then
                SQL &= "AND (I.MacNum='" + FixString(SingleMac) + "') "
            End If
            ' Rows come back grouped by box, then base, then input.
            SQL &= "ORDER BY I.MacNum, I.BaseIndex, I.InputNum"

            ' Both joins are inner joins, so an input whose MAC has no BOXES or no PROPERTIES row
            ' never reaches the checks below.
            Using tblInfo As DataTable = FillDataTable("INPUTS", SQL)
                If (tblInfo.Rows.Count > 0) Then

                    ' The update is prepared once and reused for each qualifying row. Its ?
                    ' placeholders are positional, so parameters must be added in MacNum,
                    ' BaseIndex, InputNum order.
                    SQL = "UPDATE INPUTS " +
                          "SET [function]=3 " +
                          "WHERE (MacNum=?) AND (BaseIndex=?) AND (InputNum=?)"
                    Using cmdUpdate As DbCommand = GetDbCommand(SQL)

                        ' The Exit Do at the bottom means this body runs a single time.
                        Do
                            If (tblInfo.Rows.Count > 0) Then
                                ' The feature types requested are those of the Inputs and Input
                                ' groups plus the four types added explicitly below.
                                Dim featTypes As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroups(New List(Of FeatureGroups)({FeatureGroups.Inputs, FeatureGroups.Input}))
                                featTypes.Add(DeviceEnums.FeatureTypes.Fixed9600Baud)
                                featTypes.Add(FeatureTypes.InputConfig)
                                featTypes.Add(FeatureTypes.SerialCards)
                                featTypes.Add(FeatureTypes.VoipSettings)
                                ' The query returns one row per input, so MACs are collected into
                                ' a set and features are fetched once per box.
                                Dim MacList As HashSet(Of String) = New HashSet(Of String)
                                Dim devRow As DataRow
                                Dim Mac As String
                                For Each devRow In tblInfo.Rows
                                    Mac = CStr(devRow("MacNum"))
                                    If (Not MacList.Contains(Mac)) Then
                                        MacList.Add(Mac)
                                    End If
                                Next

                                ' A failed feature load leaves result False, and that skips the
                                ' whole update pass below.
                                If (Not Features_GetMultiSet(featCache, featTypes, MacList, False)) Then
                                    result = False
                                End If
                            End If

                            If (result) Then
                                For Each devRow As DataRow In tblInfo.Rows
                                    Dim DevType As Integer = CInt(devRow("DevType"))
                                    Dim funcVal As Integer = CInt(devRow("function"))
                                    ' Only rows on standard-input devices are considered, and only
                                    ' when the function is still 0, the device default function is
                                    ' 3 and the device has no serial cards.
                                    If (DEVINFO(DevType).InputStyle = InputStyles.Standard AndAlso funcVal = 0 AndAlso DEVINFO(DevType).InputFuncDefault = 3 AndAlso Not DEVINFO(DevType).HasSerialCards) Then

                                        Dim sf As FeatureSet = Nothing
                                        Dim Mac As String = CStr(devRow("MacNum"))
                                        Dim Base As Integer = CInt(devRow("BaseIndex"))
                                        Dim Num As Integer = CInt(devRow("InputNum"))
                                        Dim InputConfig As Integer = CInt(devRow("InputConfig"))
                                        Dim InputNum As Integer
                                        Dim SoftVers As Version = Boxes_BuildSoftVers(devRow)

                                        ' When BOXES.InputConfig says the configuration comes from
                                        ' the jumpers, the effective value is
                                        ' PROPERTIES.InputConfig (aliased WorkConfig). Otherwise
                                        ' the BOXES value is used directly.
                                        If (InputConfig = InputConfigs.BasedOnJP1_Jp2) Then
                                            InputNum = CInt(devRow("WorkConfig"))
                                        Else
                                            InputNum = InputConfig
                                        End If

                                        ' Without a cache entry, sf stays Nothing for this box.
                                        If (Not featCache Is Nothing AndAlso featCache.ContainsKey(Mac)) Then
                                            sf = featCache(Mac)
                                        End If

                                        Dim InputStyle As InputConfigStyles = DEVINFO(DevType).GetInputConfigStyle(sf, SoftVers)
                                        Dim InputType As Integer = CInt(DeviceInfo.GetInputType(DevType, InputStyle, InputNum, Num))
                                        ' Only inputs of type 1 qualify, and only when the config
                                        ' style is not InputConfigVoipCall2.
                                        If (InputType = 1 And InputStyle <> InputConfigStyles.InputConfigVoipCall2) Then
                                            Dim FuncNums As List(Of Integer) = DeviceInfo.GetStndInputFunctions(DevType, InputType, sf)

                                            ' The row changes only when 0 is not an allowed
                                            ' function and 3 is. For example, an allowed list of
                                            ' {1,3} sets the function to 3. A list of {0,3} leaves
                                            ' the row alone, and so does {1,2}.
                                            If (Not FuncNums.Contains(funcVal)) Then
                                                If (FuncNums.Contains(3)) Then
                                                    ' Found one.
                                                    cmdUpdate.Parameters.Clear()
                                                    cmdUpdate.Parameters.Add(GetDbParameter("@MacNum", Mac))
                                                    cmdUpdate.Parameters.Add(GetDbParameter("@BaseIndex", Base))
                                                    cmdUpdate.Parameters.Add(GetDbParameter("@InputNum", Num))
                                                    ' A count other than 1 marks the call as failed, but
                                                    ' the loop goes on with the remaining rows.
                                                    If (PerformCommand(cmdUpdate) <> 1) Then
                                                        result = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            Exit Do
                        Loop

                    End Using
                End If
            End Using

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Every column is overwritten, and the row is matched on MacNum, BaseIndex and InputNum.
    ''' Numeric fields are concatenated directly into the SQL. A missing row gives 0 affected
    ''' records and a False result; no insert is attempted.
    ''' </summary>
    Public Function Inputs_Update(ByVal Rec As dbInput) As Boolean
        Dim result As Boolean

        Try
            result = False
            Dim SQL As String = "UPDATE INPUTS " + _
                          "SET channel=" & Rec.Channel & ", [type]=" & Rec.InputType & ", [function]=" & Rec.InputFunction & ", " + _
                          "DestCode='" + FixString(Rec.DestCode) + "', " + _
                          "SyslogMsg='" + FixString(Rec.SyslogMsg) + "', " + _
                          "ValAuto='" + FixString(Rec.ValAuto) + "', " + _
                          "ValSec='" + FixString(Rec.ValSec) + "', " + _
                          "SIPAuto='" + FixString(Rec.SIPAuto) + "', " + _
                          "SIPSec='" + FixString(Rec.SIPSec) + "', " + _
                          "Led=" & Rec.Led & ", " + _
                          "ToolFlag=" & Rec.ToolFlag & ", " + _
                          "AccessLevel=" & Rec.AccessLevel & ", " + _
                          "Supervised=" & FixBool(Rec.Supervised) & ", " + _
                          "AutoLink=" & FixBool(Rec.AutoLink) & ", " + _
                          "AccessNight=" & Rec.AccessNight & ", " + _
                          "AutoAnswer=" & FixBool(Rec.AutoAnswer) & ", " + _
                          "VoiceAnnounce=" & FixBool(Rec.VoiceAnnounce) & ", " + _
                          "LockMsg='" + FixString(Rec.LockMsg) & "', " + _
                          "StrobeGroup='" + FixString(Rec.StrobeGroup) & "', " + _
                          "StrobeDuration=" & Rec.StrobeDuration & ", " + _
                          "AllowCancel=" & FixBool(Rec.AllowCancel) & ", " + _
                          "SIPFwdRequest='" + FixString(Rec.SIPFwdRequest) + "', " + _
                          "ValidityDelay=" & Rec.ValidityDelay & ", " + _
                          "IgnoreBoot=" & FixBool(Rec.IgnoreBoot) & ", " + _
                          "DNDPriority=" & Rec.DNDPriority & ", " + _
                          "DNDDuration=" & Rec.DNDDuration & ", " + _
                          "DNDNotify=" & Rec.DNDNotify & ", " & _
                          "SMAddress='" + FixString(Rec.SMAddress) + "', " + _
                          "SMToken='" + FixString(Rec.SMToken) + "', " + _
                          "SMPlaylist='" + FixString(Rec.SMPlaylist) + "', " + _
                          "SMProtocol=" & Rec.SMProtocol & ", " + _
                          "SMValidate=" & FixBool(Rec.SMValidate) & " " +
                          "WHERE (MacNum='" + FixString(Rec.MacNum) & "') AND (BaseIndex=" & Rec.BaseIndex & ") AND (InputNum=" & Rec.InputNum & ")"
            Dim numRecs As Integer
            ' Success needs exactly one affected row. An exception before that point returns the
            ' initial False.
            numRecs = PerformCommand(SQL)
            If (numRecs = 1) Then
                result = True
            End If
            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return result
        End Try

    End Function

    ''' <summary>
    ''' Every input on the given base receives the same channel.
    ''' </summary>
    Public Function Inputs_SetMultiChannels(ByVal MacNum As String, ByVal BaseIndex As Integer, ByVal Channel As Integer) As Boolean

        Try
            ' Set up the channels for the entire base.
            Dim SQL As String = "UPDATE INPUTS " + _
                          "SET channel=" & Channel & " " + _
                          "WHERE (MacNum='" + FixString(MacNum) & "') AND (BaseIndex=" & BaseIndex & ")"
            ' The affected-row count is ignored, so this returns True even when no rows match.
            ' Only an exception returns False.
            PerformCommand(SQL)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

#End Region

#Region "INPUTS848 Table"

    ''' <summary>
    ''' A Nothing or empty list returns True without touching the database. Each record is inserted
    ''' through one reused command.
    ''' </summary>
    Public Function Inputs848_Add(ByVal InputRecs As List(Of dbInput848)) As Boolean
        Dim result As Boolean

        Try

            result = True

            If ((Not InputRecs Is Nothing) AndAlso (InputRecs.Count > 0)) Then
                ' The ? placeholders are positional, so the Add calls below must follow this exact
                ' column order.
                Dim SQL As String = "INSERT INTO INPUTS848 " & _
                                    "([MacNum], [InputNum], [Description], [Priority], [SendState], [GroupHandshake], " & _
                                    "[DestCode], [DestRelay], [DestGroup], [ResendInterval], [ResendCheck], [DestFormat], " & _
                                    "[BootDelay], [ValidityDelay], [SIPActiveTime], [VPHActiveTime], [BaseActiveTime], [CtlMode], " & _
                                    "[DeactivateMode]) " + _
                                    "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Using cmdInsert As DbCommand = GetDbCommand(SQL)

                    For Each Rec As dbInput848 In InputRecs
                        cmdInsert.Parameters.Clear()
                        cmdInsert.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                        cmdInsert.Parameters.Add(GetDbParameter("@InputNum", Rec.InputNum))
                        cmdInsert.Parameters.Add(GetDbParameter("@Description", Rec.Description))
                        cmdInsert.Parameters.Add(GetDbParameter("@Priority", Rec.Priority))
                        cmdInsert.Parameters.Add(GetDbParameter("@SendState", Rec.SendState))
                        cmdInsert.Parameters.Add(GetDbParameter("@GroupHandshake", Rec.GroupHandshake))
                        cmdInsert.Parameters.Add(GetDbParameter("@DestCode", Rec.DestCode))
                        cmdInsert.Parameters.Add(GetDbParameter("@DestRelay", Rec.DestRelay))
                        cmdInsert.Parameters.Add(GetDbParameter("@DestGroup", Rec.DestGroup))
                        cmdInsert.Parameters.Add(GetDbParameter("@ResendInterval", Rec.ResendInterval))
                        cmdInsert.Parameters.Add(GetDbParameter("@ResendCheck", Rec.ResendCheck))
                        cmdInsert.Parameters.Add(GetDbParameter("@DestFormat", Rec.DestFormat))
                        cmdInsert.Parameters.Add(GetDbParameter("@BootDelay", Rec.BootDelay))
                        cmdInsert.Parameters.Add(GetDbParameter("@ValidityDelay", Rec.ValidityDelay))
                        cmdInsert.Parameters.Add(GetDbParameter("@SIPActiveTime", Rec.SIPActiveTime))
                        cmdInsert.Parameters.Add(GetDbParameter("@VPHActiveTime", Rec.VPHActiveTime))
                        cmdInsert.Parameters.Add(GetDbParameter("@BaseActiveTime", Rec.BaseActiveTime))
                        cmdInsert.Parameters.Add(GetDbParameter("@CtlMode", Rec.CtlMode))
                        cmdInsert.Parameters.Add(GetDbParameter("@DeactivateMode", Rec.DeactivateMode))
                        ' A failed insert marks the result False and moves on to the next record.
                        ' An exception instead stops the loop, and rows already inserted remain.
                        If (PerformCommand(cmdInsert) <> 1) Then
                            result = False
                        End If
                    Next

                End Using
            End If

            Return result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Upsert keyed on MacNum and InputNum. An empty MacNum returns False without any database
    ''' access.
    ''' </summary>
    Public Function Inputs848_AddEdit(ByVal InputRec As dbInput848) As Boolean

        Try
            Dim result As Boolean = True
            Dim Mac As String = InputRec.MacNum
            Dim Num As Integer = InputRec.InputNum
            Dim DbRow As DataRow
            Dim NeedsInsert As Boolean
            If (VB.Len(Mac) = 0) Then
                result = False
            Else
                Dim SQL As String = "SELECT * FROM INPUTS848 " + _
                                    "WHERE (MacNum='" + FixString(Mac) & "')" + _
                                    " AND (InputNum=" & Num & ")"

                Using rsTable As New DataTable("INPUTS848")
                    Using daTable As DbDataAdapter = GetDbDataAdapter(SQL)
                        ' FillSchema runs before Fill so the table carries the source key
                        ' information that the command builder needs to generate an UPDATE.
                        daTable.FillSchema(rsTable, SchemaType.Source)
                        daTable.Fill(rsTable)
                        ' With no existing row, a new row is created with its key columns set.
                        ' Otherwise the first matching row is edited in place.
                        If (rsTable.Rows.Count = 0) Then
                            NeedsInsert = True
                            DbRow = rsTable.NewRow
                            DbRow("MacNum") = Mac
                            DbRow("InputNum") = Num
                        Else
                            DbRow = rsTable.Rows(0)
                        End If
                        ' Columns are assigned by name, so the same field set is applied whether
                        ' inserting or updating, and assignment order does not matter.
                        DbRow("Description") = InputRec.Description
                        DbRow("Priority") = InputRec.Priority
                        DbRow("SendState") = InputRec.SendState
                        DbRow("GroupHandshake") = InputRec.GroupHandshake
                        DbRow("DestCode") = InputRec.DestCode
                        DbRow("DestRelay") = InputRec.DestRelay
                        DbRow("DestGroup") = InputRec.DestGroup
                        DbRow("DestFormat") = InputRec.DestFormat
                        DbRow("ResendInterval") = InputRec.ResendInterval
                        DbRow("ResendCheck") = InputRec.ResendCheck
                        DbRow("BootDelay") = InputRec.BootDelay
                        DbRow("ValidityDelay") = InputRec.ValidityDelay
                        DbRow("SIPActiveTime") = InputRec.SIPActiveTime
                        DbRow("VPHActiveTime") = InputRec.VPHActiveTime
                        DbRow("BaseActiveTime") = InputRec.BaseActiveTime
                        DbRow("CtlMode") = InputRec.CtlMode
                        DbRow("DeactivateMode") = InputRec.DeactivateMode

                        ' Only the command matching the row state is generated. The new row is
                        ' added to the table only in the insert case, so its RowState is Added and
                        ' the adapter issues an INSERT.
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(daTable)
                            If (NeedsInsert) Then
                                rsTable.Rows.Add(DbRow)
                                daTable.InsertCommand = cb.GetInsertCommand()
                            Else
                                daTable.UpdateCommand = cb.GetUpdateCommand()
                            End If
                            ' The outcome of PerformUpdate is not inspected, so result only turns
                            ' False on an empty MAC or an exception.
                            PerformUpdate(daTable, rsTable)
                        End Using

                    End Using
                End Using
            End If

            Return result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Clears every single-relay INPUTS848 destination that points at DialCode/RelayNum. It then
    ''' flags BOXES.UpdateRequired on the owning boxes that are not yet flagged and are in an
    ''' initialized state. MacList returns the MACs that were flagged.
    ''' </summary>
    Public Function Inputs848_CleanRelay(ByVal DialCode As String, ByVal RelayNum As Integer, ByRef MacList As List(Of String)) As Boolean
        Dim result As Boolean = True

        Try
            Dim x As Integer
            Dim Mac, SQL, WhereClause As String
            Dim NumDevs As Integer
            Dim Rows() As DataRow
            Dim SaveSets, NeedsUpdates As Boolean
            Dim DbRow As DataRow
            SaveSets = False
            NeedsUpdates = False
            ' MacList is always replaced, so entries from the caller's previous list never carry
            ' over.
            MacList = New List(Of String)

            SQL = "SELECT * " +
                  "FROM INPUTS848 " +
                  "WHERE (DestCode='" + FixString(DialCode) + "') " +
                  "AND (DestRelay=" & RelayNum & ") " +
                  "AND " + BoolCond("DestGroup", False)
            Using rsTable As New DataTable("INPUTS848")

                Using daTable As DbDataAdapter = GetDbDataAdapter(SQL)
                    daTable.FillSchema(rsTable, SchemaType.Source)
                    daTable.Fill(rsTable)

                    If (rsTable.Rows.Count > 0) Then
                        ' Select all of the boxes that are candidates to have their
                        ' Base/Gold address switch settings update.
                        Dim stateCond As String = StateConds_Build(StateConditionTypes.AllStatesButNotInitialized)
                        ' An empty state condition fails the call before anything is written, and
                        ' the Finally block then empties MacList.
                        If (VB.Len(stateCond) = 0) Then
                            result = False
                        Else
                            ' Only boxes not already flagged are loaded. A box that already needs
                            ' an update is therefore not counted and never added to MacList.
                            SQL = "SELECT MacNum, UpdateRequired " +
                                  "FROM BOXES " +
                                  "WHERE " + BoolCond("UpdateRequired", False) &
                                  " AND " + stateCond

                            Using rsBoxes As New DataTable("BOXES")
                                Using daBoxes As DbDataAdapter = GetDbDataAdapter(SQL)
                                    daBoxes.FillSchema(rsBoxes, SchemaType.Source)
                                    daBoxes.Fill(rsBoxes)

                                    NumDevs = rsBoxes.Rows.Count()
                                    For Each DbRow In rsTable.Rows
                                        Mac = CStr(DbRow("MacNum"))
                                        ' The destination fields are reset to empty code, relay 0,
                                        ' non-group and format 0.
                                        DbRow("DestCode") = ""
                                        DbRow("DestRelay") = 0
                                        DbRow("DestGroup") = False
                                        DbRow("DestFormat") = 0

                                        ' Need to make sure we possibly call UpdateDb for EACH base.
                                        NeedsUpdates = True

                                        ' Once MacList holds as many MACs as there are candidate
                                        ' boxes, every candidate is already flagged, so lookups
                                        ' stop. For example, with NumDevs = 2 and two MACs
                                        ' collected, later rows are only cleared.
                                        If (NumDevs > 0) And (MacList.Count < NumDevs) Then
                                            Rows = Nothing
                                            WhereClause = "MacNum='" + FixString(Mac) & "'"
                                            ' DataTable.Select filters the loaded candidate boxes
                                            ' in memory. An empty result means the box is already
                                            ' flagged or not in a qualifying state.
                                            Rows = rsBoxes.Select(WhereClause)
                                            If (Rows.Length > 0) Then

                                                For x = 0 To Rows.Length - 1
                                                    Rows(x)("UpdateRequired") = True
                                                    SaveSets = True
                                                    If (Not MacList.Contains(Mac)) Then
                                                        MacList.Add(Mac)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next ' Loop to next row.

                                    ' NeedsUpdates is set for every matched row, so the cleared
                                    ' INPUTS848 rows are always written back before BOXES.
                                    If (NeedsUpdates) Then
                                        ' The INPUTS848 should be cleaned by the time we exit this routine.
                                        Using cbInputs848 As DbCommandBuilder = GetDbCommandBuilder(daTable)
                                            daTable.UpdateCommand = cbInputs848.GetUpdateCommand
                                            PerformUpdate(daTable, rsTable)
                                        End Using
                                    End If

                                    If (SaveSets) Then
                                        ' Do these clean up last.  Once we save UpdateRequired to BOXES, we do not have to worry about doing this problem
                                        ' again, even if we fail to save INPUTS.
                                        Using cbBoxes As DbCommandBuilder = GetDbCommandBuilder(daBoxes)
                                            daBoxes.UpdateCommand = cbBoxes.GetUpdateCommand
                                            PerformUpdate(daBoxes, rsBoxes)
                                        End Using
                                    End If

                                End Using
                            End Using
                        End If
                    End If

                End Using
            End Using

            Return result
        Catch ex As Exception
            result = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' On any failure, including an exception (which sets result False first), the caller
            ' receives an empty MacList rather than a partial one.
            If (result = False) AndAlso (MacList IsNot Nothing) Then
                MacList.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Removes every INPUTS848 row for the MAC. RecsChanged reports whether any row was deleted,
    ''' and the call returns True even when none matched.
    ''' </summary>
    Public Function Inputs848_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            Dim numRecs As Integer
            RecsChanged = False
            Dim SQL As String = "DELETE FROM INPUTS848 WHERE (MacNum='" + FixString(MacNum) + "')"
            numRecs = PerformCommand(SQL)
            If (numRecs > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Trims inputs beyond the device's count: rows with InputNum greater than or equal to
    ''' NumInputs are deleted. For example, NumInputs = 8 keeps InputNum 0 through 7 and removes 8
    ''' and above.
    ''' </summary>
    Public Function Inputs848_DeleteExtra(ByVal MacNum As String, ByVal NumInputs As Integer, ByRef RecsChanged As Boolean) As Boolean

        Try
            Dim numRecs As Integer
            RecsChanged = False
            Dim SQL As String = "DELETE FROM INPUTS848 WHERE (MacNum='" + FixString(MacNum) + "') AND (InputNum >= " & NumInputs & ")"
            numRecs = PerformCommand(SQL)
            If (numRecs > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the box's inputs keyed by InputNum. A new dictionary is assigned before the query,
    ''' so on failure the caller gets an empty or partly filled dictionary with False.
    ''' </summary>
    Public Function Inputs848_GetAll(ByRef InputRecs As Dictionary(Of Integer, dbInput848), ByVal MacNum As String) As Boolean
        Dim Result As Boolean = False

        Try
            InputRecs = New Dictionary(Of Integer, dbInput848)

            Dim InputRec As dbInput848
            Dim num As Integer
            Dim SQL As String = "SELECT * FROM INPUTS848 " + _
                                "WHERE (MacNum='" + FixString(MacNum) + "') " + _
                                "ORDER BY InputNum"

            Using rsTable As DataTable = FillDataTable("INPUTS848", SQL)
                Dim DbRow As DataRow
                ' A DBNull in any column makes the conversions throw, and a repeated InputNum
                ' makes Add throw. Either case ends the read with False.
                For Each DbRow In rsTable.Rows
                    InputRec = New dbInput848
                    num = CInt(DbRow("InputNum"))
                    InputRec.MacNum = CStr(DbRow("MacNum"))
                    InputRec.InputNum = num
                    InputRec.Description = CStr(DbRow("Description"))
                    ' Priority and SendState are read as strings, while the remaining destination
                    ' and timing fields are integers.
                    InputRec.Priority = CStr(DbRow("Priority"))
                    InputRec.SendState = CStr(DbRow("SendState"))
                    InputRec.GroupHandshake = CBool(DbRow("GroupHandshake"))
                    InputRec.DestCode = CStr(DbRow("DestCode"))
                    InputRec.DestRelay = CInt(DbRow("DestRelay"))
                    InputRec.DestGroup = CBool(DbRow("DestGroup"))
                    InputRec.DestFormat = CInt(DbRow("DestFormat"))
                    InputRec.ResendInterval = CInt(DbRow("ResendInterval"))
                    InputRec.ResendCheck = CInt(DbRow("ResendCheck"))
                    InputRec.BootDelay = CInt(DbRow("BootDelay"))
                    InputRec.ValidityDelay = CInt(DbRow("ValidityDelay"))
                    InputRec.SIPActiveTime = CInt(DbRow("SIPActiveTime"))
                    InputRec.VPHActiveTime = CInt(DbRow("VPHActiveTime"))
                    InputRec.BaseActiveTime = CInt(DbRow("BaseActiveTime"))
                    InputRec.CtlMode = CInt(DbRow("CtlMode"))
                    InputRec.DeactivateMode = CInt(DbRow("DeactivateMode"))

                    InputRecs.Add(num, InputRec)
                Next
                ' True is returned even when no rows exist, so an empty dictionary with True means
                ' the box simply has no INPUTS848 records.
                Result = True
            End Using

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try

    End Function

#End Region

End Class
