' Reads and edits rows of the CODELIST table, where each row ties an item (ItemMac, ItemType,
' ItemIndex) to an owning MacNum, a DevType and a DialCode. Plain deletes send one DELETE through
' PerformCommand; CodeList_DeleteExtra and CodeList_SetParentTypes instead load rows into a
' DataTable, change them in memory and push them back through a command builder, because they must
' look at each row first. Readers fill dbCodeList or dbCodeItem objects from FillDataTable
' results. Several queries merge a device's own rows with rows whose MacNum is
' '00-00-00-00-00-00'. Each method catches its exceptions, writes them to Trace and returns a
' failure value instead of throwing.
Imports System.Data.Common

Imports VoipDeviceInfo
Imports Nortavio.Common
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.GenConst


Partial Public Class BaseAccess
    Inherits AccessHost

#Region "CodeList Functions"


    ''' <summary>
    ''' Deletes the rows of one ItemMac and ItemType whose ItemIndex is NumItems or higher, and
    ''' returns the distinct MacNums that owned them. With NumItems 8, indexes 8, 9 and up go and 0
    ''' to 7 stay. Rows are loaded and deleted through the adapter rather than by one DELETE, so
    ''' that each owner can be read first.
    ''' </summary>
    Public Function CodeList_DeleteExtra(ItemMac As String, ItemType As Integer, NumItems As Integer, ByRef ChangedMacs As HashSet(Of String)) As Boolean

        Dim Cmd As String
        Dim Success As Boolean
        Dim Rec As DataRow
        Dim MacNum As String
        Dim CodeTbl As DataTable
        Dim DbAdapt As DbDataAdapter


        Try
            '***************************************************

            Success = True

            ' A new set is assigned before the query runs, so callers never see entries from an
            ' earlier call, even when nothing matches.
            ChangedMacs = New HashSet(Of String)

            Cmd = "SELECT * FROM CODELIST WHERE (ItemMac='" & FixString(ItemMac) & "') AND (ItemType=" & ItemType & ")"
            ' With NumItems zero or negative no index filter is added, so every row of that
            ' ItemMac and ItemType is deleted.
            If NumItems > 0 Then
                Cmd = Cmd & " AND (ItemIndex >= " & NumItems & ")"
            End If
            Cmd = Cmd & " ORDER BY MacNum"


            CodeTbl = New DataTable("CODELIST")
            Using CodeTbl
                DbAdapt = GetDbDataAdapter(Cmd)
                Using DbAdapt

                    ' FillSchema copies the source's column and key information into the table
                    ' before the rows load, so the command builder below can form a DELETE that
                    ' targets each row.
                    DbAdapt.FillSchema(CodeTbl, SchemaType.Source)
                    DbAdapt.Fill(CodeTbl)

                    If CodeTbl.Rows.Count > 0 Then
                        '----------------------------------

                        For Each Rec In CodeTbl.Rows
                            MacNum = CStr(Rec.Item("MacNum"))
                            ' An owner with several deleted rows is recorded only once.
                            If Not ChangedMacs.Contains(MacNum) Then ChangedMacs.Add(MacNum)
                            ' Rows loaded by Fill are in the Unchanged state, so Delete only marks
                            ' them as Deleted and leaves them in the Rows collection, which keeps
                            ' this For Each valid; they leave the database only when PerformUpdate
                            ' runs.
                            Rec.Delete()
                        Next

                        ' Only a DeleteCommand is generated, because deletions are the only
                        ' pending changes in the table.
                        Using BldCmds As DbCommandBuilder = GetDbCommandBuilder(DbAdapt)
                            '-------------------------------
                            DbAdapt.DeleteCommand = BldCmds.GetDeleteCommand
                            PerformUpdate(DbAdapt, CodeTbl)
                        End Using

                    End If

                End Using
            End Using

            '***************************************************

            Return Success


        Catch ex As Exception
            ' On any exception the method returns False; ChangedMacs may already hold owners whose
            ' rows were not deleted.
            Success = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Removes every row owned by MacNum, whatever items they describe. RecsChanged becomes True
    ''' only when PerformCommand reports at least one affected row, and the method still returns
    ''' True when nothing matched.
    ''' </summary>
    Public Function CodeList_DeleteFromDevice(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String
        Dim Val As Integer


        Try
            '***************************************************

            RecsChanged = False

            Cmd = "DELETE FROM CODELIST WHERE (MacNum='" & FixString(MacNum) & "')"
            Val = PerformCommand(Cmd)
            If Val > 0 Then RecsChanged = True

            Return True

            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Removes every row whose ItemMac matches, whichever device owns it. CodeList_ReplaceDevice
    ''' calls this on the new address before renaming, and RecsRemoved shows whether anything went.
    ''' </summary>
    Public Function CodeList_DeleteItems(ItemMac As String, ByRef RecsRemoved As Boolean) As Boolean
        Dim Cmd As String
        Dim Val As Integer


        Try
            '***************************************************

            RecsRemoved = False

            Cmd = "DELETE FROM CODELIST WHERE ItemMac='" & FixString(ItemMac) & "'"
            Val = PerformCommand(Cmd)
            If Val > 0 Then RecsRemoved = True

            Return True

            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Removes rows of one ItemMac and ItemType whose ItemIndex lies in the inclusive range
    ''' MinIndex to MaxIndex. MinIndex 4 and MaxIndex 7 delete indexes 4, 5, 6 and 7. When MinIndex
    ''' exceeds MaxIndex nothing matches, and the method returns True with RecsRemoved False.
    ''' </summary>
    Public Function CodeList_DeleteRange(ItemMac As String, ItemType As Integer, MinIndex As Integer, MaxIndex As Integer,
                                                ByRef RecsRemoved As Boolean) As Boolean
        Dim Cmd As String
        Dim Val As Integer


        Try
            '***************************************************

            RecsRemoved = False

            Cmd = "DELETE FROM CODELIST WHERE (ItemMac='" & FixString(ItemMac) & "') AND " &
                                                      "(ItemType=" & ItemType & ") AND " &
                                                      "(ItemIndex >= " & MinIndex & ") AND " &
                                                      "(ItemIndex <= " & MaxIndex & ")"
            Val = PerformCommand(Cmd)
            If Val > 0 Then RecsRemoved = True

            Return True

            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Fills Conflicts with the existing codes that clash with CodeItem's DialCode. The query
    ''' filter depends on the code type, and the loop then drops rows that cannot be mapped back to
    ''' a code type, plus responses of the same slot and device family. A True result only means the
    ''' search ran; an empty Conflicts list means no clash.
    ''' </summary>
    Private Function CodeList_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem), CodeItem As dbCodeItem,
                                               DevTypes As Dictionary(Of Integer, dbDevType)) As Boolean
        ' Checks devices to make sure they don't have duplicate codes

        Dim Cmd As String
        Dim ParCond As String
        Dim CodeCond As String
        Dim ParType As Integer
        Dim DialCode As String
        Dim ItemMac As String
        Dim DevType As Integer
        Dim ItemIndex As Integer
        Dim ItemType As Integer
        Dim Success As Boolean
        Dim CodeItem2 As dbCodeItem
        Dim CodeType As DeviceEnums.CodeTypes


        Try
            '***************************************************

            Conflicts = New List(Of dbCodeItem)

            Conflicts.Clear()

            Dim Pars As New List(Of Integer)


            Pars.Add(DeviceEnums.CodeListItemTypes.ideviceResponse)
            Pars.Add(DeviceEnums.CodeListItemTypes.idialCode)
            Pars.Add(DeviceEnums.CodeListItemTypes.idialCodeReplace)

            ' Build_FieldMatchCond turns the three item types in Pars into the condition on
            ' A.ItemType, so other item types are never treated as clashing.
            ParCond = Build_FieldMatchCond("A.ItemType", Pars)

            ' MacNum is not selected, so DISTINCT merges rows that differ only in owner. A code
            ' held by several devices for the same item appears once. Because the join is a left
            ' outer join, items with no BOXES row have a null ScanState and are kept; only boxes
            ' with ScanState 4 are left out.
            Cmd = "SELECT DISTINCT A.ItemMac, A.ItemIndex, A.ItemType, A.DevType, A.DialCode FROM CODELIST AS A " &
                                  "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum WHERE " &
                                   ParCond & " AND ((B.ScanState IS Null) OR (B.ScanState <> 4)) "

            Select Case CodeItem.CodeType

                ' A replace code clashes with any existing code that begins with it, so a new code
                ' "12" matches an existing "123". It also clashes with whatever
                ' DialCodes_GetCodeCondition adds for the reverse direction.
                Case DeviceEnums.CodeTypes.idialCodeReplace
                    CodeCond = DialCodes_GetCodeCondition("A.DialCode", CodeItem.DialCode)
                    Cmd &= "AND ((A.DialCode LIKE '" & FixString(CodeItem.DialCode) & "%') OR " & CodeCond & ")"


                ' A row is excluded only when DevType, ItemIndex and the response item type all
                ' equal CodeItem's; if any one differs, the matching code counts as a conflict.
                Case DeviceEnums.CodeTypes.idevResponse
                    ' Response codes only need to be checked if their match codes conflict because they are device
                    ' specific, not channel
                    Cmd &= "AND (A.DialCode='" & FixString(CodeItem.DialCode) & "') AND " &
                                                     "((A.DevType <> " & CodeItem.DevType & ") OR " &
                                                      "(A.ItemIndex <> " & CodeItem.ItemIndex & ") OR " &
                                                      "(A.ItemType <> " & DeviceEnums.CodeListItemTypes.ideviceResponse & "))"

                ' Every other code type clashes only on an exact DialCode match.
                Case Else
                    Cmd &= "AND (A.DialCode='" & FixString(CodeItem.DialCode) & "')"

                    ParType = DeviceInfo.GetCodeListItemType(CodeItem.CodeType)
                    ' The row being checked is excluded from its own conflicts only when a parent
                    ' item type exists. With Unknown no exclusion is added.
                    If Not ParType = DeviceEnums.CodeListItemTypes.Unknown Then
                        ' Only the row that CodeItem itself stands for is excluded (same item
                        ' address, index and parent item type), so the item does not report
                        ' itself. CodeItem.MacNum is compared against A.ItemMac here.
                        Cmd &= " AND ((A.ItemMac <> '" & FixString(CodeItem.MacNum) & "') OR (A.ItemIndex <> " & CodeItem.ItemIndex & ") OR (A.ItemType <> " & ParType & "))"
                    End If

            End Select

            Using CodeTbl = FillDataTable("CODELIST", Cmd)
                '-------------------------------
                For Each Rec As DataRow In CodeTbl.Rows
                    '-------------------------------
                    Success = True

                    ' CStr on a DBNull value throws, so a null DialCode or ItemMac ends the whole
                    ' search through the Catch, and the method returns False.
                    DialCode = CStr(Rec.Item("DialCode"))

                    ItemMac = CStr(Rec.Item("ItemMac"))
                    ItemIndex = CInt(Rec.Item("ItemIndex"))

                    ItemType = CInt(Rec.Item("ItemType"))
                    DevType = CInt(Rec.Item("DevType"))

                    ' Get the codetype with a channel
                    CodeType = DeviceInfo.GetCodeListCodeType(ItemType, True)
                    ' Rows whose ItemType maps to no code type are skipped instead of being
                    ' reported as conflicts.
                    If CodeType = DeviceEnums.CodeTypes.UnknownCode Then
                        Success = False

                    Else

                        ' This is for Detect waiting on itself
                        If CodeItem.CodeType = DeviceEnums.CodeTypes.idevResponse AndAlso
                                    (ItemType = DeviceEnums.CodeListItemTypes.ideviceResponse And ItemIndex = CodeItem.ItemIndex) Then

                            ' The row's parent type is looked up in the DevTypes dictionary the
                            ' caller passed, so a response of the same index clashes neither with
                            ' its own type nor with a child type whose parent is CodeItem's type.
                            ParType = DevTypes_FindParentType(DevType, DevTypes, True, True)

                            If DevType = CodeItem.DevType Or ParType = CodeItem.DevType Then
                                Success = False
                            End If

                        End If

                    End If

                    ' The conflict copies the stored code into both DialCode and CurrentCode, and
                    ' its CodeType is the one derived from the row's ItemType.
                    If Success Then
                        ' Add the conflict
                        CodeItem2 = New dbCodeItem
                        CodeItem2.DialCode = DialCode
                        CodeItem2.CodeType = CodeType
                        CodeItem2.CurrentCode = DialCode
                        CodeItem2.MacNum = ItemMac
                        CodeItem2.ItemIndex = ItemIndex
                        CodeItem2.DevType = DevType
                        Conflicts.Add(CodeItem2)
                    End If

                Next
            End Using

            Return True

            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
        '*****************************************************************************

    End Function


    ''' <summary>
    ''' Returns one record per ItemMac, ItemType and ItemIndex key, drawn from the device's own rows
    ''' and the rows whose MacNum is '00-00-00-00-00-00'. When both exist for a key, the device's
    ''' row is kept whichever comes first.
    ''' </summary>
    Public Function CodeList_GetRecs(MacNum As String, ByRef ListRecs As List(Of dbCodeList)) As Boolean
        Dim Cmd As String
        Dim Taken As Boolean
        Dim Rec As DataRow
        Dim ListRec As dbCodeList


        Try
            '***************************************************

            ListRecs = New List(Of dbCodeList)

            ListRecs.Clear()

            ' Sorting by the three key columns makes both rows of a key adjacent, so each row only
            ' has to be compared with the last record taken.
            Cmd = "SELECT * FROM CODELIST WHERE (MacNum='00-00-00-00-00-00') OR (MacNum='" & FixString(MacNum) &
                        "') ORDER BY ItemMac, ItemType, ItemIndex, MacNum DESC"

            Using CodeTbl = FillDataTable("CODELIST", Cmd)
                '-------------------------------
                ListRec = Nothing

                For Each Rec In CodeTbl.Rows
                    '-------------------------------
                    Taken = True

                    ' The comparison is made against the last record taken, not the last row read.
                    ' A skipped row therefore never becomes the reference for the next row.
                    If Not ListRec Is Nothing AndAlso
                                (Rec.Item("ItemMac") = ListRec.ItemMac And
                                Rec.Item("ItemType") = ListRec.ItemType And
                                Rec.Item("ItemIndex") = ListRec.ItemIndex) Then
                        ' Dont enter this record. It's the device record if a general record has already been entered, or
                        ' it's a general record if a device record has been entered

                        Taken = False
                        ' If the kept record belongs to another owner and this row is the device's
                        ' own, the kept record is dropped and replaced. In the other order, with
                        ' the device row first, the later row is simply skipped. When MacNum is
                        ' itself the all-zero string, every later duplicate of a key is skipped.
                        If Not ListRec.MacNum = MacNum Then
                            If Rec.Item("MacNum") = MacNum Then
                                ListRecs.RemoveAt(ListRecs.Count - 1)
                                Taken = True
                            End If
                        End If


                    End If

                    ' A taken row becomes the new ListRec, and the next row of the same key is
                    ' compared against it.
                    If Taken Then
                        ListRec = New dbCodeList
                        ListRec.MacNum = CStr(Rec.Item("MacNum"))
                        ListRec.ItemMac = CStr(Rec.Item("ItemMac"))
                        ListRec.ItemIndex = CInt(Rec.Item("ItemIndex"))
                        ListRec.ItemType = CInt(Rec.Item("ItemType"))
                        ListRec.DevType = CInt(Rec.Item("DevType"))
                        ListRec.DialCode = CStr(Rec.Item("DialCode"))
                        ListRec.Description = CStr(Rec.Item("Description"))

                        ListRecs.Add(ListRec)
                    End If

                Next
            End Using

            Return True

            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Collects the ItemMacs that have a device response at index ChannelSize or higher, among the
    ''' rows owned by MacNum or by the all-zero MacNum. With ChannelSize 4, a box whose responses
    ''' use indexes 0 to 3 is not included, but one with index 4 is.
    ''' </summary>
    Public Function CodeList_GetLargeChannelBoxes(MacNum As String, ChannelSize As Integer, ByRef LargeMacs As HashSet(Of String)) As Boolean
        Dim Success As Boolean
        Dim Cmd As String
        Dim ItemMac As String


        Try
            '***************************************************

            Success = False

            ' LargeMacs is assigned before any query runs, so the Finally block can always call
            ' Clear on it.
            LargeMacs = New HashSet(Of String)

            Cmd = "SELECT DISTINCT ItemMac FROM CODELIST WHERE (ItemType=" & DeviceEnums.CodeListItemTypes.ideviceResponse & ") AND (ItemIndex >= " & ChannelSize & ") AND " &
                                "((MacNum='00-00-00-00-00-00') OR (MacNum='" & FixString(MacNum) & "'))"

            Using CodeTbl = FillDataTable("CODELIST", Cmd)
                '-------------------------------
                For Each Rec As DataRow In CodeTbl.Rows
                    ItemMac = CStr(Rec.Item("ItemMac"))
                    LargeMacs.Add(ItemMac)
                Next

                ' Success is set only after every row is read, so a failure part way through the
                ' loop still empties the set.
                Success = True

            End Using

            Return Success
            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            ' If Success equals false then set LargeMacs to empty list
            If Not Success Then
                ' The Finally block runs after the Catch has returned False and empties the same
                ' set object, so callers never receive a partial list.
                LargeMacs.Clear()
            End If
        End Try

    End Function


    ''' <summary>
    ''' The match is on ItemMac having no BOXES row or a box with ScanState 10.
    ''' </summary>
    Public Function CodeList_GetMissingRecs(ItemMac As String, ByRef CodeRecs As List(Of dbCodeList)) As Boolean
        ' Returns the codelist records for boxes no longer in the BOXES table

        Dim Cmd As String
        Dim Success As Boolean
        Dim Rec As DataRow
        Dim CodeRec As dbCodeList


        Try
            '***************************************************

            Success = False

            CodeRecs = New List(Of dbCodeList)


            Cmd = "SELECT A.* FROM CODELIST AS A " &
                                  "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " &
                                  "WHERE ((B.MacNum IS Null) OR (B.ScanState=10)) "

            ' Len returns 0 for Nothing as well as for an empty string, so either value returns
            ' missing rows for all items.
            If Len(ItemMac) > 0 Then
                Cmd &= "AND (A.ItemMac='" & FixString(ItemMac) & "') "
            End If

            Cmd &= "ORDER BY A.ItemMac, A.ItemType, A.ItemIndex"

            Using CodeTbl = FillDataTable("CODELIST", Cmd)
                '-------------------------------
                For Each Rec In CodeTbl.Rows
                    '-------------------------------
                    CodeRec = New dbCodeList
                    CodeRec.MacNum = CStr(Rec.Item("MacNum"))
                    CodeRec.ItemMac = CStr(Rec.Item("ItemMac"))
                    CodeRec.ItemIndex = CInt(Rec.Item("ItemIndex"))
                    CodeRec.ItemType = CInt(Rec.Item("ItemType"))
                    CodeRec.DevType = CInt(Rec.Item("DevType"))
                    CodeRec.DialCode = CStr(Rec.Item("DialCode"))
                    CodeRec.Description = CStr(Rec.Item("Description"))
                    CodeRecs.Add(CodeRec)
                Next

                Success = True
            End Using

            Return Success

            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success

        Finally

            ' If anything failed, the list the caller receives is emptied rather than left partly
            ' filled.
            If Not Success Then
                CodeRecs.Clear()
            End If

        End Try

    End Function


    ''' <summary>
    ''' Counts all rows, or with DummyOnly only the rows whose MacNum is '00-00-00-00-00-00'. An
    ''' exception returns 0, the same value an empty table gives.
    ''' </summary>
    Public Function CodeList_GetNumRecs(DummyOnly As Boolean) As Integer
        Dim Cmd As String
        Dim NumRecs As Integer


        Try
            '***************************************************

            NumRecs = 0

            Cmd = "SELECT COUNT(*) FROM CODELIST"

            If DummyOnly Then
                Cmd = Cmd & " WHERE (MacNum='00-00-00-00-00-00')"
            End If

            NumRecs = ExecuteIntQuery(Cmd)

            Return NumRecs

            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRecs
        End Try

    End Function


    Public Function CodeList_MissingRecsExist() As Boolean
        ' Returns true if the codelist table contains records for boxes no longer in the BOXES table

        Dim Cmd As String
        Dim Missing As Boolean


        Try
            '***************************************************

            Missing = False

            ' Uses the same join and WHERE as CodeList_GetMissingRecs, so this check and that list
            ' agree on which items count as missing. The distinct ItemMac subquery counts items,
            ' not rows.
            Cmd = "SELECT COUNT(*) FROM (SELECT DISTINCT A.ItemMac " &
                                        "FROM CODELIST AS A " &
                                        "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " &
                                        "WHERE (B.MacNum IS Null) OR " &
                                        "(B.ScanState=10))"

            ' Any count above zero means missing records exist; an exception leaves Missing False.
            If ExecuteIntQuery(Cmd) > 0 Then Missing = True

            Return Missing
            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Missing
        End Try

    End Function


    ''' <summary>
    ''' Moves all code rows from OldMac to NewMac in four steps. It first clears any item rows
    ''' already under NewMac, then renames ItemMac, then renames the owner MacNum, and finally flags
    ''' boxes if item rows changed. A blank address on either side returns False before the table is
    ''' touched.
    ''' </summary>
    Public Function CodeList_ReplaceDevice(OldMac As String, NewMac As String) As Boolean
        '*****************************************************************************
        ' Replaces the current device with the new device
        '*****************************************************************************

        Dim Success As Boolean
        Dim Cmd As String
        Dim NewMacFix As String
        Dim OldMacFix As String
        Dim BoxChg As Boolean


        Try
            '***************************************************

            Success = True

            BoxChg = False

            ' Or evaluates both sides, which is harmless here because IsNullOrWhiteSpace accepts
            ' Nothing.
            If String.IsNullOrWhiteSpace(OldMac) Or String.IsNullOrWhiteSpace(NewMac) Then
                Success = False
            Else

                OldMacFix = FixString(OldMac)
                NewMacFix = FixString(NewMac)

                Using QueryCmd = GetDbCommand()

                    '---------------------------------------
                    If Success Then
                        ' Clearing NewMac's item rows first keeps the rename from leaving two sets
                        ' of rows with the same item key under NewMac. BoxChg becomes True if any
                        ' were removed.
                        If Not CodeList_DeleteItems(NewMac, BoxChg) Then
                            Success = False
                        End If
                    End If

                    '---------------------------------------
                    If Success Then
                        Cmd = "UPDATE CODELIST SET ItemMac='" & NewMacFix & "' WHERE " &
                                "(ItemMac='" & OldMacFix & "')"

                        QueryCmd.CommandText = Cmd

                        ' Since the items are missing, we can just do one update
                        If PerformCommand(QueryCmd) > 0 Then BoxChg = True
                    End If

                    '---------------------------------------
                    If Success Then
                        ' Rows owned by OldMac are moved to NewMac as well; this step neither sets
                        ' BoxChg nor checks the affected row count.
                        Cmd = "UPDATE CODELIST SET MacNum='" & NewMacFix & "' WHERE " &
                                "(MacNum='" & OldMacFix & "')"

                        QueryCmd.CommandText = Cmd
                        PerformCommand(QueryCmd)
                    End If

                    '---------------------------------------
                    If Success Then
                        If BoxChg Then
                            ' Boxes are flagged only when item rows were deleted or renamed; a
                            ' change limited to owner rows raises no flag.
                            If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.CodeList) Then
                                Success = False
                            End If
                        End If

                    End If

                End Using

            End If

            Return Success

            '***************************************************

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function


    ''' <summary>
    ''' Finds code rows whose DevType has ParentStyle Always in DEVTYPES and rewrites each row's
    ''' DevType to that type's ParentType. A row with DevType 12 whose record has ParentType 5 is
    ''' stored as 5. When any rewritten row has MacNum '00-00-00-00-00-00', boxes are flagged for a
    ''' code list update.
    ''' </summary>
    Public Function CodeList_SetParentTypes() As Boolean
        '*****************************************************************************
        ' Sets the codelist codes to the parent type of the connonical device.
        '*****************************************************************************

        Dim Success As Boolean
        Dim Cmd As String
        Dim ParCond As String
        Dim MacNum As String
        Dim DevType As Integer
        Dim Changed As Boolean
        ' Changed and DevAffected are not assigned here; Visual Basic starts Boolean locals as
        ' False, so they become True only inside the loop.
        Dim DevAffected As Boolean
        Dim DevTypeRec As dbDevType
        Dim Rec As DataRow
        Dim Pars As List(Of Integer)
        Dim DevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim CodeTbl As DataTable
        Dim DbAdapt As DbDataAdapter


        Try
            '***************************************************

            Success = True

            Pars = New List(Of Integer)

            Pars.Add(DeviceEnums.ParentStyles.Always)

            ParCond = Build_FieldMatchCond("B.ParentStyle", Pars)

            Cmd = "SELECT A.* FROM CODELIST AS A WHERE " &
                        "EXISTS (SELECT B.DevType FROM DEVTYPES AS B WHERE " &
                                "(B.DevType=A.DevType) AND " & ParCond & ")"


            CodeTbl = New DataTable("CODELIST")
            Using CodeTbl
                DbAdapt = GetDbDataAdapter(Cmd)
                Using DbAdapt

                    DbAdapt.FillSchema(CodeTbl, SchemaType.Source)
                    DbAdapt.Fill(CodeTbl)

                    If CodeTbl.Rows.Count > 0 Then
                        '----------------------------------

                        If Not DevTypes_GetAll(DevTypes) Then
                            Success = False
                        Else

                            For Each Rec In CodeTbl.Rows
                                DevTypeRec = Nothing
                                MacNum = CStr(Rec.Item("MacNum"))
                                DevType = CInt(Rec.Item("DevType"))
                                ' A DevType missing from the dictionary makes the result False,
                                ' but the loop continues and the other rows are still updated and
                                ' saved.
                                If Not DevTypes.TryGetValue(DevType, DevTypeRec) Then
                                    Success = False
                                Else
                                    ' The ParentStyle filter from the SQL is applied again to the
                                    ' in-memory record, so only rows whose loaded record agrees
                                    ' are changed.
                                    If Pars.Contains(CInt(DevTypeRec.ParentStyle)) Then
                                        ' Set the dev type to the parent
                                        Rec.Item("DevType") = DevTypeRec.ParentType
                                        Changed = True

                                        If MacNum = "00-00-00-00-00-00" Then DevAffected = True

                                    End If
                                End If
                            Next

                            ' Only an UpdateCommand is generated, because the loop only changes
                            ' values; it adds and deletes no rows.
                            If Changed Then
                                ' Build a command builder to generate Update, Insert, and Delete commands
                                Using BldCmds As DbCommandBuilder = GetDbCommandBuilder(DbAdapt)
                                    '-----------------------------------
                                    DbAdapt.UpdateCommand = BldCmds.GetUpdateCommand
                                    PerformUpdate(DbAdapt, CodeTbl)
                                End Using
                            End If

                            ' Only changes to all-zero MacNum rows set the box update flags;
                            ' changes limited to one device's rows do not.
                            If DevAffected Then
                                ' If changes are required to Device settings in the scancodes table then set the
                                ' devices update flags

                                If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.CodeList) Then
                                    Success = False
                                End If

                            End If

                        End If

                    End If

                End Using
            End Using


            Return Success
            '***************************************************

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Forwards to the four-argument CodeList_Synchronize with no SyncItems. It discards that
    ''' call's ChangedMacs and DevChanged outputs and returns only whether it succeeded.
    ''' </summary>
    Public Function CodeList_Synchronize(SingleMac As String) As Boolean
        Dim ChangedMacs As List(Of String) = Nothing
        Dim DevChanged As Boolean

        Try
            Return CodeList_Synchronize(SingleMac, Nothing, ChangedMacs, DevChanged)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Same as the single-argument form, but passes SyncItems through to the four-argument
    ''' overload.
    ''' </summary>
    Public Function CodeList_Synchronize(SingleMac As String, SyncItems As HashSet(Of DeviceEnums.CodeListItemTypes)) As Boolean
        Dim ChangedMacs As List(Of String) = Nothing
        Dim DevChanged As Boolean

        Try
            Return CodeList_Synchronize(SingleMac, SyncItems, ChangedMacs, DevChanged)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


#End Region 'CodeList Functions

End Class
