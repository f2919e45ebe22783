' Reads and maintains three related tables for control groups: RELAYGROUP holds each group's
' DialCode and name, RELAYGROUPMEMS holds its member relays as DestCode, DestRelay and DestFormat,
' and RELAYGROUPENTRY holds per-device rows keyed by MacNum and DialCode, which are counted as
' conflicts. Every method builds SQL text and runs it through the host's FillDataTable,
' ExecuteIntQuery, PerformCommand or a data adapter. Each method writes any exception to Trace and
' reports failure as a False or zero return; where a Finally block does so, it also empties the
' ByRef result list. Member changes and group code changes also flag rows in BOXES with
' UpdateRequired, either directly or through Boxes_SetUpdateRequiredForDevCondition.
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports System.Data.Common
Imports System.Data.SQLite

Partial Public Class BaseAccess
   Inherits AccessHost

#Region "RELAYGROUP table"

   ''' <summary>
   ''' Loads every group ordered by DialCode. Two correlated subqueries count, for each group, the
   ''' RELAYGROUPENTRY rows (NumConflicts) and the RELAYGROUPMEMS rows (NumMembers) that share its
   ''' DialCode. Returns True with an empty list when the table is empty; on any exception the
   ''' Finally block empties the list and False is returned.
   ''' </summary>
   Public Function RelayGroup_GetAll(ByRef GroupRecs As List(Of dbControlGroup)) As Boolean
      Dim Success As Boolean

      Try
         GroupRecs = New List(Of dbControlGroup)

         Dim SQL As String
         SQL = "SELECT R.*, (SELECT COUNT(*) FROM RELAYGROUPENTRY AS E WHERE (E.DialCode=R.DialCode)) " &
               "AS NumConflicts, (SELECT COUNT(*) FROM RELAYGROUPMEMS AS M WHERE (M.DialCode=R.DialCode)) " &
               "AS NumMembers FROM RELAYGROUP AS R ORDER BY R.DialCode"

         Dim dt As DataTable
         dt = FillDataTable("RELAYGROUP", SQL)
         Using dt
            Dim rec As DataRow
            Dim GroupRec As dbControlGroup
            For Each rec In dt.Rows
               GroupRec = New dbControlGroup
               GroupRec.DialCode = CStr(rec("DialCode"))
               GroupRec.GroupName = CStr(rec("GroupName"))
               GroupRec.NumMembers = CInt(rec("NumMembers"))
               GroupRec.NumConflicts = CInt(rec("NumConflicts"))
               GroupRecs.Add(GroupRec)
            Next

            ' Success is set only after every row converts, so a failing CStr or CInt on one row
            ' leaves it False and the Finally block discards the rows already added.
            Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)

      Finally
         If Success = False Then
            GroupRecs.Clear()
         End If
      End Try

      Return Success

   End Function

   ''' <summary>
   ''' Builds code map entries for groups only, ordered by DialCode, with the group name as the
   ''' description; it follows the same empty-list-on-failure rule as RelayGroup_GetAll.
   ''' </summary>
   Public Function RelayGroup_GetAllForMap(ByRef MapRecs As List(Of dbCodeMap)) As Boolean
      Dim Success As Boolean

      Try
         MapRecs = New List(Of dbCodeMap)

         Dim SQL As String
         SQL = "SELECT * FROM RELAYGROUP ORDER BY DialCode"

         Dim dt As DataTable
         dt = FillDataTable("RELAYGROUP", SQL)
         Using dt
            Dim rec As DataRow
            Dim MapRec As dbCodeMap
            For Each rec In dt.Rows
               MapRec = New dbCodeMap
               ' Every row is tagged as the CtrlGroup format. Member and conflict counts are not
               ' read for the map.
               MapRec.MapFormat = CodeMapFormats.CtrlGroup
               MapRec.DialCode = CStr(rec("DialCode"))
               MapRec.Description = CStr(rec("GroupName"))
               MapRecs.Add(MapRec)
            Next

            Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)

      Finally
         If Success = False Then
            MapRecs.Clear()
         End If
      End Try

      Return Success

   End Function

   ''' <summary>
   ''' Looks up one group by exact DialCode, with the same member and conflict counts as
   ''' RelayGroup_GetAll. GroupRec is assigned only when a row is found; with no match or an
   ''' exception it keeps whatever the caller passed in and False is returned.
   ''' </summary>
   Public Function RelayGroup_GetItem(ByVal DialCode As String, ByRef GroupRec As dbControlGroup) As Boolean
      Dim Success As Boolean

      Try
         Dim SQL As String
         SQL = "SELECT R.*, (SELECT COUNT(*) FROM RELAYGROUPENTRY AS E WHERE (E.DialCode=R.DialCode)) " &
               "AS NumConflicts, (SELECT COUNT(*) FROM RELAYGROUPMEMS AS M WHERE (M.DialCode=R.DialCode)) " &
               "AS NumMembers FROM RELAYGROUP AS R " &
               "WHERE (R.DialCode='" & MiscSupport.FixString(DialCode) & "')"

         Dim dt As DataTable
         dt = FillDataTable("RELAYGROUP", SQL)
         Using dt
            Dim rec As DataRow
            If dt.Rows.Count > 0 Then
               rec = dt.Rows(0)
               GroupRec = New dbControlGroup
               GroupRec.DialCode = CStr(rec("DialCode"))
               GroupRec.GroupName = CStr(rec("GroupName"))
               GroupRec.NumMembers = CInt(rec("NumMembers"))
               GroupRec.NumConflicts = CInt(rec("NumConflicts"))
               Success = True
            End If
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Success

   End Function

   ''' <summary>
   ''' Lists the RELAYGROUP codes that clash with CodeItem's DialCode, each wrapped as a
   ''' ControlGroupCode item; True with an empty list means there is no clash.
   ''' </summary>
   Private Function RelayGroup_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem),
                                                ByVal CodeItem As dbCodeItem) As Boolean
      Dim Success As Boolean

      Try
         Success = False

         Dim SQL As String
         Conflicts = New List(Of dbCodeItem)
         Conflicts.Clear()

         Select Case CodeItem.CodeType
            ' A translate code clashes with any group code that starts with it, so code "12"
            ' matches groups "12" and "125". Whatever DialCodes_GetCodeCondition returns is added
            ' as an OR term.
            Case CodeTypes.TranslateCode
               SQL = "SELECT DISTINCT DialCode FROM RELAYGROUP WHERE (DialCode LIKE '" & MiscSupport.FixString(CodeItem.DialCode) & "%') OR " &
                     DialCodes_GetCodeCondition("DialCode", CodeItem.DialCode)

            ' Every other code type clashes only with a group code equal to it.
            Case Else
               SQL = "SELECT DISTINCT DialCode FROM RELAYGROUP WHERE (DialCode='" & MiscSupport.FixString(CodeItem.DialCode) & "')"

         End Select

         Dim dt As DataTable
         dt = FillDataTable("RELAYGROUP", SQL)
         Using dt
            Dim DialCode As String
            Dim rec As DataRow
            Dim ConflictItem As dbCodeItem
            For Each rec In dt.Rows
               DialCode = CStr(rec("DialCode"))

               ' For a control group item, the group's own current code is skipped, so an item does
               ' not conflict with itself. Every other match counts.
               If (CodeItem.CodeType <> CodeTypes.ControlGroupCode) Or ((CodeItem.CodeType = CodeTypes.ControlGroupCode) And (DialCode <> CodeItem.CurrentCode)) Then
                  ConflictItem = New dbCodeItem
                  ConflictItem.DialCode = DialCode
                  ' Each conflict is returned as a single control group code whose CurrentCode is
                  ' its own code.
                  ConflictItem.CodeType = CodeTypes.ControlGroupCode
                  ConflictItem.CurrentCode = DialCode
                  Conflicts.Add(ConflictItem)
               End If

            Next

            Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Success

   End Function

   ''' <summary>
   ''' Counts groups, or, with WithMemsOnly, only those having at least one RELAYGROUPMEMS row. The
   ''' alias A is appended after the table name so the EXISTS subquery can correlate on it, giving
   ''' "SELECT COUNT(*) FROM RELAYGROUP AS A WHERE (EXISTS ...)". Returns 0 on failure, which a
   ''' caller cannot tell apart from an empty table.
   ''' </summary>
   Public Function RelayGroup_GetNumGroups(ByVal WithMemsOnly As Boolean) As Integer
      Dim NumCodes As Integer

      Try
         NumCodes = 0

         Dim SQL As String
         SQL = "SELECT COUNT(*) FROM RELAYGROUP"

         If WithMemsOnly = True Then
            SQL = SQL & " AS A WHERE (EXISTS (SELECT B.DialCode FROM RELAYGROUPMEMS AS B WHERE B.DialCode=A.DialCode))"
         End If

         NumCodes = ExecuteIntQuery(SQL)

         Return NumCodes

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return NumCodes

   End Function

   ''' <summary>
   ''' Keeps device inputs that target a group in step with a group code change. Nothing happens,
   ''' and True is returned with AnyChanged False, unless RemoveAll is set or OldCode is non-empty
   ''' and differs from NewCode; for example, OldCode "20" with NewCode "20" does nothing.
   ''' </summary>
   Public Function RelayGroup_SyncAfterCodeChange(ByVal RemoveAll As Boolean, ByVal OldCode As String,
                                                  ByVal NewCode As String, ByRef AnyChanged As Boolean) As Boolean
      Dim Success As Boolean

      Try
         Success = True
         AnyChanged = False

         Dim SQL As String, WhereClause As String
         If (RemoveAll = True) Or ((Len(OldCode) > 0) And (OldCode <> NewCode)) Then
            ' An empty state condition leaves no way to select boxes, so the method stops with
            ' False before touching INPUTS848.
            WhereClause = StateConds_Build(StateConditionTypes.AllStatesButNotInitialized)
            If Len(WhereClause) = 0 Then
               Success = False
            Else
               ' Boxes are flagged before INPUTS848 is rewritten because the subquery finds them
               ' through inputs whose DestCode still equals OldCode; after the rewrite those rows
               ' would no longer match.
               SQL = "UPDATE BOXES SET UpdateRequired=" & MiscSupport.FixBool(True) &
                     " WHERE " & WhereClause &
                     " AND (MacNum IN (SELECT I.MacNum FROM INPUTS848 AS I WHERE " &
                     MiscSupport.BoolCond("I.DestGroup", True)
               ' With RemoveAll, every box that has any group-targeted input is flagged; otherwise
               ' only boxes whose group input points at OldCode are flagged.
               If (RemoveAll = False) And (Len(OldCode) > 0) Then
                  SQL = SQL & " AND (I.DestCode='" & MiscSupport.FixString(OldCode) & "')"
               End If
               SQL = SQL & "))"
               If PerformCommand(SQL) > 0 Then AnyChanged = True

               ' Exactly one INPUTS848 update follows, chosen in this order: RemoveAll clears
               ' every group target, and an empty NewCode clears only targets equal to OldCode.
               ' Otherwise DestCode "20" becomes "21" while DestRelay and DestFormat stay as they
               ' were.
               If RemoveAll = True Then
                  ' Just remove all group codes and references.
                  SQL = "UPDATE INPUTS848 SET DestCode='', DestRelay=0, DestGroup=" & MiscSupport.FixBool(False) &
                           ", DestFormat=" & CInt(CodeMapFormats.Unknown) &
                           " WHERE " & MiscSupport.BoolCond("DestGroup", True)

               ElseIf Len(NewCode) = 0
                  ' Remove any references to the old code, if we are merely deleting it.
                  SQL = "UPDATE INPUTS848 SET DestCode='', DestRelay=0, DestGroup=" & MiscSupport.FixBool(False) &
                     ", DestFormat=" & CInt(CodeMapFormats.Unknown) &
                     " WHERE " & MiscSupport.BoolCond("DestGroup", True) &
                     " AND (DestCode='" & MiscSupport.FixString(OldCode) & "')"
               Else
                  ' Change references from the old code to the new one.
                  SQL = "UPDATE INPUTS848 SET DestCode='" & MiscSupport.FixString(NewCode) & "' " &
                     "WHERE " & MiscSupport.BoolCond("DestGroup", True) &
                     " AND (DestCode='" & MiscSupport.FixString(OldCode) & "')"
               End If
               ' AnyChanged becomes True if either the BOXES statement or the INPUTS848 statement
               ' affected a row.
               If PerformCommand(SQL) > 0 Then AnyChanged = True
            End If
         End If

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return False

   End Function

   ''' <summary>
   ''' Changes the code and name of the group found by CurrentCode; returns True only when exactly
   ''' one row is affected, so no match gives False. Only RELAYGROUP changes here; member, entry and
   ''' input rows that store the old DialCode are left as they are.
   ''' </summary>
   Public Function RelayGroup_Update(ByVal CurrentCode As String,
                                     ByVal GroupRec As dbControlGroup) As Boolean
      Dim Success As Boolean

      Try
         Success = False

         Dim SQL As String
         SQL = "UPDATE RELAYGROUP SET DialCode='" & MiscSupport.FixString(GroupRec.DialCode) & "', " &
               "GroupName='" & MiscSupport.FixString(GroupRec.GroupName) & "' " &
               "WHERE (DialCode='" & MiscSupport.FixString(CurrentCode) & "')"

         If PerformCommand(SQL) = 1 Then Success = True

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Success

   End Function

#End Region

#Region "RELAYGROUPENTRY table"

   ''' <summary>
   ''' Removes all conflict entries stored for one device MacNum. True means the statement ran,
   ''' while RecsChanged reports whether any row was actually deleted.
   ''' </summary>
   Public Function RelayGroupEntry_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Try
         RecsChanged = False

         Dim SQL As String
         SQL = "DELETE FROM RELAYGROUPENTRY WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
         If PerformCommand(SQL) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return False

   End Function

   ''' <summary>
   ''' Removes all entries for a DialCode; the affected row count is ignored, so True is returned
   ''' even when nothing matched.
   ''' </summary>
   Public Function RelayGroupEntry_DeleteByID(ByVal DialCode As String) As Boolean

      Try
         Dim SQL As String
         SQL = "DELETE FROM RELAYGROUPENTRY WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "')"
         PerformCommand(SQL)

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return False

   End Function

   ''' <summary>
   ''' Returns the entries for one DialCode ordered by MacNum; the list is empty when none exist and
   ''' is emptied again on failure.
   ''' </summary>
   Public Function RelayGroupEntry_GetByID(ByRef EntryRecs As List(Of dbControlGroupEntry), ByVal DialCode As String) As Boolean
      Dim Success As Boolean

      Try
         EntryRecs = New List(Of dbControlGroupEntry)

         Dim SQL As String
         SQL = "SELECT * FROM RELAYGROUPENTRY WHERE DialCode='" & MiscSupport.FixString(DialCode) & "' ORDER BY MacNum"

         Dim dt As DataTable
         dt = FillDataTable("RELAYGROUPENTRY", SQL)
         Using dt
            Dim rec As DataRow
            Dim Entry As dbControlGroupEntry
            For Each rec In dt.Rows
               Entry = New dbControlGroupEntry
               Entry.MacNum = CStr(rec("MacNum"))
               Entry.DialCode = CStr(rec("DialCode"))
               Entry.GroupName = CStr(rec("GroupName"))
               EntryRecs.Add(Entry)
            Next

            Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)

      Finally
         If Success = False Then
            EntryRecs.Clear()
         End If
      End Try

      Return Success

   End Function

#End Region

#Region "RELAYGROUPMEMS table"

   ''' <summary>
   ''' Inserts every record as a new member row without checking for existing ones. A Nothing or
   ''' empty list returns True without touching the database.
   ''' </summary>
   Public Function RelayGroupMems_Add(ByVal MemRecs As List(Of dbControlGroupMems)) As Boolean

      Dim Success As Boolean, SQL As String

      Try
         If MemRecs Is Nothing Then
            Success = True
         ElseIf MemRecs.Count = 0 Then
            Success = True
         Else

            ' The always-false WHERE 1=2 loads no rows, only the column schema. This gives an
            ' empty table and an adapter from which the command builder can derive the INSERT
            ' command.
            SQL = "SELECT * FROM RELAYGROUPMEMS WHERE 1=2"
            Using dt As New DataTable("RELAYGROUPMEMS")
               Using dab As DbDataAdapter = GetDbDataAdapter(SQL)
                  dab.FillSchema(dt, SchemaType.Source)
                  dab.Fill(dt)

                  Dim nr As DataRow
                  For Each Rec As dbControlGroupMems In MemRecs
                     nr = dt.NewRow()
                     nr("DialCode") = Rec.DialCode
                     nr("DestCode") = Rec.DestCode
                     nr("DestRelay") = Rec.DestRelay
                     nr("DestFormat") = Rec.DestFormat
                     dt.Rows.Add(nr)
                  Next

                  Using cb As DbCommandBuilder = GetDbCommandBuilder(dab)
                     dab.InsertCommand = cb.GetInsertCommand()
                     PerformUpdate(dab, dt)
                     ' Success is set only after PerformUpdate returns, so a failed insert leaves
                     ' it False.
                     Success = True
                  End Using

               End Using
            End Using
         End If

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Success

   End Function

   ''' <summary>
   ''' Merges a full member list into RELAYGROUPMEMS without deleting anything, and reports through
   ''' NeedsUpdate whether the existing rows and the list disagree.
   ''' </summary>
   Public Function RelayGroupMems_AddForBoxOnLoad(ByVal MemRecs As List(Of dbControlGroupMems),
                                                  ByRef NeedsUpdate As Boolean) As Boolean
      Dim Success As Boolean

      Try
         NeedsUpdate = False

         Dim SQL As String
         SQL = "SELECT * FROM RELAYGROUPMEMS ORDER BY DialCode, DestCode, DestRelay"

         Using dt As New DataTable("RELAYGROUPMEMS")
            Using dab As DbDataAdapter = GetDbDataAdapter(SQL)
               dab.FillSchema(dt, SchemaType.Source)
               dab.Fill(dt)

               Dim OldCount As Integer = dt.Rows.Count
               Dim NewCount As Integer = 0
               If MemRecs Is Nothing Then
                  Success = True
               ElseIf MemRecs.Count = 0 Then
                  Success = True
               End If

               ' A Nothing or empty list inserts nothing; NeedsUpdate is raised only if the table
               ' already held member rows.
               If Success = True Then
                  If OldCount > 0 Then NeedsUpdate = True

               Else
                  ' Parameters for checking matching data.
                  Dim DialCode As String, DestCode As String
                  Dim DestRelay As Integer, DestFormat As CodeMapFormats

                  For Each mrec As dbControlGroupMems In MemRecs
                     DialCode = mrec.DialCode
                     DestCode = mrec.DestCode
                     DestRelay = mrec.DestRelay
                     DestFormat = mrec.DestFormat

                     ' Check for the record.
                     SQL = "DialCode='" & DialCode & "' AND DestCode='" & DestCode & "' AND DestRelay=" & CStr(DestRelay)
                     ' A row counts as present when DialCode, DestCode and DestRelay all match.
                     ' DestFormat is not compared, so a record that differs only in format is
                     ' skipped. Rows added in this loop are also seen by Select, so a duplicate
                     ' within MemRecs is inserted once.
                     If dt.Select(SQL).Length = 0 Then
                        Dim nr As DataRow
                        nr = dt.NewRow()
                        nr("DialCode") = DialCode
                        nr("DestCode") = DestCode
                        nr("DestRelay") = DestRelay
                        nr("DestFormat") = DestFormat
                        dt.Rows.Add(nr)
                        NewCount = NewCount + 1
                     End If
                  Next

                  ' Nothing is written unless at least one new row was added to the table.
                  If NewCount > 0 Then
                     Using cb As DbCommandBuilder = GetDbCommandBuilder(dab)
                        dab.InsertCommand = cb.GetInsertCommand()
                        PerformUpdate(dab, dt)
                     End Using
                  End If

                  ' Determine if we used to have groups but NOTHING on the new list matched on existing devices.
                  If (OldCount > 0) AndAlso ((OldCount + NewCount) <> MemRecs.Count) Then NeedsUpdate = True

                  ' The count check above works like this: with 3 stored rows and a list of those
                  ' 3 plus one new, 3+1 equals 4 and NeedsUpdate stays False. With 5 stored rows
                  ' and a list of 2 already present, 5+0 differs from 2 and it becomes True. With
                  ' no stored rows it never becomes True.
                  Success = True

                  ' If any records were added, set all relay-style controlled boxes to be updated.
                  If NewCount > 0 Then Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ControlGroups)

               End If
            End Using
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Success

   End Function

   ''' <summary>
   ''' Deletes every group membership that points at one device relay, given as DestCode plus
   ''' RelayNum. If rows were removed, Boxes_SetUpdateRequiredForDevCondition is called with MacList
   ''' for the ControlGroups condition. A False result from that call, or any exception, makes the
   ''' method return False, and the Finally block empties MacList. When nothing was deleted, True is
   ''' returned with an empty MacList.
   ''' </summary>
   Public Function RelayGroupMems_CleanFromGroups(ByVal DestCode As String, ByVal RelayNum As Integer,
                                                  ByRef MacList As List(Of String)) As Boolean
      Dim Success As Boolean

      Try
         Success = True
         MacList = New List(Of String)

         Dim SQL As String
         SQL = "DELETE FROM RELAYGROUPMEMS WHERE (DestCode='" & MiscSupport.FixString(DestCode) & "') " &
               "AND (DestRelay=" & CStr(RelayNum) & ")"

         If PerformCommand(SQL) > 0 Then
            If Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ControlGroups, MacList) = False Then
               Success = False
            End If
         End If

         Return Success

      Catch ex As Exception
         Success = False
         Trace.WriteLine(ex.ToString)
         Return False

      Finally
         If Success = False Then
            If MacList IsNot Nothing Then
               MacList.Clear()
            End If
         End If

      End Try

   End Function

   ''' <summary>
   ''' True when any group still lists that DestCode and relay number; False when none does or the
   ''' query fails.
   ''' </summary>
   Public Function RelayGroupMems_RelayUsed(ByVal DestCode As String, ByVal RelayNum As Integer) As Boolean
      Dim Used As Boolean

      Try
         Used = False

         Dim SQL As String
         SQL = "SELECT COUNT(*) FROM RELAYGROUPMEMS WHERE (DestCode='" & MiscSupport.FixString(DestCode) & "') " &
               "AND (DestRelay=" & CStr(RelayNum) & ")"

         If ExecuteIntQuery(SQL) > 0 Then Used = True

         Return Used

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Used

   End Function

   ''' <summary>
   ''' Removes all members of one group; returns True even when the group had none.
   ''' </summary>
   Public Function RelayGroupMems_Delete(ByVal DialCode As String) As Boolean
      Try
         Dim SQL As String
         SQL = "DELETE FROM RELAYGROUPMEMS WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "')"
         PerformCommand(SQL)

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return False

   End Function

   ''' <summary>
   ''' Collects each distinct member DialCode into a new set, skipping codes that are empty or only
   ''' whitespace; returns False on failure.
   ''' </summary>
   Public Function RelayGroupMems_GetGroupsWithMems(ByRef GroupCodes As HashSet(Of String)) As Boolean
      Try
         GroupCodes = New HashSet(Of String)

         Dim SQL As String
         SQL = "SELECT DISTINCT DialCode FROM RELAYGROUPMEMS ORDER BY DialCode"

         Dim dt As DataTable
         dt = FillDataTable("RELAYGROUPMEMS", SQL)
         Using dt
            Dim DialCode As String
            For Each rec As DataRow In dt.Rows
               DialCode = CStr(rec("DialCode"))
               If Not String.IsNullOrWhiteSpace(DialCode) Then
                  GroupCodes.Add(DialCode)
               End If
            Next
         End Using

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False

      End Try

   End Function

   ''' <summary>
   ''' Counts member rows across all groups; returns 0 on failure.
   ''' </summary>
   Public Function RelayGroupMems_GetNumMembers() As Integer
      Dim NumMembers As Integer

      Try
         NumMembers = 0

         Dim SQL As String
         SQL = "SELECT COUNT(*) FROM RELAYGROUPMEMS"
         NumMembers = ExecuteIntQuery(SQL)

         Return NumMembers

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return NumMembers

   End Function

   ''' <summary>
   ''' Counts member rows for one group; returns 0 when the group has none or the query fails.
   ''' </summary>
   Public Function RelayGroupMems_GetNumMembers(ByVal DialCode As String) As Integer
      Dim NumMembers As Integer

      Try
         NumMembers = 0

         Dim SQL As String
         SQL = "SELECT COUNT(*) FROM RELAYGROUPMEMS WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "')"
         NumMembers = ExecuteIntQuery(SQL)

         Return NumMembers

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return NumMembers

   End Function

   ''' <summary>
   ''' Returns one group's members ordered by DestCode, then DestRelay. DestFormat is stored as an
   ''' integer and cast back to CodeMapFormats. The list is emptied on failure.
   ''' </summary>
   Public Function RelayGroupMems_GetMembers(ByRef MemRecs As List(Of dbControlGroupMems), ByVal DialCode As String) As Boolean
      Dim Success As Boolean

      Try
         MemRecs = New List(Of dbControlGroupMems)

         Dim SQL As String
         SQL = "SELECT * FROM RELAYGROUPMEMS WHERE (DialCode='" & MiscSupport.FixString(DialCode) & "') ORDER BY DestCode, DestRelay"

         Dim dt As DataTable
         dt = FillDataTable("RELAYGROUPMEMS", SQL)
         Using dt
            Dim rec As DataRow
            Dim Mem As dbControlGroupMems
            For Each rec In dt.Rows
               Mem = New dbControlGroupMems
               Mem.DialCode = CStr(rec("DialCode"))
               Mem.DestCode = CStr(rec("DestCode"))
               Mem.DestRelay = CInt(rec("DestRelay"))
               Mem.DestFormat = CType(CInt(rec("DestFormat")), CodeMapFormats)
               MemRecs.Add(Mem)
            Next

            Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)

      Finally
         If Success = False Then
            MemRecs.Clear()
         End If
      End Try

      Return Success

   End Function

#End Region

End Class
