' Reads and writes two router tables: ROUTERINPUTS rows, keyed by MacNum and InputID, each point
' at an OutputList, and ROUTEROUTPUTS rows, keyed by MacNum, OutputList and OutputID, each hold an
' address and port. Most methods build one SQL statement as text, run it through PerformCommand,
' ExecuteIntQuery or FillDataTable, and turn the result into a Boolean or an integer. Exceptions
' are written to the trace and mapped to a failure value rather than thrown. The tables are linked
' through OutputList: inputs refer to lists and outputs fill them, and several queries join the
' two on that column. The address-change methods flag loaded BOXES rows with UpdateRequired before
' rewriting addresses, and report through AnyChanged whether anything was touched.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SQLite
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports Nortavio.Common
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "RouterInputs Table Access"


#Region "Get Methods"

    ''' <summary>
    ''' Reports whether another input on the same box already points at OutputList. ExcludeInputID
    ''' lets an input being edited skip its own row. A query error returns False, which reads the
    ''' same as "not used".
    ''' </summary>
    Public Function RouterInputs_OutputListUsed(ByVal MacNum As String, ByVal OutputList As Integer, ByVal ExcludeInputID As Integer) As Boolean
        Try
            Dim bResult As Boolean = False

            Dim sCmd As String = "SELECT COUNT(*) FROM ROUTERINPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND (OutputList=" & OutputList & ") AND (InputID <> " & ExcludeInputID & ")"
            If ExecuteIntQuery(sCmd) > 0 Then bResult = True

            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any input on the box already uses Port, with no row excluded, so it suits a
    ''' check for a new input. An error again yields False.
    ''' </summary>
    Public Function RouterInputs_PortUsed(ByVal MacNum As String, ByVal Port As Integer) As Boolean
        Try
            Dim bResult As Boolean = False

            Dim sCmd As String = "SELECT COUNT(*) FROM ROUTERINPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND (Port=" & Port & ")"
            If ExecuteIntQuery(sCmd) > 0 Then bResult = True

            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like the two-argument overload but ignores the row whose InputID equals
    ''' ExcludeInputID, so an input being edited can keep its own port.
    ''' </summary>
    Public Function RouterInputs_PortUsed(ByVal MacNum As String, ByVal Port As Integer, ByVal ExcludeInputID As Integer) As Boolean
        Try
            Dim bResult As Boolean = False

            Dim sCmd As String = "SELECT COUNT(*) FROM ROUTERINPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND (Port=" & Port & ") AND (InputID <> " & ExcludeInputID & ")"
            If ExecuteIntQuery(sCmd) > 0 Then bResult = True

            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Update Methods"

    ''' <summary>
    ''' Rewrites the editable columns of one input. MacNum and InputID are only used to find the
    ''' row. Success needs exactly one affected row, so a missing input returns False and nothing is
    ''' inserted.
    ''' </summary>
    Public Function RouterInputs_Update(ByVal InputRec As dbRouterInput) As Boolean
        Try
            Dim bResult As Boolean = False

            ' MCast goes through FixBool and the text fields through FixString before quoting,
            ' while numeric fields are concatenated directly.
            Dim sCmd As String = "UPDATE ROUTERINPUTS SET MCast=" & FixBool(InputRec.MCast) & ", Addr='" & FixString(InputRec.Addr) & "', Port=" & InputRec.Port &
                ", WhiteList=" & InputRec.WhiteList & ", OutputList=" & InputRec.OutputList & ", MCastTTL=" & InputRec.MCastTTL & " WHERE (MacNum='" &
                FixString(InputRec.MacNum) & "') AND (InputID=" & InputRec.InputID & ")"
            If PerformCommand(sCmd) = 1 Then bResult = True

            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves every input on one box from OldAddr:OldPort to NewAddr:NewPort in one statement. The
    ''' affected count is ignored, so True only means no exception occurred, including when nothing
    ''' matched.
    ''' </summary>
    Public Function RouterInputs_UpdateMultiRoutes(ByVal MacNum As String, ByVal OldAddr As String, ByVal OldPort As Integer, ByVal NewAddr As String, ByVal NewPort As Integer) As Boolean
        Try
            Dim sCmd As String = "UPDATE ROUTERINPUTS SET Addr='" & FixString(NewAddr) & "', Port=" & NewPort & " WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                "(Addr='" & FixString(OldAddr) & "') AND (Port=" & OldPort & ")"
            PerformCommand(sCmd)
            Return True
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces OldAddr with NewAddr on all boxes. The BOXES update must run before the
    ''' ROUTERINPUTS update, because its EXISTS test looks for rows still holding OldAddr, and none
    ''' remain once the inputs are rewritten. The return value stays True unless an exception
    ''' occurs.
    ''' </summary>
    Public Function RouterInputs_UpdateRouteAddress(ByVal NewAddr As String, ByVal OldAddr As String, ByRef AnyChanged As Boolean) As Boolean
        Try
            Dim bResult As Boolean = True
            Dim sCmd As String

            ' Cleared up front so the path where nothing is done reports False.
            AnyChanged = False
            ' If the addresses are the same or if either of them is invalid then there is nothing more to do
            If NewAddr <> OldAddr AndAlso (IsDefinedAddress(NewAddr) And IsDefinedAddress(OldAddr)) Then
                ' get any boxes that are using CMF scan mode and trigger a rescan and reroute
                sCmd = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE (ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " &
                    "(EXISTS (SELECT A.MacNum FROM ROUTERINPUTS AS A WHERE (A.MacNum=BOXES.MacNum) AND (A.Addr='" & FixString(OldAddr) & "')))"
                ' AnyChanged becomes True if either this flagging step or the rewrite below
                ' touches a row.
                If PerformCommand(sCmd) > 0 Then AnyChanged = True

                ' update router inputs - we're not selective on MacNum - if the outputs aren't valid for this box then they'll be removed when that box is re-scanned
                sCmd = "UPDATE ROUTERINPUTS SET Addr='" & FixString(NewAddr) & "' WHERE (Addr='" & FixString(OldAddr) & "')"
                ' Unlike RouterInputs_UpdateMultiRoutes, this ignores port and box and rewrites
                ' every row holding OldAddr.
                If PerformCommand(sCmd) > 0 Then AnyChanged = True
            End If
            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#End Region

#Region "RouterOutputs Table Access"


#Region "Add Methods"

    ''' <summary>
    ''' Inserts one output row and returns True only when the command reports exactly one row.
    ''' </summary>
    Public Function RouterOutputs_Add(ByVal OutputRec As dbRouterOutput) As Boolean
        Try
            Dim bResult As Boolean = False

            Dim sCmd As String = "INSERT INTO ROUTEROUTPUTS ([MacNum], [OutputList], [OutputID], [Addr], [Port]) VALUES ('" & FixString(OutputRec.MacNum) & "', " &
                OutputRec.OutputList & ", " & OutputRec.OutputID & ", '" & FixString(OutputRec.Addr) & "', " & OutputRec.Port & ")"
            If PerformCommand(sCmd) = 1 Then bResult = True

            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Bulk insert through a DataTable and DbDataAdapter instead of one INSERT per record. A
    ''' Nothing or empty list counts as success with no database work. bResult only becomes True
    ''' after PerformUpdate returns, so an exception at any stage returns False.
    ''' </summary>
    Public Function RouterOutputs_Add(ByVal OutputRecs As List(Of dbRouterOutput)) As Boolean
        Dim bResult As Boolean = False
        Try
            If OutputRecs Is Nothing Then
                bResult = True
            ElseIf OutputRecs.Count = 0 Then
                bResult = True
            Else

                ' set up the data adapter
                Dim sCmd As String = "SELECT * FROM ROUTEROUTPUTS WHERE 1=2"
                Using DT As New DataTable("ROUTEROUTPUTS")
                    Using DataAdapt As DbDataAdapter = GetDbDataAdapter(sCmd)
                        ' The schema must be in place before rows are built, because the loop
                        ' assigns the columns by name.
                        DataAdapt.FillSchema(DT, SchemaType.Source)
                        DataAdapt.Fill(DT)

                        ' loop through adding new rows
                        Dim DR As DataRow
                        For Each RouterOut As dbRouterOutput In OutputRecs
                            DR = DT.NewRow
                            DR("MacNum") = RouterOut.MacNum
                            DR("OutputList") = RouterOut.OutputList
                            DR("OutputID") = RouterOut.OutputID
                            DR("Addr") = RouterOut.Addr
                            DR("Port") = RouterOut.Port
                            ' Rows added this way are in the Added state, which is what makes the
                            ' adapter issue inserts for them.
                            DT.Rows.Add(DR)
                        Next

                        ' update the database
                        Using DBuilder As DbCommandBuilder = GetDbCommandBuilder(DataAdapt)
                            ' The command builder derives the INSERT from the adapter's SELECT.
                            ' Only an insert command is needed because every row in DT is new.
                            DataAdapt.InsertCommand = DBuilder.GetInsertCommand
                            PerformUpdate(DataAdapt, DT)
                            bResult = True
                        End Using
                    End Using
                End Using

            End If

            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return bResult
        End Try
    End Function

#End Region

#Region "Delete Methods"

    ''' <summary>
    ''' Removes all outputs of one list on a box. The row count is not checked, so deleting an empty
    ''' list still returns True.
    ''' </summary>
    Public Function RouterOutputs_Delete(ByVal MacNum As String, ByVal OutputList As Integer) As Boolean
        Try
            Dim sCmd As String = "DELETE FROM ROUTEROUTPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND (OutputList=" & OutputList & ")"
            PerformCommand(sCmd)
            Return True
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every output row for the box, whatever its list. Returns True unless an exception
    ''' occurs.
    ''' </summary>
    Public Function RouterOutputs_DeleteAll(ByVal MacNum As String) As Boolean
        Try
            Dim sCmd As String = "DELETE FROM ROUTEROUTPUTS WHERE (MacNum='" & FixString(MacNum) & "')"
            PerformCommand(sCmd)
            Return True
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overload for callers that don't need to know whether anything was removed; the flag is
    ''' discarded.
    ''' </summary>
    Public Function RouterOutputs_DeleteUnused(ByVal MacNum As String) As Boolean
        Try
            Dim bAnyRemoved As Boolean
            Return RouterOutputs_DeleteUnused(MacNum, bAnyRemoved)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes output rows on this box whose OutputList is not referred to by any input on the same
    ''' box. For example, with outputs in lists 0 and 2 and inputs pointing only at list 0, the list
    ''' 2 rows go and AnyRemoved becomes True.
    ''' </summary>
    Public Function RouterOutputs_DeleteUnused(ByVal MacNum As String, ByRef AnyRemoved As Boolean) As Boolean
        Try
            AnyRemoved = False
            Dim sCmd As String = "DELETE FROM ROUTEROUTPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND (NOT EXISTS " &
                "(SELECT I.OutputList FROM ROUTERINPUTS AS I WHERE (I.MacNum='" & FixString(MacNum) & "') AND (I.OutputList=ROUTEROUTPUTS.OutputList)))"
            If PerformCommand(sCmd) > 0 Then AnyRemoved = True

            Return True
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region


#Region "Get Methods"

    ''' <summary>
    ''' Matches on MacNum, OutputList, Addr and Port only. OutputID is not compared, so this shows
    ''' whether a destination is already in a list regardless of its ID.
    ''' </summary>
    Public Function RouterOutputs_Exists(ByVal MacNum As String, ByVal OutputList As Integer, ByVal Addr As String, ByVal Port As Integer) As Boolean
        Try
            Dim bResult As Boolean = False

            Dim sCmd As String = "SELECT COUNT(*) FROM ROUTEROUTPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND (OutputList=" & OutputList &
                ") AND (Addr='" & FixString(Addr) & "') AND (Port=" & Port & ")"
            If ExecuteIntQuery(sCmd) > 0 Then bResult = True

            Return bResult

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns every output of the box as new dbRouterOutput records, ordered by list, then
    ''' address, then port.
    ''' </summary>
    Public Function RouterOutputs_GetAll(ByVal MacNum As String, ByRef OutputRecs As List(Of dbRouterOutput)) As Boolean
        Dim bResult As Boolean = False
        Try
            bResult = True

            ' A fresh list replaces whatever the caller passed in, so results never mix with
            ' earlier contents.
            OutputRecs = New List(Of dbRouterOutput)

            Dim sCmd As String = "SELECT * FROM ROUTEROUTPUTS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY OutputList, Addr, Port"

            Using DT As DataTable = FillDataTable("ROUTEROUTPUTS", sCmd)
                Dim R As DataRow
                Dim Rec As dbRouterOutput
                For Each R In DT.Rows
                    Rec = New dbRouterOutput
                    ' CStr and CInt throw on a DBNull column, which lands in the Catch and clears
                    ' the list.
                    Rec.MacNum = CStr(R("MacNum"))
                    Rec.OutputList = CInt(R("OutputList"))
                    Rec.OutputID = CInt(R("OutputID"))
                    Rec.Addr = CStr(R("Addr"))
                    Rec.Port = CInt(R("Port"))
                    OutputRecs.Add(Rec)
                Next
            End Using

            Return bResult
        Catch ex As System.Exception
            bResult = False
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs after either return. bResult is False only when the Catch ran, so a failure
            ' never hands back a partial set.
            If bResult = False Then OutputRecs.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Same as RouterOutputs_GetAll but limited to one OutputList, ordered by address then port,
    ''' with the same clear-on-failure rule.
    ''' </summary>
    Public Function RouterOutputs_GetList(ByVal MacNum As String, ByVal OutputList As Integer, ByRef OutputRecs As List(Of dbRouterOutput)) As Boolean
        Dim bResult As Boolean = False
        Try
            bResult = True

            OutputRecs = New List(Of dbRouterOutput)

            Dim sCmd As String = "SELECT * FROM ROUTEROUTPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND (OutputList=" & OutputList & ") ORDER BY Addr, Port"

            Using DT As DataTable = FillDataTable("ROUTEROUTPUTS", sCmd)
                Dim R As DataRow
                Dim Rec As dbRouterOutput
                For Each R In DT.Rows
                    Rec = New dbRouterOutput
                    Rec.MacNum = CStr(R("MacNum"))
                    Rec.OutputList = CInt(R("OutputList"))
                    Rec.OutputID = CInt(R("OutputID"))
                    Rec.Addr = CStr(R("Addr"))
                    Rec.Port = CInt(R("Port"))
                    OutputRecs.Add(Rec)
                Next
            End Using

            Return bResult
        Catch ex As System.Exception
            bResult = False
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If bResult = False Then OutputRecs.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Finds the lowest list number from 0 to 49 that neither table uses for this box. Returns -1
    ''' when all 50 are taken or the used lists can't be read. For example, used lists 0, 1 and 3
    ''' give 2.
    ''' </summary>
    Public Function RouterOutputs_GetNextListID(ByVal MacNum As String) As Integer
        Dim UsedLists As List(Of Integer) = Nothing
        Dim ResultID As Integer
        Try
            ResultID = -1

            If RouterOutputs_GetUsedLists(MacNum, UsedLists) Then
                ' The search stops at the first free value, so gaps left by removed lists are
                ' reused before higher numbers.
                For I As Integer = 0 To 49
                    If UsedLists.Contains(I) = False Then
                        ResultID = I
                        Exit For
                    End If
                Next
            End If

            Return ResultID
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return ResultID
        End Try
    End Function

    ''' <summary>
    ''' Returns the smallest free OutputID of at least 1 within one list of a box. Returns 0 when no
    ''' value is found or an error occurs.
    ''' </summary>
    Public Function RouterOutputs_GetNextOutputID(ByVal MacNum As String, ByVal OutputList As Integer) As Integer
        Dim ResultID As Integer
        Try
            ResultID = 0

            Dim sCmd As String
            Dim ExistingID As Integer

            ' D holds the processed MacNum once, because the queries below embed it three times.
            Dim D As String = FixString(MacNum)

            ' this is implemented in a way that makes best use of indexing routines
            ' first check if any entry exists that has an ID=1
            sCmd = "SELECT COUNT(*) FROM ROUTEROUTPUTS WHERE (MacNum='" & D & "') AND (OutputList=" & OutputList & ") AND (OutputID=" & 1 & ")"
            ' A zero count for ID 1 means the list is empty or starts above 1, so 1 is free. The
            ' gap query below can't cover this case, since it only yields values that follow an
            ' existing ID.
            If ExecuteIntQuery(sCmd) = 0 Then

                ' if there is no entry with ID=1 then that is the next available value
                ResultID = 1

            Else

                ' if we have a row with ID=1 then find the first row whose next ID is not used
                sCmd = "SELECT A.OutputID FROM ROUTEROUTPUTS AS A WHERE (A.MacNum='" & D & "') AND (A.OutputList=" & OutputList & ") AND " &
                    "(NOT EXISTS (SELECT B.OutputID FROM ROUTEROUTPUTS AS B WHERE (B.MacNum='" & D & "') AND (B.OutputList=" & OutputList & ") AND " &
                    "(B.OutputID=(A.OutputID + 1)))) ORDER BY A.OutputID"
                ' The query lists each existing ID whose successor is absent, lowest first, and
                ' the first ordered value is used. For example, IDs 1, 2 and 4 give candidates 2
                ' and 4, so ExistingID is 2 and the result is 3.
                ExistingID = ExecuteIntQuery(sCmd)

                ' take and return the next value
                If ExistingID >= 1 And ExistingID < Int32.MaxValue Then ResultID = ExistingID + 1

            End If

            Return ResultID
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return ResultID
        End Try
    End Function

    ''' <summary>
    ''' Counts distinct output addresses on the box, but only in lists referred to by an input whose
    ''' MCast column passes BoolCond with True. Two ports on the same address count once. iResult
    ''' stays 0 when the query fails, since the exception is only traced.
    ''' </summary>
    Public Function RouterOutputs_GetNumUnicastDests(ByVal MacNum As String) As Integer
        Dim iResult As Integer
        Try
            ' we need to find all the different addresses we are sending data to
            Dim sCmd As String = "SELECT COUNT(DISTINCT(A.Addr)) FROM ROUTEROUTPUTS AS A WHERE (A.MacNum='" & FixString(MacNum) & "') AND " &
                "(EXISTS (SELECT B.OutputList FROM ROUTERINPUTS AS B WHERE (B.MacNum='" & FixString(MacNum) & "') AND (B.OutputList=A.OutputList) AND " &
                BoolCond("B.MCast", True) & "))"      ' comparison to true - allows for some old 1.8.7 systems that populated this as an integer
            iResult = ExecuteIntQuery(sCmd)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try

        Return iResult
    End Function

    ''' <summary>
    ''' Looks for a list on the box whose only output is this Addr and Port, and returns the lowest
    ''' such OutputList, or -1. The NOT EXISTS rejects any list holding a row with a different
    ''' OutputID. For example, list 3 holding just this destination yields 3, while list 1 holding
    ''' it plus one other output is skipped.
    ''' </summary>
    Public Function RouterOutputs_GetSingleList(ByVal MacNum As String, ByVal Addr As String, ByVal Port As Integer) As Integer
        Dim ResultIndex As Integer
        Try
            ResultIndex = -1
            Dim sCmd As String

            ' first, we take output/ports that isn't in any other list
            ' we select those that can only possibly go to this address/port via the output table
            ' alternatively we could select those that can't go to any other via the input table, but this way is easier coded
            sCmd = "SELECT A.* FROM ROUTEROUTPUTS AS A WHERE (A.MacNum='" & FixString(MacNum) & "') AND (A.Addr='" & FixString(Addr) & "') AND " &
                "(A.Port=" & Port & ") AND (NOT EXISTS (SELECT B.* FROM ROUTEROUTPUTS AS B WHERE (B.MacNum='" & FixString(MacNum) & "') AND " &
                "(B.OutputList=A.OutputList) AND (B.OutputID <> A.OutputID))) ORDER BY A.OutputList"

            Using DT As DataTable = FillDataTable("ROUTEROUTPUTS", sCmd)
                If DT.Rows.Count > 0 Then
                    ' Rows are ordered by OutputList, so row 0 is the lowest matching list.
                    ResultIndex = CInt(DT.Rows(0)("OutputList"))
                End If
            End Using

            Return ResultIndex
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return ResultIndex
        End Try
    End Function

    ''' <summary>
    ''' Collects, in ascending order, the OutputList values that appear in either ROUTEROUTPUTS or
    ''' ROUTERINPUTS for the box, so a list counts as used if either table mentions it. UNION drops
    ''' values found in both. On error it returns False and UsedLists may be partly filled.
    ''' </summary>
    Public Function RouterOutputs_GetUsedLists(ByVal MacNum As String, ByRef UsedLists As List(Of Integer)) As Boolean
        Try
            Dim bResult As Boolean = True
            UsedLists = New List(Of Integer)

            ' we need to get existing lists available on the box
            ' as data is stored independently for controlling devices and managed routers, then used lists may be different for each when they should be the same
            Dim sCmd As String = "SELECT DISTINCT A.OutputList AS ListValue FROM ROUTEROUTPUTS AS A WHERE (A.MacNum='" & FixString(MacNum) & "') UNION SELECT DISTINCT B.OutputList AS " &
                  "ListValue FROM ROUTERINPUTS AS B WHERE (B.MacNum='" & FixString(MacNum) & "') ORDER BY ListValue"

            Dim ThisIndex As Integer
            Using DT As DataTable = FillDataTable("OUTPUTLISTS", sCmd)
                For Each DR As DataRow In DT.Rows
                    ThisIndex = CInt(DR("ListValue"))
                    UsedLists.Add(ThisIndex)
                Next
            End Using

            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Update Methods"

    ''' <summary>
    ''' Output-table counterpart of RouterInputs_UpdateMultiRoutes. It moves every output on one box
    ''' from OldAddr:OldPort to NewAddr:NewPort and returns True unless an exception occurs, even
    ''' when no row matched.
    ''' </summary>
    Public Function RouterOutputs_UpdateMultiRoutes(ByVal MacNum As String, ByVal OldAddr As String, ByVal OldPort As Integer, ByVal NewAddr As String, ByVal NewPort As Integer) As Boolean
        Try
            Dim sCmd As String = "UPDATE ROUTEROUTPUTS SET Addr='" & FixString(NewAddr) & "', Port=" & NewPort & " WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                "(Addr='" & FixString(OldAddr) & "') AND (Port=" & OldPort & ")"
            PerformCommand(sCmd)
            Return True
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Renames OldAddr to NewAddr in outputs on all boxes. It skips any row whose box, list and
    ''' port already have an entry at NewAddr, so the rename never gives a list two entries for one
    ''' destination. Skipped rows keep OldAddr.
    ''' </summary>
    Public Function RouterOutputs_UpdateRouteAddress(ByVal NewAddr As String, ByVal OldAddr As String, ByRef AnyChanged As Boolean) As Boolean
        Try
            Dim bResult As Boolean = True
            Dim sCmd As String

            AnyChanged = False
            ' If the addresses are the same or if either of them is invalid then there is nothing more to do
            If NewAddr <> OldAddr AndAlso (IsDefinedAddress(NewAddr) And IsDefinedAddress(OldAddr)) Then
                ' get any boxes that are using CMF scan mode and trigger a rescan and reroute
                sCmd = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE (ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " &
                    "(EXISTS (SELECT A.MacNum FROM ROUTEROUTPUTS AS A WHERE (A.MacNum=BOXES.MacNum) AND (A.Addr='" & FixString(OldAddr) & "') AND " &
                    "(NOT EXISTS (SELECT B.MacNum FROM ROUTEROUTPUTS AS B WHERE (B.Addr='" & FixString(NewAddr) & "') AND " &
                    "(B.MacNum=A.MacNum) AND (B.OutputList=A.OutputList) AND (B.Port=A.Port)))))"
                ' This uses the same NOT EXISTS as the rename, so only boxes whose outputs will
                ' actually move get flagged. It must run first, because afterwards no moved row
                ' still carries OldAddr. For example, a box with list 0 port 5000 at OldAddr and
                ' no matching entry at NewAddr is flagged.
                If PerformCommand(sCmd) > 0 Then AnyChanged = True

                ' update router outputs - confirm the new address doesn't already exist
                sCmd = "UPDATE ROUTEROUTPUTS SET Addr='" & FixString(NewAddr) & "' WHERE (Addr='" & FixString(OldAddr) & "') AND " &
                    "(NOT EXISTS (SELECT B.MacNum FROM ROUTEROUTPUTS AS B WHERE (B.Addr='" & FixString(NewAddr) & "') AND " &
                    "(B.MacNum=ROUTEROUTPUTS.MacNum) AND (B.OutputList=ROUTEROUTPUTS.OutputList) AND (B.Port=ROUTEROUTPUTS.Port)))"
                ' AnyChanged ends True if at least one box was flagged or one output moved; the
                ' two steps can't be told apart from the flag.
                If PerformCommand(sCmd) > 0 Then AnyChanged = True
            End If
            Return bResult
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#End Region

End Class
