' Checks and edits group data through SQL strings run by the inherited helpers ExecuteIntQuery,
' PerformCommand, PerformMultiCommands and the data-adapter methods, as members of BaseAccess. It
' covers multicast address and port clashes in GROUPS, spreading a changed or removed group dial
' code to every table that refers to it, and adding, reading and deleting GROUPSELECT and
' HUNTGROUPS rows. Groups_SyncAfterCodeChange is the main routine. For up to nineteen table and
' field pairs it queues a BOXES UpdateRequired flag and then the matching UPDATE or DELETE
' statements, and sends the whole list in one call. HuntGroups_Copy filters the source records,
' clears the destination item with HuntGroups_DeleteItem, and writes the survivors through
' HuntGroups_Add. Each method catches exceptions, writes them to Trace and returns a Boolean
' instead of throwing.
#Region "Imports"

Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VCSDevice
Imports VoipDeviceInfo.VCSDevice.CardItem.InputItem
Imports VoipDeviceInfo.VCSDevice.VCSDeviceInfo

#End Region

Partial Public Class BaseAccess
  Inherits AccessHost

#Region "Public Functions"

#Region "GROUPS Functions"

  ''' <summary>
  ''' Returns True when GROUPS multicast settings clash. One case is an address and port pair shared
  ''' by more than one GroupID. The other is a GROUPS address or port that also appears in any field
  ''' that GetAllAddressFields or GetAllPortFields return for the WithMulticast style. Returns False
  ''' straight away when Groups_GetNumWithMulticast reports no groups with multicast.
  ''' </summary>
  Public Function Groups_MulticastConflictsExist() As Boolean

    ' Declared outside the Try so that the Catch can return whatever result had been reached
    ' before the failure.
    Dim AnyChanged As Boolean

    Try

      Dim i As Integer
      Dim q As String
      Dim RecCnt1, RecCnt2 As Integer

      AnyChanged = False

      Dim NumRecs As Integer
      NumRecs = 0
      ' A count of zero or less leaves the Try early, so the method returns False without running
      ' any of the conflict queries.
      NumRecs = Me.Groups_GetNumWithMulticast

      If NumRecs <= 0 Then
        Exit Try
      End If

      If Not AnyChanged Then
        If 0 And ((NumRecs > 0)) Then
          AnyChanged = True
        End If
      End If

      ' Check count of distinct address/port values in GROUPS table with count of all records
      ' with any of those values. If these counts are not the same, indicates a duplicate is
      ' in use, which is a conflict.
      If Not AnyChanged Then
        RecCnt1 = 0
        RecCnt2 = 0
        ' Compares distinct (address, port) pairs with distinct (GroupID, address, port) triples.
        ' Example: if G1 and G2 both use A:5000 and G3 uses B:5000, RecCnt1 is 2 and RecCnt2 is 3,
        ' so a clash is flagged. One GroupID repeated with the same pair on several rows counts
        ' once in both queries and is not flagged.
        q = "SELECT COUNT(*) FROM " &
          "(SELECT DISTINCT MulticastAddr, MulticastPort FROM GROUPS " &
          "WHERE (MulticastAddr <> '') AND (MulticastPort > 0))"
        RecCnt1 = ExecuteIntQuery(q)
        ' The triple count is only taken when at least one pair exists. With no pairs both counts
        ' stay 0 and no clash is found here.
        If RecCnt1 > 0 Then
          q = "SELECT COUNT(*) FROM " &
            "(SELECT DISTINCT GroupID, MulticastAddr, MulticastPort FROM GROUPS " &
            "WHERE (MulticastAddr <> '') AND (MulticastPort > 0))"
          RecCnt2 = ExecuteIntQuery(q)
          If RecCnt1 <> RecCnt2 Then
            AnyChanged = True
          End If
        End If
      End If

      ' Every address and every port used in the GROUPS table must not have any duplicate values
      ' in any other GROUPS record, any SIPAUDIOGROUPS records, or in any other applications
      ' like STROBING, etc. Check any record in any GROUPS record with any record having
      ' that same address or port.
      If Not AnyChanged Then

        Dim TableFldList As List(Of TableFieldItem)
        Dim TableFldItem As TableFieldItem
        Dim AddrPortList As List(Of AddrPortStyles)

        ' This single-item list limits the field lookups to the WithMulticast style.
        AddrPortList = New List(Of AddrPortStyles)
        AddrPortList.Add(AddrPortStyles.WithMulticast)

        ' Get address fields, then port fields.
        For i = 1 To 2
          ' Pass 1 checks every returned address field and pass 2 every port field. The same i
          ' value also picks the query template built inside the inner loop.
          TableFldList = Nothing
          If i = 1 Then
            TableFldList = Me.GetAllAddressFields(AddrPortList)
          Else
            TableFldList = Me.GetAllPortFields(AddrPortList)
          End If

          If TableFldList IsNot Nothing Then
            For Each TableFldItem In TableFldList

              If i = 1 Then
                ' Counts GROUPS rows with a non-empty address that appears among the distinct
                ' values of the listed table's field. Any count above zero is treated as a clash.
                q = "SELECT COUNT(*) FROM GROUPS " &
                  "WHERE (MulticastAddr <> '') AND " &
                  "(MulticastAddr IN (" & "SELECT DISTINCT " & TableFldItem.FieldName &
                  " FROM " & TableFldItem.TableName & "))"
              Else
                q = "SELECT COUNT(*) FROM GROUPS " &
                  "WHERE (MulticastPort > 0) AND " &
                  "(MulticastPort IN (" & "SELECT DISTINCT " & TableFldItem.FieldName &
                  " FROM " & TableFldItem.TableName & "))"
              End If

              RecCnt1 = ExecuteIntQuery(q)

              ' The first match stops the inner loop. The test after it then stops the outer loop,
              ' so port fields are not checked once an address clash is found.
              If RecCnt1 > 0 Then
                AnyChanged = True
                Exit For
              End If

            Next
          End If

          If AnyChanged Then
            Exit For
          End If
        Next
      End If

      Groups_MulticastConflictsExist = AnyChanged

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      ' Returns the flag as it stood when the exception happened. A clash already found is still
      ' reported; otherwise the result is False.
      Groups_MulticastConflictsExist = AnyChanged
    End Try
  End Function

  ''' <summary>
  ''' True when some GROUPS row has exactly this address and port. A non-empty GroupID is excluded
  ''' from the search, so a group's own row does not count against it. An empty address or a port of
  ''' zero or less returns False without a query.
  ''' </summary>
  Public Function Groups_MulticastInUse(ByVal GroupID As String, ByVal MulticastAddr As String,
                                        ByVal MulticastPort As Integer) As Boolean

    Dim AnyChanged As Boolean

    Try

      Dim q As String

      AnyChanged = False

      ' Both parts must hold. With And, both are evaluated even when the first is False.
      If Len(MulticastAddr) > 0 And MulticastPort > 0 Then
        q = "SELECT COUNT(*) FROM GROUPS " &
          "WHERE (MulticastAddr='" & FixString(MulticastAddr) & "') AND (MulticastPort=" & MulticastPort & ")"

        If Len(GroupID) > 0 Then
          q = q & " AND (GroupID <> '" & FixString(GroupID) & "')"
        End If

        If Me.ExecuteIntQuery(q) > 0 Then
          AnyChanged = True
        End If
      End If

      Groups_MulticastInUse = AnyChanged

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Groups_MulticastInUse = AnyChanged
    End Try
  End Function

  ''' <summary>
  ''' Matches on the address alone, across every GROUPS row including the caller's own group. An
  ''' empty address returns False without querying.
  ''' </summary>
  Public Function Groups_MulticastAddrInUse(ByVal MulticastAddr As String) As Boolean

    Dim AnyChanged As Boolean

    Try

      Dim q As String

      AnyChanged = False

      If Len(MulticastAddr) > 0 Then
        q = "SELECT COUNT(*) FROM GROUPS " &
          "WHERE (MulticastAddr='" & FixString(MulticastAddr) & "')"
        If Me.ExecuteIntQuery(q) > 0 Then
          AnyChanged = True
        End If
      End If

      Groups_MulticastAddrInUse = AnyChanged

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Groups_MulticastAddrInUse = AnyChanged
    End Try
  End Function

  ''' <summary>
  ''' Matches on the port alone across all GROUPS rows. A port of zero or less returns False without
  ''' querying.
  ''' </summary>
  Public Function Groups_MulticastPortInUse(ByVal MulticastPort As Integer) As Boolean

    Dim AnyChanged As Boolean

    Try

      Dim q As String

      AnyChanged = False

      If MulticastPort > 0 Then
        q = "SELECT COUNT(*) FROM GROUPS " &
          "WHERE (MulticastPort=" & MulticastPort & ")"
        If Me.ExecuteIntQuery(q) > 0 Then
          AnyChanged = True
        End If
      End If

      Groups_MulticastPortInUse = AnyChanged

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Groups_MulticastPortInUse = AnyChanged
    End Try
  End Function

  ''' <summary>
  ''' Sets ScopeID on the GROUPS row that matches both MacNum and GroupID. Returns True only when
  ''' PerformCommand gives a value above zero. It returns False when nothing matched or an exception
  ''' was thrown.
  ''' </summary>
  Public Function Groups_SetScopeID(ByVal MacNum As String, ByVal GroupID As String,
                                    ByVal ScopeID As Integer) As Boolean
    Try

      Dim q As String
      Dim AnyChanged As Boolean
      Dim ErrCnt As Integer

      AnyChanged = False

      q = "UPDATE GROUPS SET ScopeID=" & ScopeID & " " &
        "WHERE (MacNum='" & FixString(MacNum) & "') AND (GroupID='" & FixString(GroupID) & "')"
      ErrCnt = PerformCommand(q)
      If ErrCnt > 0 Then
        AnyChanged = True
      End If

      Groups_SetScopeID = AnyChanged

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Groups_SetScopeID = False
    End Try
  End Function

  ''' <summary>
  ''' Spreads a group dial code change across the tables that store group codes. With RemoveAll,
  ''' every reference is cleared. Otherwise OldCode is renamed to NewCode, or removed when NewCode
  ''' is empty. TryMixedFields lets the CHANNELS and INPUTS destination fields (cases 6 to 9) take
  ''' part. PerformMultiCommands sets AnyChanged through ByRef.
  ''' </summary>
  Public Function Groups_SyncAfterCodeChange(ByVal RemoveAll As Boolean, ByVal TryMixedFields As Boolean,
                                             ByVal OldCode As String, ByVal NewCode As String,
                                             ByRef AnyChanged As Boolean) As Boolean
    Try

      Dim i As Integer
      Dim q As String
      Dim Success As Boolean

      Success = True
      AnyChanged = False

      Dim TableName, DialCodeField As String
      Dim DoSingle As Boolean
      Dim BoxCond As String
      Dim HasSingle, HasMixed, CanUseMixed, OK As Boolean

      Dim OldCodeUsed As Boolean

      OldCodeUsed = False

      ' Nothing is done unless RemoveAll is set or a real rename is asked for. For example, an
      ' empty OldCode with NewCode "12" queues no commands and returns True.
      If RemoveAll Or (Len(OldCode) > 0 And OldCode <> NewCode) Then

        ' BoxCond limits which BOXES rows may be flagged. If StateConds_Build returns an empty
        ' condition, no command is queued and the method returns False.
        BoxCond = StateConds_Build(StateConditionTypes.StateForGettingFiles)

        If Len(BoxCond) = 0 Then
          Success = False
          Exit Try
        End If

        Dim CmdList As New List(Of String)

        If Len(OldCode) > 0 Then
          ' Only needed when OldCode is non-empty. When the old code is in use by a channel, the
          ' cases with CanUseMixed False are left alone in both the box flag and the rewrite steps
          ' below.
          OldCodeUsed = DialCodes_UsedByChannel(OldCode, True)
        End If

        ' Each i names one table and field. HasSingle means the code is cleared by setting the
        ' field to '' rather than deleting the row. HasMixed decides whether a BOXES flag is
        ' queued. CanUseMixed False marks cases 6 to 9, which depend on TryMixedFields and
        ' OldCodeUsed.
        For i = 1 To 19

          q = ""
          TableName = ""
          ' GroupID is the default field. The cases that store the code under another column set
          ' DialCodeField below.
          DialCodeField = "GroupID"
          DoSingle = False
          HasSingle = False
          HasMixed = False
          CanUseMixed = False

          Select Case i
            Case 1
              TableName = "SIPAUDIOGROUPS"
              HasSingle = False
              HasMixed = True
              CanUseMixed = True
            Case 2
              TableName = "GROUPDTMF"
              HasSingle = False
              HasMixed = True
              CanUseMixed = True
            Case 3
              TableName = "GROUPMEMLIST"
              HasSingle = False
              HasMixed = False
              CanUseMixed = True
            Case 4
              TableName = "NORTELMAPS"
              HasSingle = False
              HasMixed = True
              CanUseMixed = True
            Case 5
              TableName = "SECUREGROUPS"
              HasSingle = False
              HasMixed = False
              CanUseMixed = True
            Case 6
              TableName = "CHANNELS"
              DialCodeField = "autodestination"
              HasSingle = True
              HasMixed = True
              CanUseMixed = False
            Case 7
              TableName = "CHANNELS"
              DialCodeField = "secautodestination"
              HasSingle = True
              HasMixed = True
              CanUseMixed = False
            Case 8
              TableName = "INPUTS"
              DialCodeField = "ValAuto"
              HasSingle = True
              HasMixed = True
              CanUseMixed = False
            Case 9
              TableName = "INPUTS"
              DialCodeField = "ValSec"
              HasSingle = True
              HasMixed = True
              CanUseMixed = False
            Case 10
              TableName = "GROUPSELECT"
              HasSingle = False
              HasMixed = True
              CanUseMixed = True
            Case 11
              TableName = "HYBRIDINPUTS"
              HasSingle = True
              HasMixed = True
              CanUseMixed = True
            Case 12
              TableName = "HYBRIDPROPS"
              DialCodeField = "SignGroup"
              HasSingle = True
              HasMixed = True
              CanUseMixed = True
            Case 13
              TableName = "HYBRIDPROPS"
              DialCodeField = "EmergXferGroup"
              HasSingle = True
              HasMixed = True
              CanUseMixed = True
            Case 14
              TableName = "STROBE"
              DialCodeField = "StrobeGroup"
              HasSingle = True
              HasMixed = True
              CanUseMixed = True
            Case 15
              TableName = "FLASHGROUPS"
              HasSingle = False
              HasMixed = False
              CanUseMixed = True
            Case 16
              TableName = "THREATGROUPS"
              HasSingle = False
              HasMixed = True
              CanUseMixed = True
            Case 17
              TableName = "THREATLEVELS"
              DialCodeField = "ClearGroup"
              HasSingle = True
              HasMixed = True
              CanUseMixed = True
            Case 18
              TableName = "SIPEXTENSIONS"
              DialCodeField = "NightRingGroup"
              HasSingle = True
              HasMixed = True
              CanUseMixed = True
            Case 19
              TableName = "INPUTS"
              DialCodeField = "StrobeGroup"
              HasSingle = True
              HasMixed = True
              CanUseMixed = True
            Case Else
              TableName = ""
          End Select

          ' Tables with CanUseMixed True are always processed. The CHANNELS and INPUTS destination
          ' fields are processed only when TryMixedFields is True.
          If CanUseMixed Then
            DoSingle = True
          Else
            DoSingle = TryMixedFields
          End If

          If DoSingle And Len(TableName) > 0 And Len(DialCodeField) > 0 Then

            If HasMixed Then

              If CanUseMixed Then
                OK = True
              Else
                ' Skips the box flag for cases 6 to 9 on RemoveAll, or when the old code is used
                ' by a channel. This matches the later steps, which leave those fields unchanged
                ' in the same cases, so boxes are not flagged for rows that will not change.
                If RemoveAll Or OldCodeUsed Then
                  OK = False
                Else
                  OK = True
                End If
              End If

              If OK Then
                ' Flags BOXES rows that match BoxCond, are not already flagged, and own at least
                ' one row in the table. Under RemoveAll with HasSingle the row's field must be
                ' non-empty; under RemoveAll without HasSingle any row counts. Otherwise, with a
                ' non-empty OldCode, the field must equal OldCode. Example for case 10:
                ' {0}=GROUPSELECT, {1}=GroupID, {2}=old code.
                q = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) &
                  " " & "WHERE " & BoxCond & " AND " & BoolCond("UpdateRequired", False) &
                  " AND " &
                  "(EXISTS" & " " & "(" & "SELECT A.* FROM " & "{0}" & " " &
                  "AS A WHERE" & " " & "(" & "A.MacNum=BOXES.MacNum" & ")"
                If RemoveAll Then
                  If HasSingle Then
                    q = q & " " & "AND" & " " & "(" & "A.{1}" & " <> '')"
                  End If
                Else
                  If Len(OldCode) > 0 Then
                    q = q & " " & "AND" & " " & "(" & "A.{1}" & "=" & "'{2}'" & ")"
                  End If
                End If
                q = q & "))"
                ' The placeholders are filled in only once the fragments are joined. Only the code
                ' value goes through FixString; the table and field names are inserted as they
                ' are.
                q = String.Format(q, TableName, DialCodeField, FixString(OldCode))
                CmdList.Add(q)
              End If
            End If

            ' If removing all...
            If RemoveAll Then

              ' Under RemoveAll, HasSingle fields are blanked in every row, and the other tables
              ' lose all their rows. Cases 6 to 9 are not changed.
              If CanUseMixed Then
                If HasSingle Then
                  q = "UPDATE {0} SET {1}=''"
                  q = String.Format(q, TableName, DialCodeField)
                  CmdList.Add(q)
                Else
                  q = "DELETE FROM {0}"
                  q = String.Format(q, TableName)
                  CmdList.Add(q)
                End If
              End If

              ' If NOT removing all...
            Else

              ' Outside RemoveAll, cases 6 to 9 are skipped when OldCodeUsed is True. All other
              ' tables are always processed.
              If CanUseMixed Or (Not OldCodeUsed) Then   ' = Should we try?
                ' If they want to remove the code...
                If Len(NewCode) = 0 Then
                  ' An empty NewCode means removal: rows holding OldCode have the field blanked,
                  ' or are deleted when the table has no HasSingle field.
                  If HasSingle Then
                    q = "UPDATE {0} SET {1}='' " & "WHERE" & " " & "(" & "{1}" & "=" & "'{2}'" & ")"
                    q = String.Format(q, TableName, DialCodeField, FixString(OldCode))
                    CmdList.Add(q)
                  Else
                    q = "DELETE FROM {0} " & "WHERE" & " " & "(" & "{1}" & "=" & "'{2}'" & ")"
                    q = String.Format(q, TableName, DialCodeField, FixString(OldCode))
                    CmdList.Add(q)
                  End If

                  ' If they want to save a new code...
                Else
                  ' For tables where the code identifies the row, rows that already hold NewCode
                  ' are deleted before the rename, so the rename does not create duplicates. Cases
                  ' not listed here, such as NORTELMAPS, only get the rename.
                  If Not HasSingle Then
                    Select Case i
                        ' If is SIPAUDIOGROUPS, delete GroupID's that are in given BoxID.
                      Case 1
                        ' Deletes a NewCode row only when the same MacNum, Channel and
                        ' ExtensionNum also has an OldCode row. Example: an extension in both
                        ' group 21 and group 22, renaming 21 to 22, loses its existing 22 row and
                        ' keeps one after the rename.
                        q = "DELETE FROM {0} " & "WHERE" & " " &
                          "(" & "{1}" & "=" & "'{3}'" & ") AND " & "(EXISTS" &
                          " " & "(" & "SELECT B.* FROM {0}" & " " & "AS B WHERE" & " " & "(" & "B.{1}" & "=" & "'{2}'" & ")" & " " &
                          "AND (B.MacNum={0}.MacNum) AND (B.Channel={0}.Channel) AND (B.ExtensionNum={0}.ExtensionNum)" &
                          "))"
                        q = String.Format(q, TableName, DialCodeField, FixString(OldCode), FixString(NewCode))
                        CmdList.Add(q)
                        ' If is GROUPDTMF, delete GroupID's that are in given Channel.
                      Case 2
                        ' Same as the SIPAUDIOGROUPS case, but a duplicate is judged by MacNum and
                        ' Channel only.
                        q = "DELETE FROM {0} " & "WHERE" & " " &
                          "(" & "{1}" & "=" & "'{3}'" & ") AND " & "(EXISTS" &
                          " " & "(" & "SELECT B.* FROM {0}" & " " & "AS B WHERE" & " " & "(" & "B.{1}" & "=" & "'{2}'" & ")" & " " &
                          "AND (B.MacNum={0}.MacNum) AND (B.Channel={0}.Channel)" &
                          "))"
                        q = String.Format(q, TableName, DialCodeField, FixString(OldCode), FixString(NewCode))
                        CmdList.Add(q)
                        ' If is GROUPMEMLIST, SECUREGROUPS or FLASHGROUPS, delete any duplicate GroupID's.
                      Case 3, 5, 15
                        ' These tables delete every row that already holds NewCode, with no MacNum
                        ' or other key check, before the rename.
                        q = "DELETE FROM {0} " & "WHERE" & " " & "(" &
                          "{1}" & "=" & "'{3}'" & ")"
                        q = String.Format(q, TableName, DialCodeField, FixString(OldCode), FixString(NewCode))
                        CmdList.Add(q)
                        ' If is GROUPSELECT, delete GroupID if that input is enabled for both old and new.
                      Case 10
                        ' A duplicate is judged by MacNum, BaseIndex and InputNum. An input
                        ' selecting both the old and the new group keeps a single row after the
                        ' rename.
                        q = "DELETE FROM {0} WHERE" & " " & "(" & "{1}" & "=" & "'{3}'" & ")" & " " &
                          "AND (EXISTS" & " " &
                          "(SELECT B.* FROM {0} AS B WHERE (B.{1}='{2}') AND (B.MacNum={0}.MacNum) AND " &
                          "(B.BaseIndex={0}.BaseIndex) AND (B.InputNum={0}.InputNum)" & "))"
                        q = String.Format(q, TableName, DialCodeField, FixString(OldCode), FixString(NewCode))
                        CmdList.Add(q)
                      Case 16
                        ' If is THREATGROUPS, delete any duplicate ItemIndex's.
                        q = "DELETE FROM {0} " & "WHERE" & " " & "(" &
                          "{1}" & "=" & "'{3}'" & ") AND " &
                          "(EXISTS" & " " &
                          "(" & "SELECT B.* FROM {0}" & " " &
                          "AS B WHERE" & " " &
                          "(" & "B.{1}" & "=" & "'{2}'" & ")" & " " &
                          "AND (B.MacNum={0}.MacNum) AND (B.ItemIndex={0}.ItemIndex)" & "))"
                        q = String.Format(q, TableName, DialCodeField, FixString(OldCode), FixString(NewCode))
                        CmdList.Add(q)
                    End Select
                  End If

                  ' The rename is queued after any delete for the same table, and that order
                  ' matters. If it ran first, the EXISTS tests would find no OldCode rows and the
                  ' duplicates would remain, and the plain deletes would remove the renamed rows.
                  q = "UPDATE {0} SET {1}='{3}' WHERE" & " " & "(" & "{1}" & "=" & "'{2}'" & ")"
                  q = String.Format(q, TableName, DialCodeField, FixString(OldCode), FixString(NewCode))
                  CmdList.Add(q)
                End If
              End If
            End If
          End If

        Next

        ' Submit all commands at one time.
        If CmdList.Count > 0 Then
          ' Commands go out in the order they were queued, so each table's box flag comes before
          ' its changes. PerformMultiCommands returning False makes the method return False.
          If Not PerformMultiCommands(CmdList, AnyChanged) Then
            Success = False
          End If
        End If
      End If

      Groups_SyncAfterCodeChange = Success

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Groups_SyncAfterCodeChange = False
    End Try
  End Function

#End Region

#Region "GROUPSELECT Functions"

  ''' <summary>
  ''' Inserts the given rows into GROUPSELECT through a data adapter and a command builder. A null
  ''' or empty list returns True without touching the database. OK keeps its default False if an
  ''' exception comes before the write.
  ''' </summary>
  Public Function GroupSelect_Add(ByVal GroupRecs As List(Of dbGroupSelect)) As Boolean

    Dim OK As Boolean

    Try

      Dim i As Integer
      Dim q As String

      If GroupRecs Is Nothing Then
        OK = True
      ElseIf GroupRecs.Count = 0 Then
        OK = True
      Else

        ' This condition is never true, so the query returns the table's columns and schema but no
        ' rows. New rows are then added to that empty table.
        q = "SELECT * FROM GROUPSELECT WHERE 1=2"

        Dim row As DataRow

        Using tbl As New DataTable("GROUPSELECT")
          Using adp As DbDataAdapter = Me.GetDbDataAdapter(q)

            adp.FillSchema(tbl, SchemaType.Source)
            adp.Fill(tbl)

            For i = 0 To GroupRecs.Count - 1

              ' Insert records in GroupSelect table.
              row = tbl.NewRow
              row("MacNum") = GroupRecs(i).MacNum
              row("BaseIndex") = GroupRecs(i).BaseIndex
              row("InputNum") = GroupRecs(i).InputNum
              row("GroupID") = GroupRecs(i).GroupID
              tbl.Rows.Add(row)
            Next

            Using bldr As DbCommandBuilder = Me.GetDbCommandBuilder(adp)

              ' Only an INSERT command is set, because every row in tbl was added in the loop
              ' above.
              adp.InsertCommand = bldr.GetInsertCommand

              Me.PerformUpdate(adp, tbl)

              OK = True

            End Using
          End Using
        End Using
      End If

      GroupSelect_Add = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      GroupSelect_Add = OK
    End Try
  End Function

  ''' <summary>
  ''' Deletes one box's selections of one group. RecsChanged is True when PerformCommand gives a
  ''' value above zero. The result is True unless an exception is thrown.
  ''' </summary>
  Public Function GroupSelect_DeleteBoxGroup(ByVal MacNum As String,
                                             ByVal GroupID As String, ByRef RecsChanged As Boolean) As Boolean
    Try

      Dim q As String
      Dim ErrCnt As Integer
      Dim OK As Boolean

      RecsChanged = False

      q = "DELETE FROM GROUPSELECT WHERE (MacNum='" & FixString(MacNum) &
        "') AND (GroupID='" & FixString(GroupID) & "')"
      ErrCnt = PerformCommand(q)

      If ErrCnt > 0 Then
        RecsChanged = True
      End If

      OK = True

      GroupSelect_DeleteBoxGroup = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      GroupSelect_DeleteBoxGroup = False
    End Try
  End Function

  ''' <summary>
  ''' Deletes every group selection for one input, identified by MacNum, BaseIndex and InputNum.
  ''' RecsChanged and the result follow the same rule as GroupSelect_DeleteBoxGroup.
  ''' </summary>
  Public Function GroupSelect_DeleteInput(ByVal MacNum As String, ByVal BaseIndex As Integer,
                                          ByVal InputNum As Integer, ByRef RecsChanged As Boolean) As Boolean
    Try

      Dim q As String
      Dim ErrCnt As Integer
      Dim OK As Boolean

      RecsChanged = False

      q = "DELETE FROM GROUPSELECT WHERE (MacNum='" & FixString(MacNum) & "') AND (BaseIndex=" & BaseIndex &
        ") AND (InputNum=" & InputNum & ")"
      ErrCnt = PerformCommand(q)

      If ErrCnt > 0 Then
        RecsChanged = True
      End If

      OK = True

      GroupSelect_DeleteInput = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      GroupSelect_DeleteInput = False
    End Try
  End Function

  Public Function GroupSelect_DeleteUnused(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Try

      Dim q As String
      Dim ErrCnt As Integer
      Dim OK As Boolean

      RecsChanged = False

      ' Removes this device's group selections whose input no longer exists or no longer has the
      ' GroupSelect function.
      q = "DELETE FROM GROUPSELECT WHERE (MacNum='" & FixString(MacNum) & "') AND " & "(NOT EXISTS (SELECT B.MacNum FROM INPUTS AS B " &
        "WHERE (B.MacNum=GROUPSELECT.MacNum) " & "AND (B.BaseIndex=GROUPSELECT.BaseIndex) AND " &
        "(B.InputNum=GROUPSELECT.InputNum) AND (B.function=" & CInt(InputFuncsStnd.GroupSelect) & ")" & "))"
      ' The input's function column is compared with the integer value of
      ' InputFuncsStnd.GroupSelect.
      ErrCnt = PerformCommand(q)

      If ErrCnt > 0 Then
        RecsChanged = True
      End If

      OK = True

      GroupSelect_DeleteUnused = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      GroupSelect_DeleteUnused = False
    End Try
  End Function

  ''' <summary>
  ''' Fills a new list with the input's GroupIDs in ascending order. An input with no rows gives an
  ''' empty list and True. On an exception it returns False, with whatever was read by then.
  ''' </summary>
  Public Function GroupSelect_GetGroups(ByVal MacNum As String, ByVal BaseIndex As Integer,
                                        ByVal InputNum As Integer,
                                        ByRef AudioGroups As List(Of String)) As Boolean

    Dim OK As Boolean

    Try

      Dim q As String
      Dim row As DataRow
      Dim tbl As DataTable

      OK = False

      ' A new list replaces any list the caller passed in, so the caller's original object is not
      ' changed.
      AudioGroups = New List(Of String)
      AudioGroups.Clear()

      q = "SELECT GroupID FROM GROUPSELECT WHERE (MacNum='" & FixString(MacNum) & "') AND " &
        "(BaseIndex=" & BaseIndex & ") AND (InputNum=" & InputNum & ") ORDER BY GroupID"
      tbl = FillDataTable("GROUPSELECT", q)

      Using tbl
        For Each row In tbl.Rows
          AudioGroups.Add(row("GroupID"))
        Next

        OK = True
      End Using

      GroupSelect_GetGroups = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      GroupSelect_GetGroups = OK
    End Try
  End Function

  ''' <summary>
  ''' Same query as the List overload, but the results go into a HashSet. The ORDER BY has no effect
  ''' on the set, and repeated GroupIDs are stored once.
  ''' </summary>
  Public Function GroupSelect_GetGroups(ByVal MacNum As String, ByVal BaseIndex As Integer,
                                        ByVal InputNum As Integer,
                                        ByRef AudioGroups As HashSet(Of String)) As Boolean

    Dim OK As Boolean

    Try

      Dim q As String
      Dim row As DataRow
      Dim tbl As DataTable

      OK = False

      AudioGroups = New HashSet(Of String)
      AudioGroups.Clear()

      q = "SELECT GroupID FROM GROUPSELECT WHERE (MacNum='" & FixString(MacNum) & "') AND " &
        "(BaseIndex=" & BaseIndex & ") AND (InputNum=" & InputNum & ") ORDER BY GroupID"
      tbl = FillDataTable("GROUPSELECT", q)

      Using tbl
        For Each row In tbl.Rows
          AudioGroups.Add(row("GroupID"))
        Next

        OK = True
      End Using

      GroupSelect_GetGroups = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      GroupSelect_GetGroups = OK
    End Try
  End Function

#End Region

#Region "HUNTGROUPS Functions"

  ''' <summary>
  ''' Inserts hunt group rows (MacNum, ItemIndex, ItemMode, DialCode, HuntOrder) using the same
  ''' empty-schema adapter pattern as GroupSelect_Add. A null or empty list returns True.
  ''' </summary>
  Public Function HuntGroups_Add(ByVal Recs As List(Of dbHuntGroup)) As Boolean

    Dim OK As Boolean

    Try

      Dim i As Integer
      Dim q As String

      If Recs Is Nothing Then
        OK = True
      ElseIf Recs.Count = 0 Then
        OK = True
      Else

        q = "SELECT * FROM HUNTGROUPS WHERE 1=2"

        Dim row As DataRow

        Using tbl As New DataTable("HUNTGROUPS")
          Using adp As DbDataAdapter = Me.GetDbDataAdapter(q)

            adp.FillSchema(tbl, SchemaType.Source)
            adp.Fill(tbl)

            For i = 0 To Recs.Count - 1

              ' Insert records in HUNTGROUPS table.
              row = tbl.NewRow
              row("MacNum") = Recs(i).MacNum
              row("ItemIndex") = Recs(i).ItemIndex
              row("ItemMode") = Recs(i).ItemMode
              row("DialCode") = Recs(i).DialCode
              row("HuntOrder") = Recs(i).HuntOrder
              tbl.Rows.Add(row)
            Next

            Using bldr As DbCommandBuilder = Me.GetDbCommandBuilder(adp)

              adp.InsertCommand = bldr.GetInsertCommand

              Me.PerformUpdate(adp, tbl)

              OK = True

            End Using
          End Using
        End Using
      End If

      HuntGroups_Add = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      HuntGroups_Add = OK
    End Try
  End Function

  ''' <summary>
  ''' Copies hunt group assignments onto one destination item. If the device type does not use hunt
  ''' groups, it returns True with no change. For serial-card devices, missing card info, an unknown
  ''' card type, a negative port or a failed input read return False. A port without an input, or an
  ''' input that is not auto-linked, return True with no change.
  ''' </summary>
  Public Function HuntGroups_Copy(ByVal HuntRecs As List(Of dbHuntGroup),
                                  ByVal DestItem As VoipDataAccess.DataSupport.CopyDestItem,
                                  ByVal NeedCodeLength As Integer,
                                  ByRef RecsChanged As Boolean) As Boolean

    Try

      Dim MacNum As String
      Dim NewPort, NewItemNum, CardType, Index As Integer
      Dim OldDialCode As String
      Dim OK, TryIt As Boolean
      Dim DestCard As CardItem
      Dim HuntRecNew, HuntRecDB As dbHuntGroup
      Dim ChanRec As dbInput = Nothing
      Dim RecList As List(Of dbHuntGroup)

      OK = True
      RecsChanged = False
      TryIt = True

      MacNum = DestItem.MacNum
      ' DestItem.DevType is used directly as the index into DEVINFO.
      Index = DestItem.DevType
      NewItemNum = DestItem.ItemNum
      CardType = DestItem.CardType

      If OK Then
        If Not DEVINFO.Item(Index).UseHuntGroups Then
          TryIt = False
        Else
          If DEVINFO.Item(Index).HasSerialCards Then
            If DEVINFO.Item(Index).CardInfo Is Nothing Then
              OK = False
            Else
              DestCard = DEVINFO.Item(Index).CardInfo.GetItem(CardType)
              If DestCard Is Nothing Then
                OK = False
              Else
                ' A negative port means the item number cannot be placed on the card, and the copy
                ' fails.
                NewPort = VCSCardInfo.GetCardPort(NewItemNum)
                If NewPort < 0 Then
                  OK = False
                Else
                  If Not DestCard.HasInput(NewPort) Then
                    TryIt = False
                  Else
                    If Not Me.Inputs_GetItem(ChanRec, MacNum, 0, NewItemNum) Then
                      OK = False
                    Else
                      If Not ChanRec.IsAutoLinked Then
                        TryIt = False
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      End If

      If OK And TryIt Then

        ' The destination's assignments are deleted even when no record survives the filter, so an
        ' empty or fully filtered source leaves the destination with none. RecsChanged comes from
        ' that delete and is set True again when records are added.
        RecList = New List(Of dbHuntGroup)

        If (HuntRecs IsNot Nothing) AndAlso (HuntRecs.Count > 0) Then

          OldDialCode = Me.Channels_GetDialCode(MacNum, NewItemNum)

          For Each HuntRecDB In HuntRecs

            ' Keeps only codes of exactly NeedCodeLength characters that differ from the
            ' destination's own dial code. Example: with length 3 and destination code "201",
            ' source codes "201" and "45" are dropped and "305" is kept. Each kept record is
            ' cloned and moved to the destination MacNum and item.
            If HuntRecDB.DialCode.Length = NeedCodeLength Then
              If HuntRecDB.DialCode <> OldDialCode Then
                HuntRecNew = HuntRecDB.Clone
                HuntRecNew.MacNum = MacNum
                HuntRecNew.ItemIndex = NewItemNum

                RecList.Add(HuntRecNew)
              End If
            End If

          Next

        End If

        ' Delete ALL Hunt group assignments from destination ItemNum. -------
        If Not Me.HuntGroups_DeleteItem(MacNum, NewItemNum, RecsChanged) Then
          OK = False

          ' Write in Hunts that are good for destination ItemNum. -------------
        ElseIf RecList.Count > 0 Then
          If Me.HuntGroups_Add(RecList) Then
            RecsChanged = True
          Else
            OK = False
          End If
        End If
      End If

      HuntGroups_Copy = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      HuntGroups_Copy = False
    End Try
  End Function

  ''' <summary>
  ''' Deletes the box's rows whose ItemIndex lies in the inclusive range from MinIndex to MaxIndex.
  ''' If MinIndex is greater than MaxIndex, nothing matches. The result is True unless an exception
  ''' is thrown, whatever the count.
  ''' </summary>
  Public Function HuntGroups_Delete(ByVal MacNum As String, ByVal MinIndex As Integer,
                                    ByVal MaxIndex As Integer) As Boolean
    Try

      Dim q As String
      Dim Success As Boolean

      Success = True

      q = "DELETE FROM HUNTGROUPS WHERE (MacNum='" & FixString(MacNum) &
        "')" & " AND " & "(ItemIndex >= " & MinIndex & ") AND " & "(ItemIndex <= " & MaxIndex & ")"
      PerformCommand(q)

      HuntGroups_Delete = Success

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      HuntGroups_Delete = False
    End Try
  End Function

  ''' <summary>
  ''' Deletes every HUNTGROUPS row for the box. RecsChanged is True when PerformCommand gives a
  ''' value above zero.
  ''' </summary>
  Public Function HuntGroups_DeleteBox(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Try

      Dim q As String
      Dim ErrCnt As Integer
      Dim OK As Boolean

      RecsChanged = False

      q = "DELETE FROM HUNTGROUPS WHERE (MacNum='" & FixString(MacNum) & "')"
      ErrCnt = PerformCommand(q)

      If ErrCnt > 0 Then
        RecsChanged = True
      End If

      OK = True

      HuntGroups_DeleteBox = OK

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      HuntGroups_DeleteBox = False
    End Try
  End Function

#End Region

#End Region

#Region "Protected Members"

#End Region

End Class
