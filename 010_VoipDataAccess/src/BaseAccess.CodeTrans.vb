' Reads and writes three per-box tables keyed by MacNum: CODETRANS dial-code translations,
' COMMENTS text and COUNTDOWN settings. Simple reads and counts go through the shared helpers
' FillDataTable, ExecuteIntQuery, ExecuteStrQuery and PerformCommand. Edits load the current row
' into a DataTable through a data adapter, change it, and let a command builder produce the INSERT
' or UPDATE that PerformUpdate runs. CodeTrans_Synchronize copies dial codes that loaded VOIP
' boxes lack into CODETRANS, then flags those boxes through Boxes_SetUpdateRequired. Every method
' catches exceptions, writes them to Trace and reports failure through its result, so callers must
' check the return value rather than expect an exception.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess

   Inherits AccessHost

#Region "Protected Fields"

#End Region

#Region "Public CODETRANS Methods"

   ''' <summary>
   ''' Fills TransRecs with every CODETRANS row for one box, sorted by DialCode; MacNum is copied
   ''' from the argument rather than read from the row. Because TransRecs is ByRef and replaced at
   ''' the start, any list the caller passed in is discarded, not appended to.
   ''' </summary>
   Public Function CodeTrans_GetByBox(ByRef TransRecs As List(Of dbCodeTrans), MacNum As String) As Boolean

      Dim Success As Boolean

      Try
         TransRecs = New List(Of dbCodeTrans)

         Dim SqlStr As String
         SqlStr = "SELECT * FROM CODETRANS WHERE MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "' ORDER BY DialCode"

         Dim DT As DataTable = FillDataTable("CODETRANS", SqlStr)
         Using DT
            For Each DR As DataRow In DT.Rows()
               Dim RetRec As New dbCodeTrans
               RetRec.MacNum = MacNum
               RetRec.DialCode = DR("DialCode")
               RetRec.Destination = DR("Destination")

               TransRecs.Add(RetRec)
            Next
            Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      Finally
         ' Finally runs after either Return, so on failure the caller's list is emptied and never
         ' holds a partial result.
         If Success = False Then TransRecs.Clear()
      End Try

   End Function

   ''' <summary>
   ''' Returns the rows holding one dial code across all boxes, keyed by MacNum and read in MacNum
   ''' order. True once every row is read, False on any error.
   ''' </summary>
   Public Function CodeTrans_GetByID(ByRef TransRecs As Dictionary(Of String, dbCodeTrans), DialCode As String) As Boolean

      Dim Success As Boolean

      Try
         TransRecs = New Dictionary(Of String, dbCodeTrans)

         Dim SqlStr As String
         SqlStr = "SELECT * FROM CODETRANS WHERE DialCode='" & DataSupport.MiscSupport.FixString(DialCode) & "' ORDER BY MacNum"

         Dim DT As DataTable = FillDataTable("CODETRANS", SqlStr)
         Using DT
            For Each DR As DataRow In DT.Rows()
               Dim Key As String = DR("MacNum")

               Dim RetRec As New dbCodeTrans
               RetRec.MacNum = Key
               RetRec.DialCode = DR("DialCode")
               RetRec.Destination = DR("Destination")

               ' If two rows share a MacNum, Dictionary.Add throws and the catch returns False;
               ' with no Finally here, the dictionary keeps the entries added before the error.
               TransRecs.Add(Key, RetRec)
            Next
            Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      End Try

   End Function

   ''' <summary>
   ''' Collects, as TranslateCode items, each distinct CODETRANS dial code that starts with
   ''' CodeItem.DialCode or meets the extra condition from DialCodes_GetCodeCondition. Returns False
   ''' only when the query or loop throws.
   ''' </summary>
   Private Function CodeTrans_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem), CodeItem As dbCodeItem) As Boolean

      Try
         Conflicts = New List(Of dbCodeItem)

         'NOTE : This could be simplified for Voip, but since CODETRANS also handles PP as well as Bells 
         '       (which are configured as part of the Global Dial Codes table but have different TYPE values)
         '       need to test whether a matching DialCode is already in the CODETRANS file.
         Conflicts.Clear()
         Dim SqlStr As String
         ' LIKE 'code%' finds codes that begin with the given code, e.g. "12" matches both "12"
         ' and "123"; the OR adds whatever DialCodes_GetCodeCondition matches for the same value.
         SqlStr = "SELECT DISTINCT DialCode FROM CODETRANS WHERE (DialCode LIKE '" & DataSupport.MiscSupport.FixString(CodeItem.DialCode) & "%') OR " &
                  DialCodes_GetCodeCondition("DialCode", CodeItem.DialCode)

         Dim DT As DataTable = FillDataTable("CODETRANS", SqlStr)
         Using DT
            For Each DR As DataRow In DT.Rows()
               ' The test below reduces to: keep the row unless the item is itself a TranslateCode
               ' and the row equals its CurrentCode. Example: editing translation "12" with
               ' CurrentCode "12" against rows "12" and "123" reports only "123"; a
               ' non-translation code "12" reports both.
               Dim DialCode As String = DR("DialCode")

               'NOTE : If current record is code translation, skip if it matches current code translation record
               If (CodeItem.CodeType <> CodeTypes.TranslateCode) Or
                  (CodeItem.CodeType = CodeTypes.TranslateCode And (Not (DialCode = CodeItem.CurrentCode))) Then

                  ' Each conflict carries TranslateCode as its type and its own DialCode as both
                  ' DialCode and CurrentCode.
                  Dim Item As New dbCodeItem
                  Item.DialCode = DialCode
                  Item.CodeType = CodeTypes.TranslateCode
                  Item.CurrentCode = DialCode
                  Conflicts.Add(Item)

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
   ''' True when at least one box has a CODETRANS row with this exact dial code. A failed query also
   ''' gives False, so an error reads the same as "not in use".
   ''' </summary>
   Public Function CodeTrans_CodeInUse(DialCode As String) As Boolean

      Dim Success As Boolean = False

      Try
         Dim SqlStr As String
         SqlStr = "SELECT COUNT(*) FROM CODETRANS WHERE (DialCode='" & DataSupport.MiscSupport.FixString(DialCode) & "')"
         If ExecuteIntQuery(SqlStr) > 0 Then Success = True
         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      End Try

   End Function

   ''' <summary>
   ''' Same count test on the Destination column; errors likewise yield False.
   ''' </summary>
   Public Function CodeTrans_DestInUse(Destination As String) As Boolean

      Dim Success As Boolean = False

      Try
         Dim SqlStr As String
         SqlStr = "SELECT COUNT(*) FROM CODETRANS WHERE (Destination='" & DataSupport.MiscSupport.FixString(Destination) & "')"
         If ExecuteIntQuery(SqlStr) > 0 Then Success = True
         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      End Try

   End Function

   ''' <summary>
   ''' Adds the dial codes that loaded VOIP boxes are missing, then marks those boxes as needing an
   ''' update. Returns True when there is nothing to do or when the insert and flagging succeed;
   ''' False when the device condition is empty, Boxes_SetUpdateRequired fails, or any step throws.
   ''' </summary>
   Private Function CodeTrans_Synchronize() As Boolean

      Dim Success As Boolean

      Try
         Success = False

         'NOTE : If there are no dial codes in CODETRANS, there are no code translations to process
         Dim SqlStr As String
         SqlStr = "SELECT COUNT(*) FROM (SELECT DISTINCT DialCode FROM CODETRANS)"
         ' GlobalRecs is the number of distinct dial codes across all boxes; each box's own row
         ' count is compared against it below.
         Dim GlobalRecs As Integer = ExecuteIntQuery(SqlStr)
         If GlobalRecs = 0 Then
            Success = True
            Return Success
         End If

         'NOTE : Only VOIP Boxes need to be checked (PPs handled by CODETRANS, not affected by global changes to dial codes)
         Dim DevCondStr As String
         DevCondStr = DevConds_Build(New DevConditionParams("B", DevConditionTypes.CodeTranslation))
         ' An empty condition returns with Success still False, unlike the other early exits,
         ' which report True.
         If DevCondStr.Length = 0 Then
            Return Success
         End If

         'NOTE : Only need to check VOIP boxes whose Scan State is "StateLoaded"
         SqlStr = "SELECT B.MacNum, (SELECT COUNT(*) FROM CODETRANS AS C WHERE C.MacNum=B.MacNum) AS NumEntries " &
                  "FROM BOXES AS B WHERE " & DevCondStr & " AND " &
                  "(B.ScanState=" & CInt(ScanStates.StateLoaded) & ") ORDER BY B.MacNum"

         ' Each row gives a box and NumEntries, its current CODETRANS row count from the
         ' correlated subquery.
         Dim DTBOXES As DataTable = FillDataTable("BOXES", SqlStr)
         Using DTBOXES
            If DTBOXES.Rows.Count = 0 Then
               Success = True
               Return Success
            End If

            Dim MacUpdates As New List(Of String)

            'NOTE : Construct an empty destination table to hold the records to add
            SqlStr = "SELECT * FROM CODETRANS WHERE 1=2"

            ' The 1=2 filter returns no rows but still lets FillSchema load the table's columns
            ' and key, which the command builder needs to build the INSERT; Fill therefore adds
            ' nothing.
            Using DT As New DataTable("DSTCODETRANS")
               Using DbDataAdapter As DbDataAdapter = GetDbDataAdapter(SqlStr)
                  DbDataAdapter.FillSchema(DT, SchemaType.Source)
                  DbDataAdapter.Fill(DT)

                  For Each DR As DataRow In DTBOXES.Rows
                     Dim MacNum As String = DR("MacNum")

                     'NOTE : If number of entries NOT the same, retrieve the dial codes that are missing
                     '       for this box and add them in. If the number is the same, no records are added.
                     If CInt(DR("NumEntries")) <> GlobalRecs Then
                        ' Selects rows from AllCodeTransQuery whose DialCode this box does not yet
                        ' hold; each supplies the Destination copied into the new row.
                        SqlStr = "SELECT A.* FROM AllCodeTransQuery AS A WHERE (NOT EXISTS " &
                                 "(SELECT B.* FROM CODETRANS AS B WHERE (B.DialCode=A.DialCode) AND " &
                                 "(B.MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')))"

                        Using DTSRC As DataTable = FillDataTable("SRCCODETRANS", SqlStr, True)
                           If DTSRC.Rows.Count > 0 Then
                              ' Only a repeat of the immediately preceding DialCode is dropped, so
                              ' duplicates are skipped when they arrive next to each other.
                              ' Example: "11","11","12" adds 11 and 12 once each.
                              Dim LastDialCode As String = ""
                              For Each DR2 As DataRow In DTSRC.Rows
                                 Dim DialCode As String = DR2("DialCode")
                                 'NOTE : Query could return duplicates
                                 If Not (DialCode = LastDialCode) Then
                                    Dim DR3 As DataRow = DT.NewRow
                                    DR3("MacNum") = MacNum
                                    DR3("DialCode") = DialCode
                                    DR3("Destination") = DR2("Destination")
                                    DT.Rows.Add(DR3)
                                 End If
                                 LastDialCode = DialCode
                              Next
                              ' A box is listed only when its source query returned rows, so a box
                              ' whose count differed but had nothing missing is not flagged.
                              MacUpdates.Add(MacNum)
                           End If
                        End Using
                     End If
                  Next

                  ' No box gained rows, so nothing is written and no scan state changes.
                  If MacUpdates.Count = 0 Then
                     Success = True
                     Return Success
                  End If

                  'NOTE : Since the table only holds new rows, only the INSERT command is needed.
                  Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DbDataAdapter)
                     ' Every row in DT is in Added state, so PerformUpdate writes the new rows for
                     ' all boxes in one pass.
                     DbDataAdapter.InsertCommand = DBCB.GetInsertCommand
                     PerformUpdate(DbDataAdapter, DT)
                  End Using

                  'NOTE : Now set all the boxes to scan state of UPDATEREQUIRED
                  If Boxes_SetUpdateRequired(True, MacUpdates) Then
                     ' Success here depends on Boxes_SetUpdateRequired; an exception from
                     ' PerformUpdate would instead reach the catch and return False.
                     Success = True
                  End If
                  Return Success

               End Using
            End Using

         End Using

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      End Try

   End Function

#End Region

#Region "Public COMMENTS Methods"

   ''' <summary>
   ''' Overload that discards whether a row was written. If the inner call throws, the catch ends
   ''' the function without a Return, so it yields False, the Boolean default.
   ''' </summary>
   Public Function Comments_AddEdit(MacNum As String,
                                    Comments As String
                                   ) As Boolean

      Try
         Return Comments_AddEdit(MacNum, Comments, False)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Function

   ''' <summary>
   ''' Inserts a COMMENTS row for MacNum or updates the existing one, writing only when the text
   ''' actually differs. RecsChanged is True only after a write; Success is True both after a write
   ''' and when the stored text already matched.
   ''' </summary>
   Public Function Comments_AddEdit(MacNum As String,
                                    Comments As String,
                                    ByRef RecsChanged As Boolean
                                   ) As Boolean

      Dim Success As Boolean

      Try
         Success = False
         RecsChanged = False

         Dim SqlStr As String
         SqlStr = "SELECT * FROM COMMENTS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')"
         Dim blnAdd As Boolean
         Using DT As New DataTable("COMMENTS")
            Using DbDataAdapter As DbDataAdapter = GetDbDataAdapter(SqlStr)
               DbDataAdapter.FillSchema(DT, SchemaType.Source)
               DbDataAdapter.Fill(DT)

               Dim DR As DataRow
               If DT.Rows.Count = 0 Then
                  blnAdd = True
                  ' NewRow creates a detached row that joins the table, in Added state, only at
                  ' Rows.Add below.
                  DR = DT.NewRow()
                  DR("MacNum") = MacNum
                  DR("Comments") = Comments
               Else
                  DR = DT.Rows(0)
                  ' The case-sensitive binary compare guards the assignment because setting a
                  ' column, even to an equal value, moves the row to Modified and would trigger an
                  ' UPDATE. With the guard, "Note" against "Note" stays Unchanged while "note"
                  ' counts as a change.
                  If Not (StrComp(DR("Comments"), Comments, CompareMethod.Binary) = 0) Then DR("Comments") = Comments
               End If

               If blnAdd Then DT.Rows.Add(DR)

               ' Unchanged means an existing row with identical text, so no database call is made.
               If DR.RowState = DataRowState.Unchanged Then
                  Success = True
               Else
                  ' The builder supplies only the one command that matches the row's state: INSERT
                  ' for a new row, UPDATE for an edited one.
                  Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DbDataAdapter)
                     If blnAdd Then
                        DbDataAdapter.InsertCommand = DBCB.GetInsertCommand
                     Else
                        DbDataAdapter.UpdateCommand = DBCB.GetUpdateCommand
                     End If
                     PerformUpdate(DbDataAdapter, DT)
                     Success = True
                     RecsChanged = True
                  End Using
               End If
            End Using

         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      End Try

   End Function

   ''' <summary>
   ''' True when a COMMENTS row exists for MacNum; a query error also returns False.
   ''' </summary>
   Public Function Comments_Exists(MacNum As String) As Boolean

      Dim Success As Boolean = False

      Try
         Dim SqlStr As String
         SqlStr = "SELECT COUNT(*) FROM COMMENTS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')"
         If ExecuteIntQuery(SqlStr) > 0 Then Success = True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Success

   End Function

   ''' <summary>
   ''' Fills CommentsRec from the first matching row and returns True. With no row it returns False
   ''' and leaves CommentsRec as passed in, not set to Nothing.
   ''' </summary>
   Public Function Comments_GetItem(ByRef CommentsRec As dbComments, MacNum As String) As Boolean

      Dim Success As Boolean

      Try
         Dim SqlStr As String
         SqlStr = "SELECT * FROM COMMENTS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')"

         Dim DT As DataTable = FillDataTable("COMMENTS", SqlStr)
         Using DT
            If DT.Rows.Count > 0 Then
               Dim DR As DataRow = DT.Rows(0)

               CommentsRec = New dbComments
               CommentsRec.MacNum = DR("MacNum")
               CommentsRec.Comments = DR("Comments")
               Success = True
            End If
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      End Try

   End Function

   ''' <summary>
   ''' Returns the Comments column through ExecuteStrQuery, or String.Empty if the query throws; the
   ''' result for a missing row depends on ExecuteStrQuery.
   ''' </summary>
   Public Function Comments_GetText(MacNum As String) As String

      Dim ReturnText As String = String.Empty

      Try
         Dim SqlStr As String
         SqlStr = "SELECT Comments FROM COMMENTS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')"
         ReturnText = ExecuteStrQuery(SqlStr)

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return ReturnText

   End Function

#End Region

#Region "Public COUNTDOWN Methods"

   ''' <summary>
   ''' Inserts one COUNTDOWN row from Rec with all thirteen columns and returns True only when
   ''' exactly one row is affected.
   ''' </summary>
   Public Function Countdown_Add(Rec As dbCountdown) As Boolean

      Dim Success As Boolean

      Try
         Success = False
         Dim SqlStr As String
         SqlStr = "INSERT INTO COUNTDOWN " &
                  "([MacNum], [DownSeconds], [DownIncrement], [DownMinimum], " &
                  "[DownMaximum], [DownGoNegative], [DownMaxNegative], [DownWarn], " &
                  "[DownVerbosity], [DownBuzzZero], [DownPriority], " &
                  "[CountUpMax], [CountUpRoll]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)"

         ' The ? placeholders are unnamed, so the Add calls below must follow the same order as
         ' the column list.
         Using DBCMD As DbCommand = GetDbCommand(SqlStr)
            DBCMD.Parameters.Clear()
            DBCMD.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
            DBCMD.Parameters.Add(GetDbParameter("@DownSeconds", Rec.DownSeconds))
            DBCMD.Parameters.Add(GetDbParameter("@DownIncrement", Rec.DownIncrement))
            DBCMD.Parameters.Add(GetDbParameter("@DownMinimum", Rec.DownMinimum))
            DBCMD.Parameters.Add(GetDbParameter("@DownMaximum", Rec.DownMaximum))
            DBCMD.Parameters.Add(GetDbParameter("@DownGoNegative", Rec.DownGoNegative))
            DBCMD.Parameters.Add(GetDbParameter("@DownMaxNegative", Rec.DownMaxNegative))
            DBCMD.Parameters.Add(GetDbParameter("@DownWarn", Rec.DownWarn))
            DBCMD.Parameters.Add(GetDbParameter("@DownVerbosity", Rec.DownVerbosity))
            DBCMD.Parameters.Add(GetDbParameter("@DownBuzzZero", Rec.DownBuzzZero))
            DBCMD.Parameters.Add(GetDbParameter("@DownPriority", Rec.DownPriority))
            DBCMD.Parameters.Add(GetDbParameter("@CountUpMax", Rec.CountUpMax))
            DBCMD.Parameters.Add(GetDbParameter("@CountUpRoll", Rec.CountUpRoll))
            If PerformCommand(DBCMD) = 1 Then Success = True
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return Success
      End Try

   End Function

   ''' <summary>
   ''' Inserts or overwrites the COUNTDOWN row for Rec.MacNum with all twelve setting fields. A
   ''' blank or whitespace MacNum returns False without touching the database; otherwise the result
   ''' is True unless an exception is thrown.
   ''' </summary>
   Public Function Countdown_AddEdit(Rec As dbCountdown) As Boolean

      Try
         Dim Success As Boolean = True
         If String.IsNullOrWhiteSpace(Rec.MacNum) Then
            Success = False
         Else
            'NOTE : If possibility that this method can be used as an update, make sure parameter is primary key
            Dim SqlStr As String
            SqlStr = "SELECT * FROM COUNTDOWN WHERE (MacNum='" & DataSupport.MiscSupport.FixString(Rec.MacNum) & "')"
            Dim blnAdd As Boolean
            Using DT As New DataTable("COUNTDOWN")
               Using DbDataAdapter As DbDataAdapter = GetDbDataAdapter(SqlStr)
                  DbDataAdapter.FillSchema(DT, SchemaType.Source)
                  DbDataAdapter.Fill(DT)

                  Dim DR As DataRow

                  If DT.Rows.Count = 0 Then
                     blnAdd = True
                     DR = DT.NewRow()
                     DR("MacNum") = Rec.MacNum
                  Else
                     DR = DT.Rows(0)
                  End If

                  ' These assignments run on both paths. On an existing row they mark it Modified
                  ' even when the values are equal, so every call issues an UPDATE.
                  DR("DownSeconds") = Rec.DownSeconds
                  DR("DownIncrement") = Rec.DownIncrement
                  DR("DownMinimum") = Rec.DownMinimum
                  DR("DownMaximum") = Rec.DownMaximum
                  DR("DownGoNegative") = Rec.DownGoNegative
                  DR("DownMaxNegative") = Rec.DownMaxNegative
                  DR("DownWarn") = Rec.DownWarn
                  DR("DownVerbosity") = Rec.DownVerbosity
                  DR("DownBuzzZero") = Rec.DownBuzzZero
                  DR("DownPriority") = Rec.DownPriority
                  DR("CountUpMax") = Rec.CountUpMax
                  DR("CountUpRoll") = Rec.CountUpRoll

                  Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DbDataAdapter)
                     If blnAdd Then
                        ' Only a new row is added here; an existing row is already in DT from
                        ' Fill.
                        DT.Rows.Add(DR)
                        DbDataAdapter.InsertCommand = DBCB.GetInsertCommand
                     Else
                        DbDataAdapter.UpdateCommand = DBCB.GetUpdateCommand
                     End If
                     PerformUpdate(DbDataAdapter, DT)
                  End Using
               End Using

            End Using
         End If

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Copies the ten Down* settings from Rec onto the existing COUNTDOWN row of DestItem's box.
   ''' This happens only when SignCountdown is requested and the device-info entry for DevType
   ''' reports the SignCD_Main feature for FeatSet and VersObj. CountUpMax and CountUpRoll are never
   ''' copied. Returns False when Rec or CopyItems is missing, CopyItems is empty, or the
   ''' destination has no row; it never inserts one.
   ''' </summary>
   Public Function Countdown_CopySettings(Rec As dbCountdown,
                                          DestItem As CopyDestItem,
                                          FeatSet As FeatureSet,
                                          CopyItems As HashSet(Of ItemsToCopy),
                                          ByRef RecsChanged As Boolean
                                         ) As Boolean

      Try
         Dim Success As Boolean = True
         RecsChanged = False

         ' DestItem is read before validation, so a Nothing DestItem throws here and the catch
         ' returns False.
         Dim MacNum As String = DestItem.MacNum
         Dim DevType As Integer = DestItem.DevType
         Dim VersObj As Version = DestItem.VersObj

         'NOTE : Validation
         If Success Then
            If Rec Is Nothing Then
               Success = False
            ElseIf CopyItems Is Nothing Then
               Success = False
            ElseIf CopyItems.Count = 0 Then
               Success = False
            End If
         End If

         If Not Success Then Return Success

         Dim SqlStr As String

         SqlStr = "SELECT * FROM COUNTDOWN WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')"

         Using DT As New DataTable("COUNTDOWN")
            Using DbDataAdapter As DbDataAdapter = GetDbDataAdapter(SqlStr)
               DbDataAdapter.FillSchema(DT, SchemaType.Source)
               DbDataAdapter.Fill(DT)

               ' No destination row means there is nothing to copy onto, so the result is False.
               If DT.Rows.Count = 0 Then
                  Success = False
               Else
                  Dim DR As DataRow = DT.Rows(0)

                  ' If either test fails, the method returns True with RecsChanged False and
                  ' writes nothing.
                  If CopyItems.Contains(ItemsToCopy.SignCountdown) AndAlso DEVINFO(DevType).SignCD_Main.HasFeature(FeatSet, VersObj) Then
                     ' Each field is compared before it is assigned, so the row stays Unchanged
                     ' and RecsChanged stays False when the values already match. For example, if
                     ' only DownWarn differs, one field changes and one UPDATE runs.
                     If DR("DownSeconds") <> Rec.DownSeconds Then
                        DR("DownSeconds") = Rec.DownSeconds
                        RecsChanged = True
                     End If
                     If DR("DownIncrement") <> Rec.DownIncrement Then
                        DR("DownIncrement") = Rec.DownIncrement
                        RecsChanged = True
                     End If
                     If DR("DownMinimum") <> Rec.DownMinimum Then
                        DR("DownMinimum") = Rec.DownMinimum
                        RecsChanged = True
                     End If
                     If DR("DownMaximum") <> Rec.DownMaximum Then
                        DR("DownMaximum") = Rec.DownMaximum
                        RecsChanged = True
                     End If
                     If DR("DownGoNegative") <> Rec.DownGoNegative Then
                        DR("DownGoNegative") = Rec.DownGoNegative
                        RecsChanged = True
                     End If
                     If DR("DownMaxNegative") <> Rec.DownMaxNegative Then
                        DR("DownMaxNegative") = Rec.DownMaxNegative
                        RecsChanged = True
                     End If
                     If DR("DownWarn") <> Rec.DownWarn Then
                        DR("DownWarn") = Rec.DownWarn
                        RecsChanged = True
                     End If
                     If DR("DownVerbosity") <> Rec.DownVerbosity Then
                        DR("DownVerbosity") = Rec.DownVerbosity
                        RecsChanged = True
                     End If
                     If DR("DownBuzzZero") <> Rec.DownBuzzZero Then
                        DR("DownBuzzZero") = Rec.DownBuzzZero
                        RecsChanged = True
                     End If
                     If DR("DownPriority") <> Rec.DownPriority Then
                        DR("DownPriority") = Rec.DownPriority
                        RecsChanged = True
                     End If
                  End If

                  ' The UPDATE runs only when at least one field was changed above.
                  If RecsChanged Then
                     Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DbDataAdapter)
                        DbDataAdapter.UpdateCommand = DBCB.GetUpdateCommand
                        PerformUpdate(DbDataAdapter, DT)
                     End Using
                  End If
               End If
            End Using
         End Using

         Return Success

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Deletes the COUNTDOWN rows for MacNum. Returns True whenever the command runs, even if no row
   ''' matched; RecsChanged is True only when PerformCommand reports rows deleted.
   ''' </summary>
   Public Function Countdown_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean

      Try
         RecsChanged = False

         Dim SqlStr As String
         SqlStr = "DELETE FROM COUNTDOWN WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')"
         If PerformCommand(SqlStr) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' True when a COUNTDOWN row exists for MacNum; errors also give False.
   ''' </summary>
   Public Function Countdown_Exists(MacNum As String) As Boolean

      Dim Success As Boolean = False

      Try
         Dim SqlStr As String
         SqlStr = "SELECT COUNT(*) FROM COUNTDOWN WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "')"
         If ExecuteIntQuery(SqlStr) > 0 Then Success = True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Success

   End Function

#End Region

End Class
