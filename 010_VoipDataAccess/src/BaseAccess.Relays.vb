' Reads and writes relay settings and relay group membership rows for one device (MacNum) or one
' dial code, using data helpers such as FillDataTable, ExecuteIntQuery, PerformCommand and
' GetDbDataAdapter. Reads create a new collection, pass it back ByRef, and copy each row into
' dbRelay records through Relays_GetRowValues. Writes take one of three forms: a parameterized
' batch insert, an adapter-based add-or-update through Relays_SetRowValues, or a direct UPDATE or
' DELETE limited to one MacNum that reports through RecsChanged whether any row was touched. Every
' method catches its own exceptions, writes them to Trace and signals failure through its return
' value instead of throwing.
Imports System.Data.Common
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Relay Group Members Functions"

    ''' <summary>
    ''' Builds the members of one dial code's group, keyed by each record's CodeString. Rows with an
    ''' empty CodeString are dropped, and when two rows give the same CodeString only the first in
    ''' DestCode, DestRelay order is kept. Returns True only if every row was read.
    ''' </summary>
    Public Function RelayGroupMems_GetMembers(ByRef MemRecs As Dictionary(Of String, VoipDataAccess.DataItems.dbControlGroupMems), ByVal DialCode As String) As Boolean

        Dim RetVal As Boolean = False

        Try
            ' The dictionary is created before the query so that the Finally block has an instance
            ' to clear. Any dictionary the caller passed in is replaced, not appended to.
            MemRecs = New Dictionary(Of String, VoipDataAccess.DataItems.dbControlGroupMems)

            Dim SQL As String = "SELECT * FROM RELAYGROUPMEMS WHERE (DialCode='" & FixString(DialCode) & "') ORDER BY DestCode, DestRelay"
            Using dbTbl As DataTable = FillDataTable("RELAYGROUPMEMS", SQL)
                Dim CodeStr As String
                Dim dbRow As DataRow
                Dim MemRec As VoipDataAccess.DataItems.dbControlGroupMems
                For Each dbRow In dbTbl.Rows
                    MemRec = New VoipDataAccess.DataItems.dbControlGroupMems
                    MemRec.DialCode = CStr(dbRow("DialCode"))
                    MemRec.DestCode = CStr(dbRow("DestCode"))
                    MemRec.DestRelay = CInt(dbRow("DestRelay"))
                    ' If this value or any earlier column cannot be converted, the exception ends
                    ' the whole read, and the Finally block then empties the dictionary.
                    MemRec.DestFormat = CType(dbRow("DestFormat"), VoipDeviceInfo.DeviceEnums.CodeMapFormats)

                    ' CodeString is read only after all four fields are assigned, so the key
                    ' reflects this row's values.
                    CodeStr = MemRec.CodeString
                    If CodeStr.Length > 0 Then
                        If Not MemRecs.ContainsKey(CodeStr) Then
                            MemRecs.Add(CodeStr, MemRec)
                        End If
                    End If
                Next
                RetVal = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' If an exception occurs partway through the rows, RetVal is still False here, so a
            ' partly filled dictionary is never returned.
            If Not RetVal Then MemRecs.Clear()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Checks all dial codes in one query, so callers learn only that some group is oversized, not
    ''' which one.
    ''' </summary>
    Public Function RelayGroupMems_MaxExceeded() As Boolean

        Dim RetVal As Boolean = False
        Try
            RetVal = False

            ' Counts the groups that have more than MAX_CTRL_GROUP_ITEMS (80) member rows. One group
            ' with 81 rows is enough to return True, while a group with exactly 80 is not. A failed
            ' query also returns False.
            Dim SQL As String = "SELECT COUNT(*) FROM (SELECT DialCode, COUNT(*) AS NumMems FROM RELAYGROUPMEMS GROUP BY DialCode) AS A" &
            " WHERE (A.NumMems > " & CStr(VoipDeviceInfo.DeviceConstants.MAX_CTRL_GROUP_ITEMS) & ")"

            Dim NumRecs As Integer = ExecuteIntQuery(SQL)
            If NumRecs > 0 Then RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

#End Region

#Region "Relays Functions"

    ''' <summary>
    ''' Copies every RELAYS column into a dbRelay that the caller has already created. Returns False
    ''' if either argument is Nothing or a conversion fails. After a failure, fields assigned before
    ''' the failing column keep their new values, so the record can be partly filled. The column
    ''' names must stay in step with Relays_SetRowValues and the INSERT in Relays_Add.
    ''' </summary>
    Private Function Relays_GetRowValues(ByRef dbRow As DataRow, ByRef RelayRec As VoipDataAccess.DataItems.dbRelay) As Boolean

        Dim RetVal As Boolean = False

        Try
            RetVal = False

            If Not ((dbRow Is Nothing) Or (RelayRec Is Nothing)) Then
                RelayRec.MacNum = CStr(dbRow("MacNum"))
                RelayRec.RelayNum = CInt(dbRow("RelayNum"))
                ' The columns channel, type and function have names that differ from the record
                ' properties, and the SQL in this class writes type and function in brackets.
                RelayRec.Channel = CInt(dbRow("channel"))
                RelayRec.RelayType = CInt(dbRow("type"))
                RelayRec.RelayFunction = CInt(dbRow("function"))
                RelayRec.ClockType = CInt(dbRow("ClockType"))
                RelayRec.FailThreshold = CInt(dbRow("FailThreshold"))
                RelayRec.Description = CStr(dbRow("Description"))
                RelayRec.NotifyDelay = CInt(dbRow("NotifyDelay"))
                RelayRec.RelayTone = CStr(dbRow("RelayTone"))
                RelayRec.DoorTime = CInt(dbRow("DoorTime"))
                RelayRec.PulseHour = CInt(dbRow("PulseHour"))
                RelayRec.PulseMins = CInt(dbRow("PulseMins"))
                RelayRec.PulseSecs = CInt(dbRow("PulseSecs"))
                RelayRec.PulseDuration = CInt(dbRow("PulseDuration"))
                ' A DBNull in any of these columns makes its conversion throw, and the method then
                ' returns False.
                RelayRec.ScheduleEnable = CBool(dbRow("ScheduleEnable"))
                RelayRec.LowerPriority = CInt(dbRow("LowerPriority"))
                RelayRec.UpperPriority = CInt(dbRow("UpperPriority"))

                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Writes the same 18 columns from the record into the row. The row's table must already have
    ''' these columns, which Relays_AddEdit ensures with FillSchema; a missing column throws, and
    ''' the method returns False.
    ''' </summary>
    Private Function Relays_SetRowValues(ByRef dbRow As DataRow, ByRef RelayRec As VoipDataAccess.DataItems.dbRelay) As Boolean

        Dim RetVal As Boolean = False

        Try
            RetVal = False

            If Not ((dbRow Is Nothing) Or (RelayRec Is Nothing)) Then
                dbRow("MacNum") = RelayRec.MacNum
                dbRow("RelayNum") = RelayRec.RelayNum
                dbRow("channel") = RelayRec.Channel
                dbRow("type") = RelayRec.RelayType
                dbRow("function") = RelayRec.RelayFunction
                dbRow("ClockType") = RelayRec.ClockType
                dbRow("FailThreshold") = RelayRec.FailThreshold
                dbRow("Description") = RelayRec.Description
                dbRow("NotifyDelay") = RelayRec.NotifyDelay
                dbRow("RelayTone") = RelayRec.RelayTone
                dbRow("DoorTime") = RelayRec.DoorTime
                dbRow("PulseHour") = RelayRec.PulseHour
                dbRow("PulseMins") = RelayRec.PulseMins
                dbRow("PulseSecs") = RelayRec.PulseSecs
                dbRow("PulseDuration") = RelayRec.PulseDuration
                dbRow("ScheduleEnable") = RelayRec.ScheduleEnable
                dbRow("LowerPriority") = RelayRec.LowerPriority
                dbRow("UpperPriority") = RelayRec.UpperPriority

                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Inserts each record with one reused command. A list that is Nothing or empty returns True
    ''' and does nothing. If an insert reports a count other than 1, the result becomes False but
    ''' the loop carries on, and earlier inserts stay in place. An exception stops the loop at that
    ''' record.
    ''' </summary>
    Public Function Relays_Add(ByVal RelayRecs As List(Of VoipDataAccess.DataItems.dbRelay)) As Boolean

        Dim RetVal As Boolean = False

        Try
            RetVal = True

            If RelayRecs IsNot Nothing Then
                If RelayRecs.Count > 0 Then
                    ' With ? placeholders, values bind by position, so the Add calls below must
                    ' follow this column order exactly.
                    Dim SQL As String = "INSERT INTO RELAYS ([MacNum], [RelayNum], [channel], [type], [function], [ClockType], [FailThreshold], [Description], [NotifyDelay], [RelayTone], [DoorTime]," &
                        " [PulseHour], [PulseMins], [PulseSecs], [PulseDuration], [ScheduleEnable], [LowerPriority], [UpperPriority]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    Using dbCommand As DbCommand = GetDbCommand(SQL)
                        For Each RelayRec As VoipDataAccess.DataItems.dbRelay In RelayRecs
                            ' The list is cleared on each pass so the command holds exactly this
                            ' record's 18 values; without this it would grow by 18 parameters per
                            ' record.
                            dbCommand.Parameters.Clear()
                            dbCommand.Parameters.Add(GetDbParameter("@MacNum", RelayRec.MacNum))
                            dbCommand.Parameters.Add(GetDbParameter("@RelayNum", RelayRec.RelayNum))
                            dbCommand.Parameters.Add(GetDbParameter("@Channel", RelayRec.Channel))
                            dbCommand.Parameters.Add(GetDbParameter("@RelayType", RelayRec.RelayType))
                            dbCommand.Parameters.Add(GetDbParameter("@RelayFunction", RelayRec.RelayFunction))
                            dbCommand.Parameters.Add(GetDbParameter("@ClockType", RelayRec.ClockType))
                            dbCommand.Parameters.Add(GetDbParameter("@FailThreshold", RelayRec.FailThreshold))
                            dbCommand.Parameters.Add(GetDbParameter("@Description", RelayRec.Description))
                            dbCommand.Parameters.Add(GetDbParameter("@NotifyDelay", RelayRec.NotifyDelay))
                            dbCommand.Parameters.Add(GetDbParameter("@RelayTone", RelayRec.RelayTone))
                            dbCommand.Parameters.Add(GetDbParameter("@DoorTime", RelayRec.DoorTime))
                            dbCommand.Parameters.Add(GetDbParameter("@PulseHour", RelayRec.PulseHour))
                            dbCommand.Parameters.Add(GetDbParameter("@PulseMins", RelayRec.PulseMins))
                            dbCommand.Parameters.Add(GetDbParameter("@PulseSecs", RelayRec.PulseSecs))
                            dbCommand.Parameters.Add(GetDbParameter("@PulseDuration", RelayRec.PulseDuration))
                            dbCommand.Parameters.Add(GetDbParameter("@ScheduleEnable", RelayRec.ScheduleEnable))
                            dbCommand.Parameters.Add(GetDbParameter("@LowerPriority", RelayRec.LowerPriority))
                            dbCommand.Parameters.Add(GetDbParameter("@UpperPriority", RelayRec.UpperPriority))
                            If PerformCommand(dbCommand) <> 1 Then RetVal = False
                        Next
                    End Using
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Adds or updates the row identified by MacNum plus RelayNum. It loads any matching row, sets
    ''' its values in place or on a new row, and lets a command builder produce the matching INSERT
    ''' or UPDATE. An empty or Nothing MacNum returns False without a query, since Len gives 0 for
    ''' both.
    ''' </summary>
    Public Function Relays_AddEdit(ByVal RelayRec As VoipDataAccess.DataItems.dbRelay) As Boolean

        Dim RetVal As Boolean = False
        Try
            RetVal = True

            If Len(RelayRec.MacNum) = 0 Then
                RetVal = False
            Else
                Dim SQL As String = "SELECT * FROM RELAYS WHERE (MacNum='" & FixString(RelayRec.MacNum) & "')" &
                                    " AND (RelayNum=" & RelayRec.RelayNum.ToString & ")"

                Using dbTbl As New DataTable("RELAYS")
                    Using dbAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                        Dim bNewRec As Boolean = False
                        ' FillSchema gives the table its columns even when Fill finds no row,
                        ' which NewRow needs so that Relays_SetRowValues has columns to write
                        ' into.
                        dbAdapter.FillSchema(dbTbl, SchemaType.Source)
                        dbAdapter.Fill(dbTbl)

                        Dim dbRow As DataRow
                        If dbTbl.Rows.Count = 0 Then
                            bNewRec = True
                            dbRow = dbTbl.NewRow
                        Else
                            ' If more than one row matches, only the first is changed.
                            dbRow = dbTbl.Rows(0)
                        End If

                        If Not Relays_SetRowValues(dbRow, RelayRec) Then
                            RetVal = False
                        Else
                            Using dbBuilder As DbCommandBuilder = GetDbCommandBuilder(dbAdapter)
                                If bNewRec Then
                                    ' A new row joins the table only after its values are set, so
                                    ' a failed Relays_SetRowValues leaves the table unchanged. For
                                    ' an existing row, editing it marks it Modified, which is what
                                    ' the update command sends.
                                    dbTbl.Rows.Add(dbRow)
                                    dbAdapter.InsertCommand = dbBuilder.GetInsertCommand
                                Else
                                    dbAdapter.UpdateCommand = dbBuilder.GetUpdateCommand
                                End If
                                ' The result stays True unless this call throws; the value
                                ' PerformUpdate returns is not examined.
                                PerformUpdate(dbAdapter, dbTbl)
                            End Using
                        End If

                    End Using
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Deletes every relay row of one device. Success and change are reported separately: a device
    ''' with no relay rows gives True with RecsChanged False.
    ''' </summary>
    Public Function Relays_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            Dim SQL As String = "DELETE FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim NumDeleted As Integer = PerformCommand(SQL)
            If NumDeleted > 0 Then RecsChanged = True
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Keeps relay numbers below NumRelays and deletes the rest. For example, NumRelays 4 keeps 0
    ''' to 3 and deletes 4 and above. NumRelays 0 deletes every row whose RelayNum is 0 or more.
    ''' </summary>
    Public Function Relays_DeleteExtra(ByVal MacNum As String, ByVal NumRelays As Integer, ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            Dim SQL As String = "DELETE FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "') AND (RelayNum >= " & NumRelays.ToString & ")"
            Dim NumDeleted As Integer = PerformCommand(SQL)
            If NumDeleted > 0 Then RecsChanged = True
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' True when at least one relay on the device has this function. A failed query also gives
    ''' False, so callers cannot tell an error from an unused function.
    ''' </summary>
    Public Function Relays_FunctionUsed(ByVal MacNum As String, ByVal RelayFunction As Integer) As Boolean

        Dim RetVal As Boolean = False
        Try
            RetVal = False

            Dim SQL As String = "SELECT COUNT(*) FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "')" &
            " AND ([function]=" & RelayFunction.ToString & ")"

            Dim NumRecs As Integer = ExecuteIntQuery(SQL)
            If NumRecs > 0 Then RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds a dictionary of the device's relays keyed by RelayNum. A row that fails conversion is
    ''' skipped and the result becomes False, but the loop continues, so callers may get a partial
    ''' dictionary together with False. A repeated RelayNum makes Add throw, which returns False
    ''' with the rows read so far.
    ''' </summary>
    Public Function Relays_GetAll(ByRef RelayRecs As Dictionary(Of Integer, VoipDataAccess.DataItems.dbRelay), ByVal MacNum As String) As Boolean

        Dim RetVal As Boolean
        Try
            RetVal = True

            RelayRecs = New Dictionary(Of Integer, VoipDataAccess.DataItems.dbRelay)

            Dim SQL As String = "SELECT * FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY RelayNum"
            Using dbTbl As DataTable = FillDataTable("RELAYS", SQL)
                Dim RelNum As Integer
                Dim dbRow As DataRow
                Dim RelRec As VoipDataAccess.DataItems.dbRelay
                For Each dbRow In dbTbl.Rows
                    ' The key is read separately from Relays_GetRowValues, so a DBNull RelayNum
                    ' throws here before the record is built.
                    RelNum = CInt(dbRow("RelayNum"))
                    RelRec = New VoipDataAccess.DataItems.dbRelay
                    If Relays_GetRowValues(dbRow, RelRec) Then
                        RelayRecs.Add(RelNum, RelRec)
                    Else
                        RetVal = False
                    End If

                Next
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' With RelayNum at 0 or more, reads that relay's threshold. With a negative RelayNum, takes
    ''' the highest threshold over the device. Only Supervise relays with a threshold above 0
    ''' count, so thresholds 3, 0 and 5 give 5. Returns 0 if the query fails.
    ''' </summary>
    Public Function Relays_GetFailThreshold(ByVal MacNum As String, ByVal RelayNum As Integer) As Integer

        Dim RetVal As Integer = 0

        Try
            Dim SQL As String
            ' RelayNum 0 is a real relay, so only negative values choose the device-wide maximum.
            If RelayNum >= 0 Then
                SQL = "SELECT FailThreshold FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "')" &
                    " AND ([function]=" & CInt(VoipDeviceInfo.DeviceEnums.RelayFuncsStnd.Supervise) & ")" &
                    " AND (FailThreshold > 0)" &
                    " AND (RelayNum=" & RelayNum.ToString & ")"
            Else
                SQL = "SELECT MAX(FailThreshold) FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "')" &
                    " AND ([function]=" & CInt(VoipDeviceInfo.DeviceEnums.RelayFuncsStnd.Supervise) & ")" &
                    " AND (FailThreshold > 0)"
            End If
            RetVal = ExecuteIntQuery(SQL)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Replaces RelayRec only when a matching row exists. If none matches, the caller's record is
    ''' left alone and the result is False. If conversion fails, RelayRec already holds the new,
    ''' partly filled record, yet the result is False.
    ''' </summary>
    Public Function Relays_GetItem(ByRef RelayRec As VoipDataAccess.DataItems.dbRelay, ByVal MacNum As String, ByVal RelayNum As Integer) As Boolean

        Dim RetVal As Boolean = False
        Try
            Dim SQL As String = "SELECT * FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "')" &
                " AND (RelayNum=" & RelayNum.ToString & ")"

            Using dbTbl As DataTable = FillDataTable("RELAYS", SQL)
                If dbTbl.Rows.Count > 0 Then
                    Dim dbRow As DataRow = dbTbl.Rows(0)
                    RelayRec = New VoipDataAccess.DataItems.dbRelay
                    If Relays_GetRowValues(dbRow, RelayRec) Then RetVal = True
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the set of relay numbers stored for the device. No rows gives an empty set with
    ''' True. On an exception the set keeps whatever numbers were added before the failure.
    ''' </summary>
    Public Function Relays_GetLoadedNums(ByVal MacNum As String, ByRef RelayNums As HashSet(Of Integer)) As Boolean

        Dim RetVal As Boolean
        Try
            RelayNums = New HashSet(Of Integer)

            Dim SQL As String = "SELECT RelayNum FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY RelayNum"
            Using dbTbl As DataTable = FillDataTable("RELAYS", SQL)
                If dbTbl.Rows.Count > 0 Then
                    Dim RelNum As Integer
                    Dim dbRow As DataRow
                    For Each dbRow In dbTbl.Rows
                        RelNum = CInt(dbRow("RelayNum"))
                        RelayNums.Add(RelNum)
                    Next
                End If
            End Using
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Collects the numbers of relays whose function IsScheduleRelay accepts for the given
    ''' RelayStyle. With EnabledOnly True, only rows with ScheduleEnable set are included; with
    ''' False, the flag is ignored. For example, a schedule relay with ScheduleEnable off is
    ''' included when EnabledOnly is False and left out when it is True.
    ''' </summary>
    Public Function Relays_GetScheduleNums(ByVal MacNum As String, ByVal RelayStyle As VoipDeviceInfo.DeviceEnums.RelayStyles, ByVal EnabledOnly As Boolean, ByRef RelayNums As HashSet(Of Integer)) As Boolean

        Dim RetVal As Boolean
        Try
            RelayNums = New HashSet(Of Integer)

            Dim SQL As String = "SELECT * FROM RELAYS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY RelayNum"
            Using dbTbl As DataTable = FillDataTable("RELAYS", SQL)
                If dbTbl.Rows.Count > 0 Then
                    Dim RelNum, RelFunc As Integer
                    Dim bEnabled As Boolean
                    For Each dbRow As DataRow In dbTbl.Rows
                        RelNum = CInt(dbRow("RelayNum"))
                        RelFunc = CInt(dbRow("function"))
                        bEnabled = CBool(dbRow("ScheduleEnable"))

                        ' AndAlso checks the function first, so the enable test only matters for
                        ' schedule relays.
                        If VoipDeviceInfo.DeviceInfo.IsScheduleRelay(RelayStyle, RelFunc) AndAlso (bEnabled Or (Not EnabledOnly)) Then RelayNums.Add(RelNum)

                    Next
                End If
            End Using
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Sets FailThreshold to 0 on every relay of the device. Rows already at 0 are excluded from
    ''' the update, so the affected count, and therefore RecsChanged, reflects only real changes.
    ''' </summary>
    Public Function Relays_ResetFailThreshold(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            Dim SQL As String = "UPDATE RELAYS SET FailThreshold=0 WHERE (FailThreshold <> 0)" &
                " AND (MacNum='" & FixString(MacNum) & "')"
            Dim NumUpdated As Integer = PerformCommand(SQL)
            If NumUpdated > 0 Then
                RecsChanged = True
            End If
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Uses the same pattern for NotifyDelay: only nonzero rows are updated, so RecsChanged is True
    ''' only if some delay was actually cleared.
    ''' </summary>
    Public Function Relays_ResetNotifyDelay(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            Dim SQL As String = "UPDATE RELAYS SET NotifyDelay=0 WHERE (NotifyDelay <> 0)" &
                                " AND (MacNum='" & FixString(MacNum) & "')"
            Dim NumUpdated As Integer = PerformCommand(SQL)
            If NumUpdated > 0 Then
                RecsChanged = True
            End If
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Moves every relay of the device that has OldFunc to NewFunc and returns its settings to
    ''' defaults: numeric controls 0, RelayTone empty, scheduling off, and priority set to
    ''' PRIORITY_MIN through PRIORITY_MAX. MacNum, RelayNum, channel and Description are left as
    ''' they are. Equal functions skip the update and return True with RecsChanged False.
    ''' </summary>
    Public Function Relays_ResetByFunction(ByVal MacNum As String, ByVal OldFunc As Integer, ByVal NewFunc As Integer, ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            If OldFunc <> NewFunc Then
                ' The string ends with a comma so that the ScheduleEnable clause can follow it.
                ' Relays_ResetFunctions builds the same list, so the two must change together.
                Dim curControls As String = "ClockType=0, PulseHour=0, PulseMins=0, PulseSecs=0, PulseDuration=0, FailThreshold=0, NotifyDelay=0, RelayTone='', DoorTime=0, [type]=0, [function]=" & NewFunc.ToString & ","

                Dim SQL As String = "UPDATE RELAYS SET " & curControls &
                    " ScheduleEnable=" & FixBool(False) & ", LowerPriority=" & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MIN) & ", UpperPriority=" & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MAX) &
                    " WHERE (MacNum='" & FixString(MacNum) & "') AND ([function]=" & OldFunc.ToString & ")"
                Dim NumUpdated As Integer = PerformCommand(SQL)
                If NumUpdated > 0 Then
                    RecsChanged = True
                End If
            End If
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Clears DoorTime for the device. Rows already at 0 are excluded, so RecsChanged is True only
    ''' if some value changed.
    ''' </summary>
    Public Function Relays_ResetDoorTime(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            Dim SQL As String = "UPDATE RELAYS SET DoorTime=0" &
                " WHERE (MacNum='" & FixString(MacNum) & "') AND (DoorTime <> 0)"
            Dim NumUpdated As Integer = PerformCommand(SQL)
            If NumUpdated > 0 Then
                RecsChanged = True
            End If
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the same full reset as Relays_ResetByFunction but sets the function to
    ''' RelayFuncDefault. It acts on the device's relays whose function appears in RelayFuncs, or on
    ''' all of them when the list is Nothing or empty. No condition excludes rows already at the
    ''' defaults, so RecsChanged is True whenever any row matched.
    ''' </summary>
    Public Function Relays_ResetFunctions(ByVal MacNum As String, ByVal RelayFuncDefault As Integer, ByVal RelayFuncs As List(Of Integer), ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            Dim curControls As String = "ClockType=0, PulseHour=0, PulseMins=0, PulseSecs=0, PulseDuration=0, FailThreshold=0, NotifyDelay=0, RelayTone='', DoorTime=0, [type]=0, [function]=" & RelayFuncDefault.ToString & ","

            Dim SQL As String = "UPDATE RELAYS SET " & curControls &
                        " ScheduleEnable=" & FixBool(False) & ", LowerPriority=" & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MIN) & ", UpperPriority=" & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MAX) &
                        " WHERE (MacNum='" & FixString(MacNum) & "')"
            If RelayFuncs IsNot Nothing Then
                If RelayFuncs.Count > 0 Then
                    ' The function condition is joined with AND, so it can only narrow the rows
                    ' already limited to this MacNum.
                    Dim FuncCodes As String = Build_FieldMatchCond("[function]", RelayFuncs, False)
                    SQL &= " AND " & FuncCodes
                End If
            End If
            Dim NumUpdated As Integer = PerformCommand(SQL)
            If NumUpdated > 0 Then
                RecsChanged = True
            End If
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Restores the default priority range for the device. A row counts as changed if either bound
    ''' differs, so a row with LowerPriority at PRIORITY_MIN but UpperPriority below PRIORITY_MAX
    ''' still matches through the OR and sets RecsChanged.
    ''' </summary>
    Public Function Relays_ResetPriority(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Try
            RecsChanged = False

            Dim SQL As String = "UPDATE RELAYS SET LowerPriority=" & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MIN) & ", UpperPriority=" & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MAX) &
                " WHERE (MacNum='" & FixString(MacNum) & "') AND ((LowerPriority <> " & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MIN) & ") OR (UpperPriority <> " & CStr(VoipDeviceInfo.DeviceConstants.PRIORITY_MAX) & "))"
            Dim NumUpdated As Integer = PerformCommand(SQL)
            If NumUpdated > 0 Then
                RecsChanged = True
            End If
            RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

#End Region

End Class
