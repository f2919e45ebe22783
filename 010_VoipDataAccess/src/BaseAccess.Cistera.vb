' Reads and writes per-device rows in the CIDRINGING, CISTERA and CLOCKGATEWAY tables, each tied
' to a box by MacNum, as one part of the partial BaseAccess class. Most methods build SQL text and
' pass it to the class helpers FillDataTable, ExecuteIntQuery, ExecuteBoolQuery or PerformCommand.
' The two Add methods bind positional parameters instead. The AddEdit methods load any existing
' row through a data adapter and let a command builder derive the insert or update.
' CIDRinging_Synchronize and the bulk Cistera_SetEnabled also read or write BOXES, limiting work
' to loaded boxes that match a DevConds_Build condition and flagging the boxes they change as
' needing an update. Every method catches its own exceptions, writes them to Trace and reports
' failure through its Boolean result.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "BUILTINRINGING Table functions"

    ''' <summary>
    ''' Returns, keyed by MacNum, every CIDRINGING row whose FromMin and FromMax both equal the
    ''' given values exactly. The result is True even when no row matches, leaving an empty
    ''' dictionary.
    ''' </summary>
    Public Function CIDRinging_GetByRange(ByRef CIDRecs As Dictionary(Of String, dbCIDRinging), FromMin As String, FromMax As String) As Boolean
        Dim RetVal As Boolean = False
        Try

            ' The caller's dictionary is replaced before querying, so after a failure it holds
            ' whatever rows were added before the exception, not its old contents.
            CIDRecs = New Dictionary(Of String, dbCIDRinging)

            Dim SelStr As String = $"SELECT * FROM CIDRINGING WHERE (FromMin='{FixString(FromMin)}') AND (FromMax='{FixString(FromMax)}') ORDER BY MacNum"
            Using dt As DataTable = FillDataTable("CIDRINGING", SelStr)
                Dim ThisMacNum As String
                For Each dr As DataRow In dt.Rows
                    ' Assigning the column to a String relies on implicit conversion, so a NULL
                    ' MacNum raises an exception and the method returns False.
                    ThisMacNum = dr("MacNum")
                    Dim Rec As New dbCIDRinging
                    Rec.MacNum = ThisMacNum
                    Rec.FromMin = dr("FromMin")
                    Rec.FromMax = dr("FromMax")
                    Rec.Destination = dr("Destination")
                    ' Dictionary.Add throws on a repeated key, so two matching rows for the same
                    ' MacNum end the loop early and the method returns False.
                    CIDRecs.Add(ThisMacNum, Rec)
                Next
                RetVal = True
            End Using

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' This function adds missing entries for enabled boxes
    ''' </summary>
    Private Function CIDRinging_Synchronize() As Boolean
        ' Makes every loaded box that matches the CIDRinging device condition hold one row for
        ' each distinct (FromMin, FromMax) pair found anywhere in CIDRINGING. It inserts only the
        ' missing pairs and flags the boxes that received new rows as needing an update.
        Dim RetVal As Boolean = False
        Try

            RetVal = False

            Dim SelStr As String

            ' NumEntries is the number of distinct ranges a fully populated box should have. For
            ' example, ranges A–B and C–D spread over any number of boxes give 2.
            SelStr = "SELECT COUNT(*) FROM (SELECT DISTINCT FromMin, FromMax FROM CIDRINGING)"
            Dim NumEntries As Integer = ExecuteIntQuery(SelStr)
            If NumEntries = 0 Then
                'Nothing to do
                Return True
            End If

            ' The condition is built for the alias "B" because it is placed inside a query that
            ' aliases BOXES as B. An empty condition means there are no boxes to match, and that
            ' is reported as failure.
            Dim SelCondsStr As String = DevConds_Build(New DevConditionParams("B", VoipDeviceInfo.DeviceEnums.DevConditionTypes.CIDRinging))
            If SelCondsStr.Length = 0 Then
                Return RetVal
            End If

            ' For each candidate box, the correlated subquery counts the CIDRINGING rows the box
            ' already owns. The loop compares that count against NumEntries.
            SelStr = $"SELECT B.MacNum, (SELECT COUNT(*) FROM CIDRINGING AS C WHERE C.MacNum=B.MacNum) AS NumEntries FROM BOXES AS B WHERE {SelCondsStr} AND (B.ScanState={CInt(VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded)}) ORDER BY B.MacNum"
            Using dtBoxes As DataTable = FillDataTable("BOXES", SelStr)
                If dtBoxes.Rows.Count = 0 Then Return True '-----------------------------------------------------------------------------------------------
                Dim UpdBoxes As New List(Of String)

                ' "WHERE 1=2" matches nothing, so this adapter yields an empty table carrying the
                ' CIDRINGING schema. New rows are collected in it, and the same adapter later
                ' supplies the insert command.
                SelStr = "SELECT * FROM CIDRINGING WHERE 1=2"
                Using dtCIDRinging As New DataTable("DSTCIDRINGING")
                    Using daSpds As DbDataAdapter = GetDbDataAdapter(SelStr)
                        daSpds.FillSchema(dtCIDRinging, SchemaType.Source)
                        daSpds.Fill(dtCIDRinging)

                        For Each drBox As DataRow In dtBoxes.Rows
                            Dim MacNum As String = drBox("MacNum")

                            Dim ThisNumEntries As Integer = drBox("NumEntries")
                            ' A box whose row count equals NumEntries is treated as complete and
                            ' is not queried further. With NumEntries = 2, a box owning 2 rows is
                            ' skipped and a box owning 1 is filled in.
                            If ThisNumEntries = NumEntries Then
                                'Skip this block
                            Else
                                ' Selects the source rows whose range this box lacks, comparing
                                ' FromMin, FromMax and the box's MacNum against existing
                                ' CIDRINGING rows.
                                SelStr = $"SELECT A.* FROM AllCIDRingingQuery AS A WHERE (NOT EXISTS (SELECT B.* FROM CIDRINGING AS B WHERE (B.FromMin=A.FromMin) AND (B.FromMax=A.FromMax) AND (B.MacNum='{FixString(MacNum)}')))"
                                Using dtSrcCIDRinging As DataTable = FillDataTable("SRCCIDRINGING", SelStr, True)
                                    If dtSrcCIDRinging.Rows.Count > 0 Then
                                        Dim LastFromMin As String = "", LastFromMax As String = ""
                                        For Each drSrcCIDRinging As DataRow In dtSrcCIDRinging.Rows
                                            Dim ThisFromMin As String = drSrcCIDRinging("FromMin")
                                            Dim ThisFromMax As String = drSrcCIDRinging("FromMax")
                                            ' Only consecutive source rows with the same range are
                                            ' collapsed, so the first Destination in each run is
                                            ' copied. Duplicates that are not adjacent would each
                                            ' be added.
                                            If (ThisFromMin <> LastFromMin) Or (ThisFromMax <> LastFromMax) Then
                                                Dim drCIDRinging As DataRow = dtCIDRinging.NewRow
                                                drCIDRinging("MacNum") = MacNum
                                                drCIDRinging("FromMin") = ThisFromMin
                                                drCIDRinging("FromMax") = ThisFromMax
                                                drCIDRinging("Destination") = drSrcCIDRinging("Destination")
                                                dtCIDRinging.Rows.Add(drCIDRinging)
                                            End If
                                            LastFromMin = ThisFromMin
                                            LastFromMax = ThisFromMax
                                        Next

                                        ' A box is listed for the update flag only when at least
                                        ' one source row was found for it. A box whose count
                                        ' differs but which lacks nothing is left unflagged.
                                        UpdBoxes.Add(MacNum)
                                    End If
                                End Using
                            End If
                        Next

                        'We're done with the big select command, now let's deal with any updates
                        If UpdBoxes.Count = 0 Then
                            Return True '-----------------------------------------------------------------------------------------------
                        Else
                            ' The builder derives the INSERT from the adapter's SELECT on
                            ' CIDRINGING. It must be created from the same adapter that filled
                            ' dtCIDRinging so the column layout matches.
                            Using dbCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(daSpds) 'Command builder derives it's command from the original 
                                daSpds.InsertCommand = dbCmdBuilder.GetInsertCommand
                                PerformUpdate(daSpds, dtCIDRinging)
                            End Using

                            ' The new rows are already written when the box flags are set. If
                            ' flagging fails, the inserts stay in place and the method returns
                            ' False.
                            If Boxes_SetUpdateRequired(True, UpdBoxes) Then
                                'OK
                            Else
                                Return RetVal
                            End If
                        End If
                    End Using
                End Using
            End Using

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

#End Region

#Region "CISTERA table"

    ''' <summary>
    ''' Inserts one CISTERA row using positional "?" placeholders. Parameters are bound by position,
    ''' not by name, so they must be added in the same order as the column list. It returns True
    ''' only when exactly one row was affected.
    ''' </summary>
    Public Function Cistera_Add(Rec As dbCistera) As Boolean
        Dim RetVal As Boolean = False
        Try

            RetVal = False

            Dim SQL As String = $"INSERT INTO CISTERA ([MacNum], [CistEnabled], [CistServer], [CistPort], [CistVolume]) VALUES (?,?,?,?,?)"

            Using dbCmd As DbCommand = GetDbCommand(SQL)
                With Rec
                    dbCmd.Parameters.Clear()
                    dbCmd.Parameters.Add(GetDbParameter("@MacNum", .MacNum))
                    dbCmd.Parameters.Add(GetDbParameter("@CistEnabled", .CistEnabled))
                    dbCmd.Parameters.Add(GetDbParameter("@CistServer", .CistServer))
                    dbCmd.Parameters.Add(GetDbParameter("@CistPort", .CistPort))
                    dbCmd.Parameters.Add(GetDbParameter("@CistVolume", .CistVolume))
                End With
                If PerformCommand(dbCmd) = 1 Then RetVal = True
            End Using

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Creates or overwrites the CISTERA row for Rec.MacNum. The result is True whenever no
    ''' exception occurs, because the outcome of PerformUpdate is not inspected.
    ''' </summary>
    Public Function Cistera_AddEdit(Rec As dbCistera) As Boolean
        Const TableName As String = "CISTERA"

        Dim RetVal As Boolean = True
        Try

            ' Len returns 0 for Nothing as well as for an empty string, so both are rejected
            ' before any query runs.
            If Len(Rec.MacNum) = 0 Then Return False

            Dim SelStr As String = $"SELECT * FROM {TableName} WHERE (MacNum='{FixString(Rec.MacNum)}')"
            Dim bNewRec As Boolean = False
            Using dt As New DataTable(TableName)
                Using da As DbDataAdapter = GetDbDataAdapter(SelStr)
                    ' FillSchema loads the key information the command builder needs to generate
                    ' an UPDATE for an existing row.
                    da.FillSchema(dt, SchemaType.Source)
                    da.Fill(dt)

                    Dim dr As DataRow
                    If dt.Rows.Count = 0 Then
                        bNewRec = True
                        dr = dt.NewRow
                        dr("MacNum") = Rec.MacNum
                    Else
                        ' Only the first matching row is edited, so a MacNum that matches several
                        ' rows changes just one of them.
                        dr = dt.Rows(0)
                    End If

                    With Rec
                        dr("CistEnabled") = .CistEnabled
                        dr("CistServer") = .CistServer
                        dr("CistPort") = .CistPort
                        dr("CistVolume") = .CistVolume
                    End With

                    Using dbCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(da) 'Command builder derives it's command from the original 
                        If bNewRec Then
                            ' The new row is attached to the table only after its fields are set,
                            ' so the adapter sees it as Added and runs the derived INSERT. An
                            ' existing row is Modified and runs the UPDATE.
                            dt.Rows.Add(dr)
                            da.InsertCommand = dbCmdBuilder.GetInsertCommand
                        Else
                            da.UpdateCommand = dbCmdBuilder.GetUpdateCommand
                        End If
                        PerformUpdate(da, dt)
                    End Using
                End Using
            End Using

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every CISTERA row for MacNum. It returns True even when nothing was deleted;
    ''' RecsChanged tells whether any row was removed.
    ''' </summary>
    Public Function Cistera_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Const ThisTable As String = "CISTERA"
        Try

            RecsChanged = False

            Dim SQL As String
            SQL = $"DELETE FROM {ThisTable} WHERE (MacNum='{FixString(MacNum)}')"
            If PerformCommand(SQL) > 0 Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when at least one CISTERA row exists for MacNum.
    ''' </summary>
    Public Function Cistera_Exists(MacNum As String) As Boolean
        Dim RetVal As Boolean = False
        Try

            Dim SQL As String = $"SELECT COUNT(*) FROM CISTERA WHERE (MacNum='{FixString(MacNum)}')"
            If ExecuteIntQuery(SQL) > 0 Then
                RetVal = True
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Fills Rec from the first CISTERA row for MacNum. When no row exists, Rec is left as the
    ''' caller passed it and the result is False.
    ''' </summary>
    Public Function Cistera_GetItem(MacNum As String, ByRef Rec As dbCistera) As Boolean
        Const TableName As String = "CISTERA"

        Dim RetVal As Boolean = False
        Try

            RetVal = False
            Dim SelStr As String = $"SELECT * FROM {TableName} WHERE (MacNum='{FixString(MacNum)}')"
            Using dt As DataTable = FillDataTable(TableName, SelStr)
                If dt.Rows.Count > 0 Then
                    Dim dr As DataRow = dt.Rows(0)

                    Rec = New dbCistera
                    With Rec
                        .MacNum = dr("MacNum")
                        .CistEnabled = dr("CistEnabled")
                        .CistServer = dr("CistServer")
                        .CistPort = dr("CistPort")
                        .CistVolume = dr("CistVolume")
                    End With
                    RetVal = True
                End If
            End Using

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Returns the CistEnabled value of the box's CISTERA row as ExecuteBoolQuery interprets it.
    ''' Any exception gives False.
    ''' </summary>
    Public Function Cistera_IsEnabled(MacNum As String) As Boolean
        Dim RetVal As Boolean = False
        Try

            Dim SQL As String = $"SELECT CistEnabled FROM CISTERA WHERE MacNum='{FixString(MacNum)}'"
            RetVal = ExecuteBoolQuery(SQL)

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any box's CISTERA row already uses Port. A port of zero or less is never
    ''' reported as in use, and no query runs for it.
    ''' </summary>
    Public Function Cistera_PortInUse(Port As Integer) As Boolean
        Dim RetVal As Boolean = False
        Try

            RetVal = False

            If Port > 0 Then
                Dim SQL As String = $"SELECT COUNT(*) FROM CISTERA WHERE (CistPort={Port})"
                If ExecuteIntQuery(SQL) > 0 Then RetVal = True
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' This is called to set an individual Cistera server address.
    ''' It does NOT set the UpdateRequired flag on the BOX.
    ''' </summary>
    Public Function Cistera_SetAddress(MacNum As String, Addr As String, ByRef RecsChanged As Boolean) As Boolean
        Try

            RecsChanged = False

            Dim _Addr As String = FixString(Addr)
            ' The "CistServer <> new value" test leaves rows already holding the address
            ' untouched. As a result, RecsChanged becomes True only when a stored value actually
            ' changes.
            Dim SQL As String = $"UPDATE CISTERA SET CistServer='{_Addr}' WHERE (MacNum='{FixString(MacNum)}') AND (CistServer <> '{_Addr}')"
            If PerformCommand(SQL) > 0 Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This is called to set an individual Cistera server address and port.
    ''' It does NOT set the UpdateRequired flag on the BOX.
    ''' </summary>
    Public Function Cistera_SetAddrPort(MacNum As String, Addr As String, Port As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try

            RecsChanged = False

            Dim _Addr As String = FixString(Addr)
            ' The row is updated when either the server or the port differs, and both columns are
            ' written together. Unchanged rows do not count toward RecsChanged.
            Dim SQL As String = $"UPDATE CISTERA SET CistServer='{_Addr}', CistPort={Port} WHERE (MacNum='{FixString(MacNum)}') AND ((CistServer <> '{_Addr}') OR (CistPort <> {Port}))"
            If PerformCommand(SQL) > 0 Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets CistEnabled for one box. It returns False when no CISTERA row for MacNum was updated.
    ''' </summary>
    Public Function Cistera_SetEnabled(MacNum As String, IsEnabled As Boolean) As Boolean
        Dim RetVal As Boolean
        Try

            RetVal = False
            Dim SQL As String = $"UPDATE CISTERA SET CistEnabled={FixBool(IsEnabled)} WHERE (MacNum='{FixString(MacNum)}')"
            If PerformCommand(SQL) > 0 Then RetVal = True

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' This is called to set the CistEnabled flag on all Cisteras.
    ''' It ALSO sets the UpdateRequired flag on the BOX.
    ''' </summary>
    Public Function Cistera_SetEnabled(NewState As Boolean, ByRef AnyChanged As Boolean) As Boolean
        ' Sets CistEnabled to NewState on the CISTERA rows of all loaded boxes that match the
        ' Cistera device condition. AnyChanged becomes True if either of its two updates touched a
        ' row.
        Dim RetVal As Boolean = False
        Try

            RetVal = False
            AnyChanged = False

            ' An empty condition means no boxes qualify. The method then returns False without
            ' running either update.
            Dim SelCondsStr As String = DevConds_Build(New DevConditionParams(VoipDeviceInfo.DeviceEnums.DevConditionTypes.Cistera))
            If SelCondsStr.Length > 0 Then
                'Create UPDATEREQUIRED updates first...
                Dim SQL As String
                ' Boxes must be flagged before CISTERA changes, because this subquery finds boxes
                ' by their old CistEnabled value. For example, with NewState True it picks boxes
                ' whose row is still disabled. Run after the second update, it would find none and
                ' no box would be flagged. Boxes already flagged are left alone.
                SQL = $"UPDATE BOXES SET UpdateRequired={FixBool(True)} WHERE {BoolCond("UpdateRequired", False)} AND (ScanState={CInt(VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded)}) AND {SelCondsStr} AND (MacNum IN (SELECT DISTINCT MacNum FROM CISTERA WHERE {BoolCond("CistEnabled", (Not NewState))}))"
                If PerformCommand(SQL) > 0 Then AnyChanged = True

                'Then the enabled field
                SQL = $"UPDATE CISTERA SET CistEnabled={FixBool(NewState)} WHERE {BoolCond("CistEnabled", Not NewState)} AND (MacNum IN (SELECT MacNum FROM BOXES WHERE (ScanState={CInt(VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded)}) AND {SelCondsStr}))"
                ' Only rows holding the opposite value are written, so rows already at NewState
                ' are not counted toward AnyChanged.
                If PerformCommand(SQL) > 0 Then AnyChanged = True

                RetVal = True
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Changes the volume only when it differs from the stored value, so RecsChanged reports a real
    ''' change.
    ''' </summary>
    Public Function Cistera_SetVolume(MacNum As String, Volume As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try

            RecsChanged = False

            Dim SQL As String = $"UPDATE CISTERA SET CistVolume={Volume} WHERE (MacNum='{FixString(MacNum)}') AND (CistVolume <> {Volume})"
            If PerformCommand(SQL) > 0 Then RecsChanged = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "CLOCKGATEWAY table"

    ''' <summary>
    ''' Inserts one CLOCKGATEWAY row. It binds 20 positional parameters that must stay in the same
    ''' order as the 20 listed columns and the 20 placeholders. It returns True only when exactly
    ''' one row was affected.
    ''' </summary>
    Public Function ClockGateway_Add(Rec As dbClockGateway) As Boolean
        Dim RetVal As Boolean = False
        Try

            RetVal = False

            Dim SQL As String = $"INSERT INTO CLOCKGATEWAY ([MacNum], [NTPDaemon], [DaytimeDaemon], [PresenceEnable], [PresenceInterval], [BCDEnable], [BCDInterval], [RS485Enable], [RS485Interval], [NTPCorrect], [NTPHour], [NTPMinutes], [LCDTimeFormat], [RestoreLCD], [NTPSynchInt], [DSTStartDate], [DSTStartTime], [DSTEndDate], [DSTEndTime], [DSTTimeOffset]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            Using dbCmd As DbCommand = GetDbCommand(SQL)
                With Rec
                    dbCmd.Parameters.Clear()
                    dbCmd.Parameters.Add(GetDbParameter("@MacNum", .MacNum))
                    dbCmd.Parameters.Add(GetDbParameter("@NTPDaemon", .NTPDaemon))
                    dbCmd.Parameters.Add(GetDbParameter("@DaytimeDaemon", .DaytimeDaemon))
                    dbCmd.Parameters.Add(GetDbParameter("@PresenceEnable", .PresenceEnable))
                    dbCmd.Parameters.Add(GetDbParameter("@PresenceInterval", .PresenceInterval))
                    dbCmd.Parameters.Add(GetDbParameter("@BCDEnable", .BCDEnable))
                    dbCmd.Parameters.Add(GetDbParameter("@BCDInterval", .BCDInterval))
                    dbCmd.Parameters.Add(GetDbParameter("@RS485Enable", .RS485Enable))
                    dbCmd.Parameters.Add(GetDbParameter("@RS485Interval", .RS485Interval))
                    dbCmd.Parameters.Add(GetDbParameter("@NTPCorrect", .NTPCorrect))
                    dbCmd.Parameters.Add(GetDbParameter("@NTPHour", .NTPHour))
                    dbCmd.Parameters.Add(GetDbParameter("@NTPMinutes", .NTPMinutes))
                    dbCmd.Parameters.Add(GetDbParameter("@LCDTimeFormat", .LCDTimeFormat))
                    dbCmd.Parameters.Add(GetDbParameter("@RestoreLCD", .RestoreLCD))
                    dbCmd.Parameters.Add(GetDbParameter("@NTPSynchInt", .NTPSynchInt))
                    dbCmd.Parameters.Add(GetDbParameter("@DSTStartDate", .DSTStartDate))
                    dbCmd.Parameters.Add(GetDbParameter("@DSTStartTime", .DSTStartTime))
                    dbCmd.Parameters.Add(GetDbParameter("@DSTEndDate", .DSTEndDate))
                    dbCmd.Parameters.Add(GetDbParameter("@DSTEndTime", .DSTEndTime))
                    dbCmd.Parameters.Add(GetDbParameter("@DSTTimeOffset", .DSTTimeOffset))
                End With
                If PerformCommand(dbCmd) = 1 Then RetVal = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        ' The result is returned after the Try block, so an exception thrown before the command
        ' runs leaves the result False.
        Return RetVal
    End Function

    ''' <summary>
    ''' Creates or overwrites the CLOCKGATEWAY row for Rec.MacNum, following the same load, copy and
    ''' derive steps as Cistera_AddEdit.
    ''' </summary>
    Public Function ClockGateway_AddEdit(Rec As dbClockGateway) As Boolean
        Const TableName As String = "CLOCKGATEWAY"

        Dim RetVal As Boolean = True
        Try

            ' Unlike the Len check in Cistera_AddEdit, this also rejects a MacNum made only of
            ' whitespace.
            If String.IsNullOrWhiteSpace(Rec.MacNum) Then Return False

            Dim SelStr As String = $"SELECT * FROM {TableName} WHERE (MacNum='{FixString(Rec.MacNum)}')"
            Dim bNewRec As Boolean = False
            Using dt As New DataTable(TableName)
                Using da As DbDataAdapter = GetDbDataAdapter(SelStr)
                    da.FillSchema(dt, SchemaType.Source)
                    da.Fill(dt)

                    Dim dr As DataRow
                    If dt.Rows.Count = 0 Then
                        bNewRec = True
                        dr = dt.NewRow
                        dr("MacNum") = Rec.MacNum
                    Else
                        dr = dt.Rows(0)
                    End If

                    With Rec
                        dr("NTPDaemon") = .NTPDaemon
                        dr("DaytimeDaemon") = .DaytimeDaemon
                        dr("PresenceEnable") = .PresenceEnable
                        dr("PresenceInterval") = .PresenceInterval
                        dr("BCDEnable") = .BCDEnable
                        dr("BCDInterval") = .BCDInterval
                        dr("RS485Enable") = .RS485Enable
                        dr("RS485Interval") = .RS485Interval
                        dr("NTPCorrect") = .NTPCorrect
                        dr("NTPHour") = .NTPHour
                        dr("NTPMinutes") = .NTPMinutes
                        dr("LCDTimeFormat") = .LCDTimeFormat
                        dr("RestoreLCD") = .RestoreLCD
                        dr("NTPSynchInt") = .NTPSynchInt
                        dr("DSTStartDate") = .DSTStartDate
                        dr("DSTStartTime") = .DSTStartTime
                        dr("DSTEndDate") = .DSTEndDate
                        dr("DSTEndTime") = .DSTEndTime
                        dr("DSTTimeOffset") = .DSTTimeOffset
                    End With

                    ' The builder must come from the adapter whose SELECT filled dt so the
                    ' generated INSERT or UPDATE targets the same columns and key.
                    Using dbCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(da) 'Command builder derives it's command from the original 
                        If bNewRec Then
                            dt.Rows.Add(dr)
                            da.InsertCommand = dbCmdBuilder.GetInsertCommand
                        Else
                            da.UpdateCommand = dbCmdBuilder.GetUpdateCommand
                        End If
                        PerformUpdate(da, dt)
                    End Using
                End Using
            End Using

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when at least one CLOCKGATEWAY row exists for MacNum. Any exception gives False.
    ''' </summary>
    Public Function ClockGateway_Exists(MacNum As String) As Boolean
        Dim RetVal As Boolean = False
        Try

            Dim SelStr As String = $"SELECT COUNT(*) FROM CLOCKGATEWAY WHERE (MacNum='{FixString(MacNum)}')"
            If ExecuteIntQuery(SelStr) > 0 Then RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

#End Region

End Class
