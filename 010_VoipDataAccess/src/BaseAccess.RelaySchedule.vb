' Provides database access for three relay tables, each keyed by a box's MacNum: RELAYS848 holds
' per-relay settings, RELAYSCHEDULE holds timed relay events and RELAYSUPERVISE lists the IP
' addresses that supervise each relay. Most methods build SQL text in which string values pass
' through FixString inside quotes and numbers are joined in directly, then hand it to the host's
' PerformCommand, ExecuteIntQuery or FillDataTable. The schedule insert and update instead bind
' positional parameters through GetDbCommand and GetDbParameter. Exceptions are caught and written
' to Trace rather than rethrown, so callers learn of failure only from the Boolean or Integer
' result and the ByRef outputs. RelaySchedule_GetNextID supplies event IDs, and
' RelaySchedule_EventExists lets a caller look for a duplicate event before calling Add or Update.
Imports System.Data.Common
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Relays848 Table"

    ''' <summary>
    ''' Rewrites every editable column of one relay row, found by MacNum plus RelayNum. The result
    ''' is True only when exactly one row is affected, so a missing row (0) and a duplicated key (2
    ''' or more) both give False.
    ''' </summary>
    Public Function Relays848_Update(ByVal RelayRec As DataItems.dbRelay848) As Boolean
        Dim Success As Boolean
        Dim NumRecs As Integer

        Dim SQLCmd As String

        Try
            Success = False

            SQLCmd = "UPDATE RELAYS848 SET Description='" & FixString(RelayRec.Description) & "', " &
                     "DefState='" & FixString(RelayRec.DefState) & "', " &
                     "FollowCode='" & FixString(RelayRec.FollowCode) & "', " &
                     "FollowRelay=" & RelayRec.FollowRelay & ", " &
                     "FollowFormat=" & RelayRec.FollowFormat & ", " &
                     "MonitorInterval=" & RelayRec.MonitorInterval & ", " &
                     "BlinkOn='" & FixString(RelayRec.BlinkOn) & "', " &
                     "BlinkRate=" & RelayRec.BlinkRate & ", " &
                     "SIPActiveTime=" & RelayRec.SIPActiveTime & ", " &
                     "VPHActiveTime=" & RelayRec.VPHActiveTime & ", " &
                     "BaseActiveTime=" & RelayRec.BaseActiveTime & ", " &
                     "CtlMode=" & RelayRec.CtlMode & ", " &
                     "DeactivateMode=" & RelayRec.DeactivateMode &
                     " WHERE (MacNum='" & FixString(RelayRec.MacNum) & "') AND " &
                     "(RelayNum=" & RelayRec.RelayNum & ")"

            NumRecs = PerformCommand(SQLCmd)
            If NumRecs = 1 Then Success = True

            Relays848_Update = Success

        Catch ex As Exception
            ' Success is still False here unless the exception came after the count was checked,
            ' so a failed command reports False.
            Trace.WriteLine(ex.ToString)
            Relays848_Update = Success
        End Try
    End Function

#End Region

#Region "RelaySchedule Table"

    ''' <summary>
    ''' Single-record form that wraps the record in a one-item list and reuses the batch insert. In
    ''' a Boolean function, returning Nothing yields False, so a Nothing record reports failure,
    ''' while an empty list passed to the other overload reports success.
    ''' </summary>
    Public Function RelaySchedule_Add(ByVal Rec As DataItems.dbRelaySchedule) As Boolean
        Try
            If Rec Is Nothing Then Return Nothing
            Dim Recs As New List(Of DataItems.dbRelaySchedule) From {Rec}
            Return RelaySchedule_Add(Recs)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Inserts each record with one reused command object, clearing and re-adding the parameters
    ''' for every record. Nothing or an empty list returns True without touching the database.
    ''' </summary>
    Public Function RelaySchedule_Add(ByVal Recs As List(Of DataItems.dbRelaySchedule)) As Boolean
        Dim SQLCmd As String
        Dim Rec As DataItems.dbRelaySchedule
        Dim Success As Boolean

        Try
            Success = True
            If Recs Is Nothing OrElse Recs.Count = 0 Then Return True

            SQLCmd = "INSERT INTO RELAYSCHEDULE " &
                     "([MacNum], [EventID], [StartTime], [Duration], [RelayNum], [Comment]) " &
                     "VALUES (?,?,?,?,?,?)"
            ' The "?" placeholders are positional, so the Add calls below must stay in the same
            ' order as the column list: MacNum, EventID, StartTime, Duration, RelayNum, Comment.
            Using DBCmd As DbCommand = GetDbCommand(SQLCmd)
                For Each Rec In Recs
                    DBCmd.Parameters.Clear()
                    DBCmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                    DBCmd.Parameters.Add(GetDbParameter("@EventID", Rec.EventID))
                    DBCmd.Parameters.Add(GetDbParameter("@StartTime", Rec.StartTime))
                    DBCmd.Parameters.Add(GetDbParameter("@Duration", Rec.Duration))
                    DBCmd.Parameters.Add(GetDbParameter("@RelayNum", Rec.RelayNum))
                    DBCmd.Parameters.Add(GetDbParameter("@Comment", Rec.Comment))
                    ' A record that does not insert exactly one row marks the whole batch False,
                    ' but the loop carries on and keeps the rows already inserted. Nothing here
                    ' rolls them back.
                    If PerformCommand(DBCmd) <> 1 Then Success = False
                Next
            End Using
            Return Success

        Catch ex As Exception
            ' No Return follows the Try block, so after an exception the function returns False,
            ' the default Boolean.
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Moves every scheduled event of one box from SrcRelay to DstRelay and reports the count
    ''' through NumChanged. For example, events on relays 2, 2 and 3 moved from 2 to 5 give
    ''' NumChanged = 2. When the source and destination are the same, it returns True with 0 and
    ''' issues no command.
    ''' </summary>
    Public Function RelaySchedule_ChangeRelay(ByVal MacNum As String, ByVal SrcRelay As Integer, ByVal DstRelay As Integer, ByRef NumChanged As Integer) As Boolean
        Dim SQLCmd As String
        Dim Success As Boolean

        Try
            Success = True
            NumChanged = 0
            If SrcRelay = DstRelay Then Return True

            SQLCmd = "UPDATE RELAYSCHEDULE " &
                     "SET RelayNum=" & DstRelay & " " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') AND (RelayNum=" & SrcRelay & ")"

            ' NumChanged takes the affected-row count directly. Zero matching events is still
            ' success; only an exception returns False, through the default value.
            NumChanged = PerformCommand(SQLCmd)

            Return Success
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Removes every event for the box. The result is True whenever the command runs, even if
    ''' nothing matched. RecsChanged tells the caller whether any row was actually deleted.
    ''' </summary>
    Public Function RelaySchedule_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim SQLCmd As String

        Try
            RecsChanged = False
            SQLCmd = "DELETE FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "')"

            If PerformCommand(SQLCmd) > 0 Then RecsChanged = True
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same contract as the box-wide delete, limited to one event ID.
    ''' </summary>
    Public Function RelaySchedule_Delete(ByVal MacNum As String, ByVal EventID As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim SQLCmd As String

        Try
            RecsChanged = False
            SQLCmd = "DELETE FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') AND (EventID=" & EventID & ")"

            If PerformCommand(SQLCmd) > 0 Then RecsChanged = True
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same contract as the box-wide delete, limited to the events of one relay.
    ''' </summary>
    Public Function RelaySchedule_DeleteRelay(ByVal MacNum As String, ByVal RelayNum As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim SQLCmd As String

        Try
            RecsChanged = False
            SQLCmd = "DELETE FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') AND (RelayNum=" & RelayNum & ")"

            If PerformCommand(SQLCmd) > 0 Then RecsChanged = True
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Looks for another event on the same box with the same start time, duration and relay. If
    ''' nothing matches, or an exception occurs, the function falls through and returns the default
    ''' False.
    ''' </summary>
    Public Function RelaySchedule_EventExists(ByVal Rec As DataItems.dbRelaySchedule) As Boolean
        Dim SQLCmd As String

        Try
            SQLCmd = "SELECT COUNT(*) " &
                     "FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(Rec.MacNum) & "') " &
                     "AND (StartTime='" & FixString(Rec.StartTime) & "') " &
                     "AND (Duration=" & Rec.Duration & ") " &
                     "AND (RelayNum=" & Rec.RelayNum & ")"

            ' A positive EventID means the record already exists, so its own row is excluded and
            ' an update does not count as a clash with itself. For example, if event 4 at a given
            ' time, duration and relay is checked and only row 4 matches, the count is 0 and the
            ' result is False. If row 7 also matches, the result is True. A new record with
            ' EventID 0 is compared against all rows.
            If Rec.EventID > 0 Then SQLCmd &= " AND (EventID <> " & Rec.EventID & ")"

            If ExecuteIntQuery(SQLCmd) > 0 Then Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Loads every event for the box, ordered by start time, then relay, then duration. Recs is
    ''' replaced with a new list before the query, so the caller never gets Nothing. After a failure
    ''' the list holds whatever rows were copied before the exception.
    ''' </summary>
    Public Function RelaySchedule_GetAll(ByVal MacNum As String,
                                         ByRef Recs As List(Of DataItems.dbRelaySchedule)) As Boolean
        Dim SQLCmd As String
        Dim Rec As DataItems.dbRelaySchedule
        Dim DR As DataRow
        Dim DT As DataTable
        Dim Success As Boolean

        Try
            Success = True
            Recs = New List(Of DataItems.dbRelaySchedule)

            SQLCmd = "SELECT * FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') " &
                     "ORDER BY StartTime, RelayNum, Duration"

            DT = FillDataTable("RELAYSCHEDULE", SQLCmd)
            ' The table is disposed once its rows have been copied into records, so the returned
            ' records do not depend on it.
            Using DT
                For Each DR In DT.Rows
                    Rec = New DataItems.dbRelaySchedule
                    Rec.MacNum = DR("MacNum")
                    Rec.EventID = DR("EventID")
                    Rec.StartTime = DR("StartTime")
                    Rec.Duration = DR("Duration")
                    Rec.RelayNum = DR("RelayNum")
                    Rec.Comment = DR("Comment")
                    Recs.Add(Rec)
                Next
            End Using

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' Same as the box-wide read, but filtered to one relay. RelayNum stays in the ORDER BY even
    ''' though it is constant here, so the ordering clause matches the other overload.
    ''' </summary>
    Public Function RelaySchedule_GetAll(ByVal MacNum As String, ByVal RelayNum As Integer,
                                         ByRef Recs As List(Of DataItems.dbRelaySchedule)) As Boolean
        Dim SQLCmd As String
        Dim Rec As DataItems.dbRelaySchedule
        Dim DR As DataRow
        Dim DT As DataTable
        Dim Success As Boolean

        Try
            Success = True
            Recs = New List(Of DataItems.dbRelaySchedule)

            SQLCmd = "SELECT * FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') AND (RelayNum=" & RelayNum & ") " &
                     "ORDER BY StartTime, RelayNum, Duration"

            DT = FillDataTable("RELAYSCHEDULE", SQLCmd)
            Using DT
                For Each DR In DT.Rows
                    Rec = New DataItems.dbRelaySchedule
                    Rec.MacNum = DR("MacNum")
                    Rec.EventID = DR("EventID")
                    Rec.StartTime = DR("StartTime")
                    Rec.Duration = DR("Duration")
                    Rec.RelayNum = DR("RelayNum")
                    Rec.Comment = DR("Comment")
                    Recs.Add(Rec)
                Next
            End Using

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' Returns the lowest event ID of 1 or more that the box is not using. It returns 0 only when
    ''' an exception occurs, which callers can tell apart because valid IDs start at 1.
    ''' </summary>
    Public Function RelaySchedule_GetNextID(ByVal MacNum As String) As Integer
        Dim SQLCmd As String
        Dim NextID As Integer
        Dim EventID As Integer
        Dim MACStr As String

        Try
            NextID = 0
            MACStr = FixString(MacNum)

            SQLCmd = "SELECT EventID FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & MACStr & "') AND (EventID=1)"

            EventID = ExecuteIntQuery(SQLCmd)

            ' A zero from the first query means no row has ID 1, so 1 is free and is taken before
            ' any gap above it.
            If EventID = 0 Then
                NextID = 1
            Else
                ' Need to find the first available ID, i.e. one that is not used but is less than
                ' some other ID, or is one more than the last ID.
                '
                SQLCmd = "SELECT A.EventID FROM RELAYSCHEDULE AS A " &
                         "WHERE (A.MacNum='" & MACStr & "') " &
                         "AND (NOT EXISTS " &
                         "(SELECT B.EventID FROM RELAYSCHEDULE AS B " &
                         "WHERE (B.MacNum='" & MACStr & "') " &
                         "AND (B.EventID=(A.EventID + 1)))) " &
                         "ORDER BY A.EventID"

                ' Every ID whose successor is missing is listed in ascending order, and the lowest
                ' one plus 1 is the first free ID. For example, IDs 1, 2, 3 and 5 give candidates
                ' 3 and 5, so the result is 4. IDs 1, 2 and 3 give 3, so the result is also 4.
                EventID = ExecuteIntQuery(SQLCmd)
                If EventID >= 1 Then
                    NextID = EventID + 1
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return NextID
    End Function

    ''' <summary>
    ''' Counts all events for the box. The result is the default 0 after an exception, so failure
    ''' cannot be told apart from an empty schedule.
    ''' </summary>
    Public Function RelaySchedule_GetNumEvents(ByVal MacNum As String) As Integer
        Dim SQLCmd As String

        Try
            SQLCmd = "SELECT COUNT(*) FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "')"

            Return ExecuteIntQuery(SQLCmd)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Per-relay count, with the same 0-on-failure behaviour as the box-wide count.
    ''' </summary>
    Public Function RelaySchedule_GetNumEvents(ByVal MacNum As String, ByVal RelayNum As Integer) As Integer
        Dim SQLCmd As String

        Try
            SQLCmd = "SELECT COUNT(*) FROM RELAYSCHEDULE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') AND (RelayNum=" & RelayNum & ")"

            Return ExecuteIntQuery(SQLCmd)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Collects the distinct relay numbers that have at least one scheduled event on the box. The
    ''' set is created before the query, so a box with no events gives an empty set rather than
    ''' Nothing.
    ''' </summary>
    Public Function RelaySchedule_GetUsedRelays(ByVal MacNum As String,
                                          ByRef UsedRelays As HashSet(Of Integer)) As Boolean

        Dim SQLCmd As String
        Dim DR As DataRow
        Dim DT As DataTable
        Dim RelayNum As Integer
        Dim Success As Boolean

        Try
            Success = True
            UsedRelays = New HashSet(Of Integer)

            SQLCmd = "SELECT DISTINCT(RelayNum) FROM RELAYSCHEDULE " & _
                     "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                     "ORDER BY RelayNum"

            DT = FillDataTable("RELAYSCHEDULE", SQLCmd)

            Using DT
                For Each DR In DT.Rows
                    RelayNum = DR("RelayNum")
                    UsedRelays.Add(RelayNum)
                Next
            End Using

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' Rewrites start time, duration, relay and comment of one event, found by MacNum plus EventID.
    ''' Those two key values cannot be changed here. Any row count other than 1, or an exception,
    ''' falls through to the default False.
    ''' </summary>
    Public Function RelaySchedule_Update(ByVal Rec As DataItems.dbRelaySchedule) As Boolean
        Dim SQLCmd As String

        Try
            SQLCmd = "UPDATE RELAYSCHEDULE " &
                     "SET StartTime=?, Duration=?, RelayNum=?, Comment=? " &
                     "WHERE (MacNum=?) AND (EventID=?)"

            Using DBCmd As DbCommand = GetDbCommand(SQLCmd)
                ' Parameters are added in placeholder order: the four SET values first, then the
                ' two WHERE values. Reordering these calls would bind values to the wrong columns.
                DBCmd.Parameters.Clear()
                DBCmd.Parameters.Add(GetDbParameter("@StartTime", Rec.StartTime))
                DBCmd.Parameters.Add(GetDbParameter("@Duration", Rec.Duration))
                DBCmd.Parameters.Add(GetDbParameter("@RelayNum", Rec.RelayNum))
                DBCmd.Parameters.Add(GetDbParameter("@Comment", Rec.Comment))
                DBCmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                DBCmd.Parameters.Add(GetDbParameter("@EventID", Rec.EventID))

                If PerformCommand(DBCmd) = 1 Then
                    Return True
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
#End Region

#Region "RelaySupervise Table"

    ''' <summary>
    ''' Inserts supervision rows through a data adapter rather than hand-written INSERT text.
    ''' Nothing or an empty list returns True immediately.
    ''' </summary>
    Public Function RelaySupervise_Add(ByVal SuperRecs As List(Of DataItems.dbRelaySupervise)) As Boolean
        Dim SQLCmd As String
        Dim DR As DataRow
        Dim Index As Integer

        Try
            If SuperRecs Is Nothing Then Return True
            If SuperRecs.Count = 0 Then Return True

            ' The condition 1=2 never holds, so the adapter fetches the table's schema and no data
            ' rows, giving an empty table to add new rows to.
            SQLCmd = "SELECT * FROM RELAYSUPERVISE WHERE 1=2"

            Using DT As New DataTable("RELAYSUPERVISE")
                Using DBDA As DbDataAdapter = GetDbDataAdapter(SQLCmd)
                    ' FillSchema runs before Fill so the column names and types exist when the new
                    ' rows are populated. It also lets the command builder derive the insert
                    ' command from this SELECT.
                    DBDA.FillSchema(DT, SchemaType.Source)
                    DBDA.Fill(DT)

                    For Index = 0 To SuperRecs.Count - 1
                        DR = DT.NewRow
                        DR("MacNum") = SuperRecs(Index).MacNum
                        DR("RelayNum") = SuperRecs(Index).RelayNum
                        DR("IPAddr") = SuperRecs(Index).IPAddr
                        DT.Rows.Add(DR)
                    Next

                    ' The builder generates the INSERT from the adapter's SELECT, and
                    ' PerformUpdate then sends every added row. The result is True once
                    ' PerformUpdate returns, and the default False after an exception.
                    Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DBDA)
                        DBDA.InsertCommand = DBCB.GetInsertCommand
                        PerformUpdate(DBDA, DT)
                        Return True
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Removes supervision rows for relay numbers at or above NumRelays, keeping those below it.
    ''' For example, NumRelays = 4 deletes relays 4, 5 and so on, and keeps 0 to 3. RecsChanged
    ''' reports whether any row went.
    ''' </summary>
    Public Function RelaySupervise_DeleteExtra(ByVal MacNum As String, ByVal NumRelays As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim SQLCmd As String

        Try
            RecsChanged = False
            SQLCmd = "DELETE FROM RELAYSUPERVISE WHERE " & _
                     "(MacNum='" & FixString(MacNum) & "') AND " & _
                     "(RelayNum >= " & NumRelays & ")"

            If PerformCommand(SQLCmd) > 0 Then RecsChanged = True
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes every supervision row for the box. It returns True unless an exception occurs, and
    ''' RecsChanged tells whether rows were deleted.
    ''' </summary>
    Public Function RelaySupervise_DeleteForBox(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim SQLCmd As String

        Try
            RecsChanged = False
            SQLCmd = "DELETE FROM RELAYSUPERVISE WHERE " & _
                     "(MacNum='" & FixString(MacNum) & "')"

            If PerformCommand(SQLCmd) > 0 Then RecsChanged = True
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes the supervision rows of one relay. The affected count is discarded, so True means
    ''' only that no exception occurred.
    ''' </summary>
    Public Function RelaySupervise_DeleteForRelay(ByVal MacNum As String,
                                                  ByVal RelayNum As Integer) As Boolean
        Dim SQLCmd As String

        Try
            SQLCmd = "DELETE FROM RELAYSUPERVISE WHERE " & _
                     "(MacNum='" & FixString(MacNum) & "') AND " & _
                     "(RelayNum=" & RelayNum & ")"

            PerformCommand(SQLCmd)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes, from the box's other relays, any address that is also assigned to RelayNum, so each
    ''' shared address stays only under RelayNum. For example, if relay 1 has address A, and relay 2
    ''' has A and B, calling this for relay 1 deletes only relay 2's A.
    ''' </summary>
    Public Function RelaySupervise_DeleteConflicts(ByVal MacNum As String,
                                                  ByVal RelayNum As Integer) As Boolean
        Dim SQLCmd As String

        Try
            SQLCmd = "DELETE FROM RELAYSUPERVISE WHERE " &
                     "(MacNum='" & FixString(MacNum) & "') AND " &
                     "(RelayNum <> " & RelayNum & ") AND " &
                     "(IPAddr IN " &
                     "(SELECT B.IPAddr FROM RELAYSUPERVISE AS B " &
                     "WHERE (B.MacNum='" & FixString(MacNum) & "') " &
                     "AND (B.RelayNum=" & RelayNum & ")))"

            PerformCommand(SQLCmd)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gathers the addresses supervising one relay into a set. The set is created first, so the
    ''' caller gets an empty set, never Nothing, when the relay has no rows or the query fails.
    ''' </summary>
    Public Function RelaySupervise_GetAddresses(ByVal MacNum As String, ByVal RelayNum As Integer, ByRef SuperIPS As HashSet(Of String)) As Boolean
        Dim SQLCmd As String
        Dim IPAAddr As String
        Dim DR As DataRow
        Dim DT As DataTable
        Dim Success As Boolean

        Try
            Success = True
            SuperIPS = New HashSet(Of String)

            SQLCmd = "SELECT IPAddr FROM RELAYSUPERVISE " & _
                     "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                     "AND (RelayNum=" & RelayNum & ") " & _
                     "ORDER BY IPAddr"

            DT = FillDataTable("RELAYSUPERVISE", SQLCmd)
            Using DT
                For Each DR In DT.Rows
                    IPAAddr = DR("IPAddr")
                    SuperIPS.Add(IPAAddr)
                Next
            End Using

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Counts the supervision rows for one relay. After an exception the function returns the
    ''' default 0.
    ''' </summary>
    Public Function RelaySupervise_GetNumItems(ByVal MacNum As String,
                                               ByVal RelayNum As Integer) As Integer
        Dim SQLCmd As String
        Dim NumItems As Integer

        Try
            NumItems = 0
            SQLCmd = "SELECT COUNT(*) FROM RELAYSUPERVISE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') " &
                     "AND (RelayNum=" & RelayNum & ")"

            NumItems = ExecuteIntQuery(SQLCmd)

            Return NumItems

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Builds a two-column array with one row per supervising address. Column 0 holds the address
    ''' and column 1 holds the box name matched in AllIPSettings, or an empty string. NumRecs always
    ''' ends equal to the array's row count, and a relay with no rows gives Nothing, 0 and True.
    ''' </summary>
    Public Function RelaySupervise_GetWithNames(ByVal MacNum As String,
                                                ByVal RelayNum As Integer,
                                                ByRef SuperIPS As String(,),
                                                ByRef NumRecs As Integer) As Boolean
        Dim ArrSize As Integer
        Dim Index As Integer
        Dim SuperIPA As String
        Dim BoxName As String
        Dim SQLCmd As String
        Dim DR() As DataRow
        Dim DT As DataTable
        Dim DT2 As DataTable
        Dim Success As Boolean

        Try
            Success = False

            SQLCmd = "SELECT IPAddr FROM RELAYSUPERVISE " & _
                     "WHERE (MacNum='" & FixString(MacNum) & "') " & _
                     "AND (RelayNum=" & RelayNum & ") " & _
                     "ORDER BY IPAddr"

            DT = FillDataTable("RELAYSUPERVISE", SQLCmd, True)
            Using DT
                ArrSize = DT.Rows.Count

                If ArrSize = 0 Then
                    SuperIPS = Nothing
                    Success = True
                Else
                    ReDim SuperIPS(0 To ArrSize - 1, 0 To 1)
                    SQLCmd = "SELECT * FROM AllIPSettings"
                    ' AllIPSettings is read once and then filtered in memory for each address,
                    ' rather than being queried once per address.
                    DT2 = FillDataTable("BOXES", SQLCmd, True)

                    Using DT2
                        For Index = 0 To ArrSize - 1
                            SuperIPA = DT.Rows(Index)("IPAddr")
                            BoxName = ""
                            SQLCmd = "IPAddr='" & SuperIPA & "'"
                            DR = DT2.Select(SQLCmd)
                            ' A name is filled in only when exactly one settings row has the
                            ' address. No match, or several matches, leaves the name empty.
                            If DR.Length = 1 Then
                                BoxName = DR(0)("BoxName")
                            End If

                            SuperIPS(Index, 0) = SuperIPA
                            SuperIPS(Index, 1) = BoxName
                        Next
                        Success = True
                    End Using
                End If
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            ' Finally runs on every exit. After an exception Success is False, so any partly
            ' filled array is dropped and NumRecs becomes 0. Because SuperIPS and NumRecs are
            ' ByRef, these assignments reach the caller even though the return value is already
            ' fixed.
            If Success = False Then
                ArrSize = 0
                SuperIPS = Nothing
            End If
            NumRecs = ArrSize
        End Try

    End Function

#End Region

End Class
