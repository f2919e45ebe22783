' Stores and reads two kinds of dial-code data: per-device list items keyed by MacNum, ItemIndex
' and ItemType, each holding a DialCode and a Description, and translation rows that pair a
' device's DialCode with a Destination. Every method builds SQL text and runs it through the
' inherited helpers (GetDbDataAdapter, FillDataTable, PerformCommand, ExecuteIntQuery,
' PerformUpdate). Each reports its outcome as a Boolean and writes any exception to Trace instead
' of throwing. Writes that go through an adapter follow one order: FillSchema, Fill, change or add
' rows, take Insert/Update commands from a command builder, then PerformUpdate. The translation
' edit also sets the BOXES UpdateRequired flag on each device whose translation it changes.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
   Inherits AccessHost

#Region "CodeMisc Methods"
   ''' <summary>
   ''' Inserts or updates one list item keyed by MacNum, ItemIndex and ItemType. An empty MacNum or
   ''' a negative index or type returns False without touching the database. Example: for ItemIndex
   ''' 3 and ItemType 1, the key is looked up; no match adds a row with all five fields, and a match
   ''' overwrites only DialCode and Description.
   ''' </summary>
   Public Function CodeMisc_AddEdit(ByVal Rec As dbCodeMisc) As Boolean

      Dim Res As Boolean
      Dim SQL As String
      Dim NewRec As Boolean

      Try

         Res = True
         ' Or does not short-circuit, so all three checks are evaluated; Len of a Nothing string
         ' is 0, so a missing MacNum is rejected here too.
         If Len(Rec.MacNum) = 0 Or Rec.ItemIndex < 0 Or Rec.ItemType < 0 Then
            Res = False
         Else
            SQL = "SELECT * FROM CODEMISC WHERE (MacNum='" & FixString(Rec.MacNum) & "')" & _
                                         " AND (ItemIndex=" & Rec.ItemIndex & ")" & _
                                         " AND (ItemType=" & Rec.ItemType & ")"

            Using DataTable As New DataTable("CODEMISC")
               Using DataAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                  ' FillSchema gives the table the source's columns and key information before
                  ' Fill runs, so NewRow has every column and the command builder can generate
                  ' commands against that key.
                  DataAdapter.FillSchema(DataTable, SchemaType.Source)
                  DataAdapter.Fill(DataTable)

                  Dim DataRow As DataRow

                  ' Zero rows means the key is new. The key columns are set only for a new row,
                  ' because a fetched row already carries them.
                  If DataTable.Rows.Count = 0 Then
                     NewRec = True
                     DataRow = DataTable.NewRow()
                     DataRow("MacNum") = Rec.MacNum
                     DataRow("ItemIndex") = Rec.ItemIndex
                     DataRow("ItemType") = Rec.ItemType
                  Else
                     DataRow = DataTable.Rows(0)
                  End If
                  DataRow("DialCode") = Rec.DialCode
                  DataRow("Description") = Rec.Description

                  Using DataCommands As DbCommandBuilder = GetDbCommandBuilder(DataAdapter)
                     ' The new row is attached to the table only here, after its fields are set. A
                     ' fetched row is already attached and becomes Modified through the
                     ' assignments above. Only the command that matches that row state is
                     ' generated.
                     If NewRec Then
                        DataTable.Rows.Add(DataRow)
                        DataAdapter.InsertCommand = DataCommands.GetInsertCommand
                     Else
                        DataAdapter.UpdateCommand = DataCommands.GetUpdateCommand
                     End If

                     ' The result of PerformUpdate is not inspected. Res stays True, and only an
                     ' exception makes the method return False.
                     PerformUpdate(DataAdapter, DataTable)

                  End Using

               End Using
            End Using

         End If

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function


   ''' <summary>
   ''' Removes every item of one type for a device, whatever its index. It returns True even when
   ''' nothing matched; RecsChanged reports whether any row was deleted.
   ''' </summary>
   Public Function CodeMisc_Delete(ByVal MacNum As String, _
                                   ByVal ItemType As Integer, _
                                   ByRef RecsChanged As Boolean) As Boolean

      Try

         RecsChanged = False

         Dim SQL As String

         SQL = "DELETE FROM CODEMISC" & _
               " WHERE (MacNum='" & FixString(MacNum) & "')" & _
               " AND (ItemType=" & ItemType & ")"

         If PerformCommand(SQL) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Trims a device's list of one type to its first NumItems indexes by deleting every row whose
   ''' index is at or above NumItems. Example: NumItems 5 keeps indexes 0 to 4 and deletes 5 onward.
   ''' NumItems 0 deletes the whole list.
   ''' </summary>
   Public Function CodeMisc_DeleteExtra(ByVal MacNum As String, _
                                        ByVal ItemType As Integer, _
                                        ByVal NumItems As Integer, _
                                        ByRef RecsChanged As Boolean) As Boolean

      Try

         RecsChanged = False

         Dim SQL As String

         SQL = "DELETE FROM CODEMISC" & _
               " WHERE (MacNum='" & FixString(MacNum) & "')" & _
               " AND (ItemType=" & ItemType & ")" & _
               " AND (ItemIndex >= " & NumItems & ")"

         If PerformCommand(SQL) > 0 Then RecsChanged = True
         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Finds stored list items on any device whose DialCode clashes with CodeItem. The inner join
   ''' supplies DevType and drops items whose MacNum has no BOXES row. Conflicts is always replaced
   ''' with a new list. The result is False only if an exception occurs, in which case Conflicts may
   ''' hold the rows gathered before it.
   ''' </summary>
   Private Function CodeMisc_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem), _
                                              ByVal CodeItem As dbCodeItem) As Boolean

      Dim Res As Boolean
      Dim SQL As String
      Dim DialCode As String
      Dim ItemType As Integer
      Dim CodeType As CodeTypes
      Dim ConflictItem As dbCodeItem

      Try
         Res = False
         Conflicts = New List(Of dbCodeItem)
         Conflicts.Clear()

         SQL = "SELECT A.*, B.DevType FROM CODEMISC AS A" & _
               " INNER JOIN BOXES AS B" & _
               " ON A.MacNum=B.MacNum" & _
               " WHERE "

         Select Case CodeItem.CodeType

            ' Translation codes clash by prefix: code "12" matches stored "12" and "123",
            ' plus whatever DialCodes_GetCodeCondition adds. The item itself is not excluded in
            ' this case.
            Case CodeTypes.TranslateCode

               SQL = SQL & _
                     "((A.DialCode LIKE '" & FixString(CodeItem.DialCode) & "%') OR " & DialCodes_GetCodeCondition("A.DialCode", CodeItem.DialCode) & ")"

            Case Else

               ' Get all devices with their code items that match this code
               SQL = SQL & _
                     "(A.DialCode='" & FixString(CodeItem.DialCode) & "')"

               ' When the code type maps to a list item type, the item's own row (same MacNum,
               ' ItemIndex and ItemType) is excluded so it does not clash with itself. With
               ' Unknown, every exact match is kept.
               ItemType = DeviceInfo.GetCodeListItemType(CodeItem.CodeType)
               ' The three inequalities are joined by OR, so a row is excluded only when MacNum,
               ' ItemIndex and ItemType all equal the item's own values. A row on another device
               ' with the same index and type still counts.
               If ItemType <> CodeListItemTypes.Unknown Then
                  SQL = SQL & _
                        " AND ((A.MacNum <> '" & FixString(CodeItem.MacNum) & "') OR" & _
                        " (A.ItemIndex <> " & CodeItem.ItemIndex & ") OR" & _
                        " (A.ItemType <> " & ItemType & "))"
               End If

         End Select

         Using DataTable As DataTable = FillDataTable("CODEMISC", SQL)

            For Each DataRow As DataRow In DataTable.Rows
               DialCode = DataRow("DialCode")
               ItemType = DataRow("ItemType")

               ' A stored row whose ItemType does not map to a code type gives UnknownCode and is
               ' skipped, so such rows are never reported even when their DialCode matches.
               CodeType = DeviceInfo.GetCodeListCodeType(ItemType, False)
               If CodeType <> CodeTypes.UnknownCode Then
                  ConflictItem = New dbCodeItem
                  ConflictItem.DialCode = DialCode
                  ConflictItem.CodeType = CodeType
                  ' CurrentCode and DialCode both receive the stored code, because the conflict
                  ' describes what is in the table now.
                  ConflictItem.CurrentCode = DialCode
                  ConflictItem.MacNum = DataRow("MacNum")
                  ConflictItem.ItemIndex = DataRow("ItemIndex")
                  ConflictItem.DevType = DataRow("DevType")
                  Conflicts.Add(ConflictItem)
               End If
            Next

            ' Success
            Res = True

         End Using

         ' Res turns True only after every row is read, so an exception partway through returns
         ' False.
         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function

   ''' <summary>
   ''' Returns one device's items of one type, keyed by ItemIndex and read in index order. An empty
   ''' result still returns True. Dictionary.Add throws on a repeated index, which the catch turns
   ''' into False; Recs then holds only the rows added before that.
   ''' </summary>
   Public Function CodeMisc_GetAll(ByVal MacNum As String, _
                                   ByVal ItemType As Integer, _
                                   ByRef Recs As Dictionary(Of Integer, dbCodeMisc)) As Boolean

      Dim Res As Boolean
      Dim SQL As String
      Dim ItemIndex As Integer
      Dim Rec As dbCodeMisc

      Try
         Res = True
         Recs = New Dictionary(Of Integer, dbCodeMisc)

         SQL = "SELECT * FROM CODEMISC WHERE (MacNum='" & FixString(MacNum) & "')" & _
               " AND (ItemType=" & ItemType & ")" & _
               " ORDER BY ItemIndex"

         Using DataTable As DataTable = FillDataTable("CODEMISC", SQL)
            For Each DataRow As DataRow In DataTable.Rows
               ItemIndex = DataRow("ItemIndex")

               Rec = New dbCodeMisc
               Rec.MacNum = DataRow("MacNum")
               Rec.ItemIndex = ItemIndex
               Rec.ItemType = DataRow("ItemType")
               Rec.DialCode = DataRow("DialCode")
               Rec.Description = DataRow("Description")

               Recs.Add(ItemIndex, Rec)
            Next
         End Using

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function


   ''' <summary>
   ''' Rec is assigned only when the row exists; otherwise it keeps whatever the caller passed in.
   ''' The result is True only for a found row and is False both for a missing row and for an
   ''' exception.
   ''' </summary>
   Public Function CodeMisc_GetItem(ByVal MacNum As String, _
                                    ByVal ItemIndex As Integer, _
                                    ByVal ItemType As Integer, _
                                    ByRef Rec As dbCodeMisc) As Boolean

      Dim Res As Boolean
      Dim SQL As String
      Dim DataRow As DataRow

      Try
         Res = False
         SQL = "SELECT * FROM CODEMISC WHERE (MacNum='" & FixString(MacNum) & "')" & _
               " AND (ItemIndex=" & ItemIndex & ")" & _
               " AND (ItemType=" & ItemType & ")"

         Using DataTable As DataTable = FillDataTable("CODEMISC", SQL)

            If DataTable.Rows.Count > 0 Then
               DataRow = DataTable.Rows(0)

               Rec = New dbCodeMisc()
               Rec.MacNum = DataRow("MacNum")
               Rec.ItemIndex = DataRow("ItemIndex")
               Rec.ItemType = DataRow("ItemType")
               Rec.DialCode = DataRow("DialCode")
               Rec.Description = DataRow("Description")

               ' Success
               Res = True

            End If

         End Using

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Res

   End Function

   ''' <summary>
   ''' Collects the indexes that are present for one device and item type, so a caller can tell
   ''' which slots are filled. With no rows the set is empty and the result is True.
   ''' </summary>
   Public Function CodeMisc_GetLoadedNums(ByVal MacNum As String, _
                                          ByVal ItemType As Integer, _
                                          ByRef IndexNums As HashSet(Of Integer)) As Boolean

      Dim SQL As String
      Dim ItemIndex As Integer

      Try

         IndexNums = New HashSet(Of Integer)

         SQL = "SELECT ItemIndex FROM CODEMISC WHERE (MacNum='" & FixString(MacNum) & "')" & _
               " AND (ItemType=" & ItemType & ")" & _
               " ORDER BY ItemIndex"

         Using DataTable As DataTable = FillDataTable("CODEMISC", SQL)
            If DataTable.Rows.Count > 0 Then
               For Each DataRow As DataRow In DataTable.Rows
                  ItemIndex = DataRow("ItemIndex")
                  IndexNums.Add(ItemIndex)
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
   ''' Changes only the DialCode of an existing item. It returns True only when the UPDATE affects a
   ''' row, so a missing item gives False and is not created, unlike CodeMisc_AddEdit.
   ''' </summary>
   Public Function CodeMisc_SetDialCode(ByVal MacNum As String, _
                                        ByVal ItemIndex As Integer, _
                                        ByVal ItemType As Integer, _
                                        ByVal DialCode As String) As Boolean

      Dim Res As Boolean
      Dim SQL As String

      Try

         Res = False

         SQL = "UPDATE CODEMISC SET DialCode='" & FixString(DialCode) & "'" & _
               " WHERE (MacNum='" & FixString(MacNum) & "')" & _
               " AND (ItemIndex=" & ItemIndex & ")" & _
               " AND (ItemType=" & ItemType & ")"

         ' We will only have one record
         If PerformCommand(SQL) > 0 Then
            Res = True
         End If

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function

#End Region

#Region "CodeTrans Methods"
   ''' <summary>
   ''' Bulk-inserts translation rows. A Nothing or empty list returns True without any database
   ''' work.
   ''' </summary>
   Public Function CodeTrans_Add(ByVal TransRecs As List(Of dbCodeTrans)) As Boolean

      Dim Ctr As Integer
      Dim SQL As String
      Dim Res As Boolean

      Try

         If TransRecs Is Nothing Then
            Return True
         ElseIf TransRecs.Count = 0 Then
            Return True
         End If

         ' WHERE 1=2 matches no rows, so the adapter yields an empty table with the right schema.
         ' Every row added below is then new, and only an insert command is needed.
         SQL = "SELECT * FROM CODETRANS WHERE 1=2"

         Using DataTable As New DataTable("CODETRANS")
            Using DataAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
               DataAdapter.FillSchema(DataTable, SchemaType.Source)
               DataAdapter.Fill(DataTable)

               Dim DataRow As DataRow

               For Ctr = 0 To TransRecs.Count - 1
                  DataRow = DataTable.NewRow()
                  DataRow("MacNum") = TransRecs(Ctr).MacNum
                  DataRow("DialCode") = TransRecs(Ctr).DialCode
                  DataRow("Destination") = TransRecs(Ctr).Destination
                  DataTable.Rows.Add(DataRow)
               Next

               Using DataCommands As DbCommandBuilder = GetDbCommandBuilder(DataAdapter)
                  DataAdapter.InsertCommand = DataCommands.GetInsertCommand
                  ' Res is set only after PerformUpdate returns, so an exception during the write
                  ' leaves it False and the catch returns that.
                  PerformUpdate(DataAdapter, DataTable)

                  ' We need to set this here for it to work properly
                  Res = True

               End Using

            End Using
         End Using

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function

   ''' <summary>
   ''' Writes one translation to every device that passes the CodeTranslation device condition
   ''' and the Offline_PhoneSysOnline state condition. Each device whose translation changes is
   ''' flagged as needing an update. DialCode names the existing code to replace. When it is
   ''' empty, no existing rows are loaded, so every qualifying device gets a new row.
   ''' </summary>
   Public Function CodeTrans_AddEdit(ByVal TransRec As dbCodeTrans, _
                                     ByVal DialCode As String) As Boolean

      Dim Res As Boolean
      Dim Ctr As Integer
      Dim SQL As String

      Try

         Res = False

         Dim DMac As String
         Dim NumBoxes As Integer
         Dim DevCond As String
         Dim StateCond As String
         Dim Sel() As DataRow
         Dim UpdateRequired As Boolean
         Dim UpdatesMade As Boolean
         Dim AddedRecs As Boolean

         UpdatesMade = False
         AddedRecs = False

         ' Save this info as the passed record may get reused because we're enumerating devices
         Dim SaveDialCode As String = TransRec.DialCode
         Dim SaveDestination As String = TransRec.Destination

         ' Now get the records depending on whether the device configuration has changed
         DevCond = DevConds_Build(New DevConditionParams(DevConditionTypes.CodeTranslation))
         ' Both condition strings come from unshown builders. If either is empty, the block below
         ' is skipped and the method returns False.
         StateCond = StateConds_Build(StateConditionTypes.AllStatesButNotInitialized)

         If (Len(DevCond) > 0) And (Len(StateCond) > 0) Then

            SQL = "SELECT MacNum, UpdateRequired FROM BOXES" & _
                  " WHERE " & DevCond & " AND " & StateCond & _
                  " ORDER BY MacNum"

            Using DataMainDevices As New DataTable("BOXES")

               Using DataDevices As DbDataAdapter = GetDbDataAdapter(SQL)
                  DataDevices.FillSchema(DataMainDevices, SchemaType.Source)
                  DataDevices.Fill(DataMainDevices)

                  NumBoxes = DataMainDevices.Rows.Count

                  ' With no qualifying devices nothing is loaded or written, and the result stays
                  ' False.
                  If NumBoxes > 0 Then
                     ' Load the devices code items
                     If Len(DialCode) > 0 Then
                        ' Only rows holding the old code are loaded, across all devices; each
                        ' device's row is then found in memory by MacNum. With an empty DialCode
                        ' the 1=2 query loads none, so every device takes the add branch.
                        SQL = "SELECT * FROM CODETRANS WHERE (DialCode='" & FixString(DialCode) & "') ORDER BY MacNum"
                     Else
                        SQL = "SELECT * FROM CODETRANS WHERE 1=2"
                     End If

                     Using DataTransRecords As New DataTable("CODETRANS")
                        Using DataTransAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                           DataTransAdapter.FillSchema(DataTransRecords, SchemaType.Source)
                           DataTransAdapter.Fill(DataTransRecords)

                           For Ctr = 0 To NumBoxes - 1
                              UpdateRequired = False
                              Dim DRTransRecord As DataRow = Nothing
                              Dim DRMainDevices As DataRow = DataMainDevices.Rows(Ctr)

                              DMac = DRMainDevices("MacNum")
                              If Len(DialCode) > 0 Then
                                 Sel = Nothing
                                 SQL = "MacNum='" & DMac & "'"
                                 ' DataTable.Select applies a filter expression to the rows
                                 ' already in memory. If a device has several rows with the old
                                 ' code, only the first is edited.
                                 Sel = DataTransRecords.Select(SQL)
                                 If Sel.Length > 0 Then
                                    DRTransRecord = Sel(0)
                                 End If
                              End If

                              If DRTransRecord Is Nothing Then
                                 ' Add new record
                                 DRTransRecord = DataTransRecords.NewRow
                                 DRTransRecord("MacNum") = DMac
                                 DRTransRecord("DialCode") = SaveDialCode
                                 DRTransRecord("Destination") = SaveDestination
                                 DataTransRecords.Rows.Add(DRTransRecord)
                                 AddedRecs = True
                                 UpdateRequired = True
                              Else
                                 ' An existing row is rewritten only when its code or destination
                                 ' differs. An unchanged device is neither written nor flagged.
                                 ' Example: old code "12" becoming "13" with the same destination
                                 ' differs on DialCode and is updated.
                                 If (DRTransRecord("DialCode") <> SaveDialCode) Or _
                                    (DRTransRecord("Destination") <> SaveDestination) Then
                                    DRTransRecord("DialCode") = SaveDialCode
                                    DRTransRecord("Destination") = SaveDestination
                                    AddedRecs = True
                                    UpdateRequired = True
                                 End If
                              End If

                              If (UpdateRequired) Then
                                 ' The flag is set only if it is not already True, so UpdatesMade
                                 ' is True only when some BOXES row really changes and BOXES is
                                 ' not written needlessly.
                                 If Not DRMainDevices("UpdateRequired") Then
                                    DRMainDevices("UpdateRequired") = True
                                    UpdatesMade = True
                                 End If
                              End If
                           Next    ' Next device

                           ' Now update the changed recs
                           If AddedRecs Then
                              ' Both commands are generated because the changed rows can mix Added
                              ' rows (devices without the old code) and Modified rows (devices
                              ' that had it).
                              Using DataCommands As DbCommandBuilder = GetDbCommandBuilder(DataTransAdapter)
                                 ' Finish updating
                                 DataTransAdapter.InsertCommand = DataCommands.GetInsertCommand
                                 DataTransAdapter.UpdateCommand = DataCommands.GetUpdateCommand
                                 PerformUpdate(DataTransAdapter, DataTransRecords)
                              End Using
                           End If

                           ' With a DialCode the result is True once the loop finishes, even if no
                           ' row differed. With an empty DialCode it is True only if at least one
                           ' row was added.
                           If Len(DialCode) > 0 Then
                              ' We only update 1 rec so it's either successful or not
                              Res = True
                           Else
                              Res = AddedRecs
                           End If

                           If UpdatesMade Then
                              ' BOXES is written through its own adapter after the translation
                              ' rows, using an UPDATE built from the BOXES SELECT above.
                              Using DataCommands As DbCommandBuilder = GetDbCommandBuilder(DataDevices)
                                 DataDevices.UpdateCommand = DataCommands.GetUpdateCommand
                                 PerformUpdate(DataDevices, DataMainDevices)
                              End Using
                           End If

                        End Using
                     End Using

                  End If
               End Using
            End Using

         End If

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function

   ''' <summary>
   ''' Reports whether any stored translation code starts with DialCode or meets
   ''' DialCodes_GetCodeCondition. Example: "12" conflicts with a stored "125" through the LIKE
   ''' prefix. An empty code returns False without a query.
   ''' </summary>
   Public Function CodeTrans_CodeDoesConflict(ByVal DialCode As String) As Boolean

      Dim Res As Boolean
      Dim SQL As String

      Try

         Res = False
         If Len(DialCode) > 0 Then
            SQL = "SELECT COUNT(*) FROM CODETRANS WHERE (DialCode LIKE '" & FixString(DialCode) & "%') OR " & DialCodes_GetCodeCondition("DialCode", DialCode)
            If ExecuteIntQuery(SQL) > 0 Then Res = True
         End If

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function

   ''' <summary>
   ''' Finds any code that maps to more than one destination by comparing two counts: distinct codes
   ''' and distinct code/destination pairs. Example: rows (12,100), (12,100) and (13,200) give 2
   ''' codes and 2 pairs, so False; adding (12,101) makes 3 pairs, so True. An empty table gives 0
   ''' codes and returns False.
   ''' </summary>
   Public Function CodeTrans_DataConflictsExist() As Boolean

      Dim Res As Boolean
      Dim TotCodes As Integer
      Dim TotMacs As Integer
      Dim SQL As String

      Try

         Res = False

         ' Check if a DialCode/Destination pair has 2 different Destinations
         ' Only have to check DC or MacNum and check for total records not being equal
         SQL = "SELECT COUNT(*) FROM (SELECT DISTINCT DialCode FROM CODETRANS)"
         TotCodes = ExecuteIntQuery(SQL)
         If TotCodes > 0 Then
            SQL = "SELECT COUNT(*) FROM (SELECT DISTINCT DialCode, Destination FROM CODETRANS)"
            TotMacs = ExecuteIntQuery(SQL)
            If TotCodes <> TotMacs Then Res = True
         End If

         ' Success
         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function

   ''' <summary>
   ''' Reports True when some code also appears as a destination, or some destination also appears
   ''' as a code, anywhere in the table. Example: rows 12→34 and 34→56 match, because 34 is both a
   ''' code and a destination.
   ''' </summary>
   Public Function CodeTrans_DataEqualErrors() As Boolean

      Dim Res As Boolean
      Dim SQL As String

      Try
         ' Check if there are any DialCode/Destinations equal to another DialCode/Destination
         Res = False
         SQL = "SELECT COUNT(*) FROM CODETRANS AS A WHERE" & _
               " (A.DialCode IN (SELECT DISTINCT B.Destination FROM CODETRANS AS B))" & _
               " OR (A.Destination IN (SELECT DISTINCT C.DialCode FROM CODETRANS AS C))"
         If ExecuteIntQuery(SQL) > 0 Then Res = True

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function

   ''' <summary>
   ''' Removes every device's row for one code. An empty DialCode drops the WHERE clause and clears
   ''' the whole table. The result is True unless an exception occurs, whether or not any row was
   ''' deleted.
   ''' </summary>
   Public Function CodeTrans_Delete(ByVal DialCode As String) As Boolean

      Try
         Dim SQL As String

         SQL = "DELETE FROM CODETRANS"
         If Len(DialCode) > 0 Then
            SQL = SQL & _
                  " WHERE (DialCode='" & FixString(DialCode) & "')"
         End If
         PerformCommand(SQL)

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Removes all translations for one device; RecsChanged tells whether any row was deleted.
   ''' </summary>
   Public Function CodeTrans_DeleteFromDevice(ByVal MacNum As String, _
                                              ByRef RecsChanged As Boolean) As Boolean

      Try

         RecsChanged = False

         Dim SQL As String

         SQL = "DELETE FROM CODETRANS" & _
               " WHERE (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(SQL) > 0 Then RecsChanged = True
         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Lists, in MacNum order, the distinct devices that hold a given code, or every device with any
   ''' translation when DialCode is empty. An empty result still returns True.
   ''' </summary>
   Public Function CodeTrans_GetAllMacs(ByVal DialCode As String, _
                                        ByRef MacNums As List(Of String)) As Boolean

      Dim Res As Boolean
      Dim SQL As String

      Try

         Res = False

         MacNums = New List(Of String)
         MacNums.Clear()

         If Len(DialCode) > 0 Then
            SQL = "SELECT DISTINCT MacNum FROM CODETRANS WHERE (DialCode='" & FixString(DialCode) & "') ORDER BY MacNum"
         Else
            SQL = "SELECT DISTINCT MacNum FROM CODETRANS ORDER BY MacNum"
         End If

         Using DataTable As DataTable = FillDataTable("CODETRANS", SQL)
            For Each DataRow As DataRow In DataTable.Rows
               MacNums.Add(DataRow("MacNum"))
            Next

            ' Success
            Res = True

         End Using

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      End Try

   End Function


   ''' <summary>
   ''' Loads translations either per device, ordered by code, destination and MacNum, or as the rows
   ''' of AllCodeTransQuery when UniqueOnly is set.
   ''' </summary>
   Public Function CodeTrans_GetAll(ByRef TransRecs As List(Of dbCodeTrans), _
                                    ByVal UniqueOnly As Boolean) As Boolean

      Dim Res As Boolean
      Dim SQL As String
      Dim Rec As dbCodeTrans

      Try

         TransRecs = New List(Of dbCodeTrans)
         If UniqueOnly Then
            ' All Trans recs must be unique, even between devices
            SQL = "SELECT * FROM AllCodeTransQuery"
         Else
            SQL = "SELECT * FROM CODETRANS ORDER BY DialCode, Destination, MacNum"
         End If

         Using DataTable As DataTable = FillDataTable("CODETRANS", SQL)
            For Each DataRow As DataRow In DataTable.Rows
               Rec = New dbCodeTrans
               ' In UniqueOnly mode the MacNum column is never read, and every record gets the
               ' fixed value "00-00-00-00-00-00" instead of a device address.
               If UniqueOnly Then
                  Rec.MacNum = "00-00-00-00-00-00"
               Else
                  Rec.MacNum = DataRow("MacNum")
               End If
               Rec.DialCode = DataRow("DialCode")
               Rec.Destination = DataRow("Destination")
               TransRecs.Add(Rec)
            Next

            ' Success
            Res = True

         End Using

         Return Res

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Res
      Finally
         ' On failure the Finally block empties the list, so the caller never receives a partly
         ' filled result. The list was created first in the Try, so it is never Nothing here.
         If Not Res Then
            TransRecs.Clear()
         End If
      End Try

   End Function


#End Region

End Class
