' Gives BaseAccess read, write and delete routines for four tables keyed by MacNum: NORTEL item
' rows, NORTELMAPS group mappings, NORTELPROPS per-box properties and POLYCOM settings. Reads fill
' a DataTable through FillDataTable or run ExecuteIntQuery or ExecuteBoolQuery, then copy column
' values into dbNortel, dbNortelMaps, dbNortelProps or dbPolycom records. Single-row writes build
' SQL text for PerformCommand and judge success by the affected-row count. Batch inserts and the
' POLYCOM add-or-edit use a data adapter with a command builder and PerformUpdate. Every method
' catches its own exceptions, writes them to Trace and returns a failure value instead of
' throwing, and deletes act on one table each, so clearing a box means calling each table's
' delete.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "DBOD NORTEL Oracle Support Routines (Box)"

    '''''''''''''''''''''''''''''''''''''''''''''''''
    '''''' Table: NORTEL
    '''''''''''''''''''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' Add (or update) a list of DBOD items (Box Items) using the supplied list of dbNortel records.
    ''' </summary>
    ''' <param name="ListRecs">A list of DBOD item records.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks>If records already exist and any data has changed, then those existing records will be updated.</remarks>
    Public Function Nortel_AddEntries(ByVal ListRecs As List(Of dbNortel)) As Boolean

        Dim NewRec As DataRow
        Dim Cntr As Integer
        Dim Sql As String
        Dim Success As Boolean = False

        Try

            ' Nothing and an empty list both count as success with no database work, so callers
            ' can pass whatever list they built.
            If (ListRecs Is Nothing) Then
                Return True
            End If
            If (ListRecs.Count = 0) Then
                Return True
            End If

            ' The 1=2 predicate matches no row, so this query only supplies the table's shape.
            ' FillSchema loads the column types and key information the command builder needs, and
            ' Fill leaves the table empty, so every row added below is in the Added state.
            Sql = "SELECT * FROM NORTEL WHERE 1=2"
            Using Table As New DataTable("NORTEL")
                Using da As DbDataAdapter = GetDbDataAdapter(Sql)
                    da.FillSchema(Table, SchemaType.Source)
                    da.Fill(Table)

                    ' Each record becomes a new row, and nothing here looks for an existing row
                    ' with the same MacNum and ItemMac. Whether a repeat is accepted is up to the
                    ' database, and any rejection is caught below.
                    For Cntr = 0 To ListRecs.Count - 1
                        NewRec = Table.NewRow
                        NewRec.Item("MacNum") = ListRecs(Cntr).MacNum
                        NewRec.Item("ItemMac") = ListRecs(Cntr).ItemMac
                        NewRec.Item("Description") = ListRecs(Cntr).Description
                        NewRec.Item("GroupMask") = ListRecs(Cntr).GroupMask
                        Table.Rows.Add(NewRec)
                    Next Cntr

                    ' Build the update command.
                    Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                        ' Only an insert command is generated, which matches a table that holds
                        ' nothing but Added rows.
                        da.InsertCommand = cb.GetInsertCommand

                        ' Ok, all set to perform the updates.
                        PerformUpdate(da, Table)
                        ' Reached only if PerformUpdate returns without throwing. An exception
                        ' there skips this line, and the method returns False.
                        Success = True
                    End Using
                End Using
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function Nortel_DeleteAll(ByVal MacNum As String, _
                                     ByRef RecsChanged As Boolean) As Boolean

        Try
            ' RecsChanged is cleared first so it reads False on failure or when no row matched.
            ' The return value only reports whether the command ran: deleting a MacNum with no
            ' rows returns True with RecsChanged False.
            RecsChanged = False
            Dim Sql As String
            Sql = "DELETE FROM NORTEL " _
                & "WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(Sql) > 0) Then
                RecsChanged = True
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function Nortel_DeleteEntry(ByVal MacNum As String, _
                                       ByVal ItemMac As String) As Boolean

        Try
            Dim Sql As String
            Sql = "DELETE FROM NORTEL " _
                & "WHERE (MacNum='" & FixString(MacNum) & "') AND (ItemMac='" & FixString(ItemMac) & "')"
            ' The affected-row count is ignored, so deleting a pair that does not exist still
            ' returns True. Call Nortel_EntryExists first when that difference matters.
            PerformCommand(Sql)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function Nortel_GetEntries(ByVal MacNum As String, _
                                      ByRef ListRecs As List(Of dbNortel)) As Boolean
        Dim Rec As dbNortel
        Dim DataRow As DataRow
        Dim Success As Boolean
        Dim Sql As String

        Try
            ' The caller's reference is replaced before the query runs. On failure the caller
            ' therefore gets a new list holding only the rows converted before the error, not
            ' Nothing.
            ListRecs = New List(Of dbNortel)
            ListRecs.Clear()

            ' Condition the input parameters.
            Sql = "SELECT * FROM NORTEL WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY ItemMac"

            ' Rows arrive sorted by ItemMac, and the list keeps that order.
            Using Table As DataTable = FillDataTable("NORTEL", Sql)
                For Each DataRow In Table.Rows
                    Rec = New dbNortel
                    ' CStr and CInt throw on DBNull. A NULL in any of these four columns ends the
                    ' loop and the method returns False with a partial list.
                    Rec.MacNum = CStr(DataRow("MacNum"))
                    Rec.ItemMac = CStr(DataRow("ItemMac"))
                    Rec.Description = CStr(DataRow("Description"))
                    Rec.GroupMask = CInt(DataRow("GroupMask"))
                    ListRecs.Add(Rec)
                Next DataRow
                ' Set only after every row converts. A box with no rows yields True and an empty
                ' list.
                Success = True
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function Nortel_GetNumEntries(ByVal MacNum As String) As Integer
        Dim Success As Integer
        Dim Sql As String

        Try
            Success = 0

            ' Condition the input parameters.
            Sql = "SELECT COUNT(*) FROM NORTEL WHERE (MacNum='" & FixString(MacNum) & "')"
            ' An error also yields 0, so a failed query looks the same as a box with no items.
            Success = ExecuteIntQuery(Sql)

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function Nortel_EntryExists(ByVal MacNum As String, _
                                       ByVal ItemMac As String) As Boolean
        Dim Success As Boolean
        Dim Sql As String

        Try
            Success = False

            ' Condition the input parameters.
            Sql = "SELECT COUNT(*) FROM NORTEL WHERE (MacNum='" & FixString(MacNum) & "') AND (ItemMac='" & FixString(ItemMac) & "')"
            ' Any count above zero means present. A query error leaves Success False, which reads
            ' as absent.
            If (ExecuteIntQuery(Sql) > 0) Then
                Success = True
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function Nortel_UpdateEntry(ByVal ListRec As dbNortel, _
                                       ByVal CurrItemMac As String) As Boolean
        Dim Success As Boolean
        Dim Sql As String
        Dim Cntr As Integer

        Try
            Success = False

            ' CurrItemMac locates the row and ListRec.ItemMac is written as its new value, so one
            ' call can rename an item. MacNum is only a match key and is never changed, and
            ' GroupMask is placed in the text as an unquoted number.
            Sql = "UPDATE NORTEL SET " _
                & "ItemMac='" & FixString(ListRec.ItemMac) & "', " _
                & "Description='" & FixString(ListRec.Description) & "', " _
                & "GroupMask=" & ListRec.GroupMask & " " _
                & "WHERE (MacNum='" & FixString(ListRec.MacNum) & "') AND (ItemMac='" & FixString(CurrItemMac) & "')"
            Cntr = PerformCommand(Sql)
            ' Only exactly one affected row counts as success. If no row holds CurrItemMac, the
            ' count is 0 and the method returns False. If two rows matched, both would be updated
            ' yet the method would still report False.
            If (Cntr = 1) Then
                Success = True
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

#End Region

#Region "DBOD NORTEL Oracle Support Routines (Maps)"

    '''''''''''''''''''''''''''''''''''''''''''''''''
    '''''' TABLE: NORTELMAPS
    '''''''''''''''''''''''''''''''''''''''''''''''''

    ''' <summary>
    ''' Add (or update) a list of dbNortelMaps records.
    ''' </summary>
    ''' <param name="MapRecs">A list of dbNortelMaps records.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks>If records already exist and any data has changed, then those existing records will be updated.</remarks>
    Public Function NortelMaps_Add(ByVal MapRecs As List(Of dbNortelMaps)) As Boolean

        Dim NewRec As DataRow
        Dim Cntr As Integer
        Dim Sql As String
        Dim Success As Boolean = False

        Try

            ' As with the NORTEL batch insert, a missing or empty list succeeds without touching
            ' the database.
            If (MapRecs Is Nothing) Then
                Return True
            End If
            If (MapRecs.Count = 0) Then
                Return True
            End If

            ' The empty query only provides the NORTELMAPS schema for the adapter and command
            ' builder.
            Sql = "SELECT * FROM NORTELMAPS WHERE 1=2"
            Using Table As New DataTable("NORTELMAPS")
                Using da As DbDataAdapter = GetDbDataAdapter(Sql)
                    da.FillSchema(Table, SchemaType.Source)
                    da.Fill(Table)

                    ' Every record is inserted as a new row, with no check for an existing row
                    ' with the same MacNum and GroupNum.
                    For Cntr = 0 To MapRecs.Count - 1
                        NewRec = Table.NewRow
                        NewRec.Item("MacNum") = MapRecs(Cntr).MacNum
                        NewRec.Item("GroupNum") = MapRecs(Cntr).GroupNum
                        NewRec.Item("GroupID") = MapRecs(Cntr).GroupID
                        Table.Rows.Add(NewRec)
                    Next Cntr

                    ' Build the update command.
                    Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                        da.InsertCommand = cb.GetInsertCommand

                        ' Ok, all set to perform the updates.
                        PerformUpdate(da, Table)
                        Success = True
                    End Using
                End Using
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function NortelMaps_Delete(ByVal MacNum As String, _
                                      ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            Dim Sql As String
            Dim Cntr As Integer

            ' Removes every mapping row of the box. RecsChanged tells the caller whether anything
            ' was actually there.
            Sql = "DELETE FROM NORTELMAPS WHERE (MacNum='" & FixString(MacNum) & "')"
            Cntr = PerformCommand(Sql)
            If (Cntr > 0) Then
                RecsChanged = True
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function NortelMaps_DeleteBoxGroup(ByVal MacNum As String, _
                                              ByVal GroupID As String, _
                                              ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            Dim Sql As String
            Dim Cntr As Integer

            ' Removes every mapping row of the box whose GroupID matches, however many GroupNum
            ' values carry it. The other groups of the same box stay.
            Sql = "DELETE FROM NORTELMAPS WHERE (MacNum='" & FixString(MacNum) & "') AND (GroupID='" & FixString(GroupID) & "')"
            Cntr = PerformCommand(Sql)
            If (Cntr > 0) Then
                RecsChanged = True
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function NortelMaps_GetMaps(ByVal MacNum As String, _
                                       ByRef MapRecs As Dictionary(Of Integer, dbNortelMaps)) As Boolean
        Dim Rec As dbNortelMaps
        Dim DataRow As DataRow
        Dim Success As Boolean
        Dim Sql As String
        Dim GroupNum As Integer

        Try
            ' A fresh dictionary keyed by GroupNum replaces the caller's, so on failure the caller
            ' sees only the entries added before the error.
            MapRecs = New Dictionary(Of Integer, dbNortelMaps)

            Sql = "SELECT * FROM NORTELMAPS WHERE MacNum='" & FixString(MacNum) & "' ORDER BY GroupNum"
            Using Table As DataTable = FillDataTable("NORTELMAPS", Sql)
                For Each DataRow In Table.Rows
                    GroupNum = CInt(DataRow("GroupNum"))
                    Rec = New dbNortelMaps
                    Rec.MacNum = CStr(DataRow("MacNum"))
                    Rec.GroupNum = GroupNum
                    Rec.GroupID = CStr(DataRow("GroupID"))
                    ' Dictionary.Add throws on a repeated key. Two rows of one box with the same
                    ' GroupNum make the method return False, with the dictionary holding the lower
                    ' group numbers read before the repeat.
                    MapRecs.Add(GroupNum, Rec)
                Next DataRow
                Success = True
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function NortelMaps_GetMaps(ByVal MacNum As String, _
                                       ByRef MapRecs As List(Of dbNortelMaps)) As Boolean
        Dim Rec As dbNortelMaps
        Dim DataRow As DataRow
        Dim Success As Boolean
        Dim Sql As String

        Try
            ' The list overload keeps every row in GroupNum order, including repeated GroupNum
            ' values that the dictionary overload cannot hold.
            MapRecs = New List(Of dbNortelMaps)

            Sql = "SELECT * FROM NORTELMAPS WHERE MacNum='" & FixString(MacNum) & "' ORDER BY GroupNum"
            Using Table As DataTable = FillDataTable("NORTELMAPS", Sql)
                For Each DataRow In Table.Rows
                    Rec = New dbNortelMaps
                    Rec.MacNum = CStr(DataRow("MacNum"))
                    Rec.GroupNum = CInt(DataRow("GroupNum"))
                    Rec.GroupID = CStr(DataRow("GroupID"))
                    MapRecs.Add(Rec)
                Next DataRow
                Success = True
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

#End Region

#Region "DBOD NorteLProps Oracle Support Routines (per Box basis)"

    '''''''''''''''''''''''''''''''''''''''''''''''''
    '''''' Table: NorteLPROPS
    '''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function NortelProps_Add(ByVal PropsRec As dbNortelProps) As Boolean
        Dim Sql As String
        Dim RecsEffected As Integer
        Dim Success As Boolean = False

        Try

            ' Add a new Box Properties item.
            Sql = "INSERT INTO NORTELPROPS ([MacNum], [PageTimer]) " _
                & "VALUES ('" & FixString(PropsRec.MacNum) & "', " & PropsRec.PageTimer & ")"
            ' PageTimer is written unquoted as a number. Success needs exactly one inserted row,
            ' and an insert the database rejects is caught and returns False.
            RecsEffected = PerformCommand(Sql)
            If (RecsEffected = 1) Then
                Success = True
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    Public Function NortelProps_Delete(ByVal MacNum As String, _
                                       ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            Dim Sql As String
            Dim Cntr As Integer

            ' Removes the properties row or rows of the box. RecsChanged reports whether any
            ' existed.
            Sql = "DELETE FROM NORTELPROPS WHERE (MacNum='" & FixString(MacNum) & "')"
            Cntr = PerformCommand(Sql)
            If (Cntr > 0) Then
                RecsChanged = True
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function NortelProps_GetItem(ByVal MacNum As String, _
                                        ByRef PropsRec As dbNortelProps) As Boolean
        Dim Success As Boolean
        Dim DataRow As DataRow
        Dim Sql As String

        Try
            ' Condition the input parameters.
            Sql = "SELECT * FROM NORTELPROPS WHERE (MacNum='" & FixString(MacNum) & "')"

            Using Table As DataTable = FillDataTable("NORTELPROPS", Sql)
                ' Only the first row is read. When there is none, PropsRec is left as the caller
                ' passed it and the method returns False, so the caller should read PropsRec only
                ' after a True result.
                If (Table.Rows.Count > 0) Then
                    DataRow = Table.Rows(0)
                    PropsRec = New dbNortelProps
                    PropsRec.MacNum = CStr(DataRow("MacNum"))
                    PropsRec.PageTimer = CInt(DataRow("PageTimer"))
                    Success = True
                End If
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function NortelProps_Update(ByVal PropsRec As dbNortelProps) As Boolean
        Dim Sql As String
        Dim Cntr As Integer
        Dim Success As Boolean = False

        Try

            ' Updates consist of changed values.
            Sql = "UPDATE NORTELPROPS SET " _
                & "PageTimer=" & PropsRec.PageTimer & " " _
                & "WHERE (MacNum='" & FixString(PropsRec.MacNum) & "')"
            ' Works as an upsert, and NortelProps_Add depends on the count reported here. For a
            ' box with no properties row, the update touches 0 rows, NortelProps_Add inserts one,
            ' and the result is True. If more than one row matched, every match is updated but
            ' neither branch sets Success.
            Cntr = PerformCommand(Sql)
            If (Cntr = 1) Then
                Success = True
            ElseIf (Cntr = 0) Then
                ' Attempt to add a new one.
                If (NortelProps_Add(PropsRec)) Then
                    Success = True
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

#End Region

#Region "DBOD POLYCOM Oracle Support Routines"

    '''''''''''''''''''''''''''''''''''''''''''''''''
    '''''' Table: POLYCOM
    '''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function Polycom_Add(ByVal Rec As dbPolycom) As Boolean
        Dim Sql As String
        Dim RecsEffected As Integer
        Dim Success As Boolean = False

        Try

            ' Add a new Polycom item.
            Sql = "INSERT INTO POLYCOM ([MacNum], [PolyEnabled], [PolyMCast], [PolyPort]) " _
                & "VALUES (?,?,?,?)"

            ' Condition the SQL command.
            Using cmd As DbCommand = GetDbCommand(Sql)

                ' The statement uses positional ? markers, so the parameters bind in the order
                ' they are added. That order must stay MacNum, PolyEnabled, PolyMCast, PolyPort to
                ' match the column list.
                cmd.Parameters.Clear()
                cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                cmd.Parameters.Add(GetDbParameter("@PolyEnabled", Rec.PolyEnabled))
                cmd.Parameters.Add(GetDbParameter("@PolyMCast", Rec.PolyMCast))
                cmd.Parameters.Add(GetDbParameter("@PolyPort", Rec.PolyPort))

                ' Perform the command.
                RecsEffected = PerformCommand(cmd)

                ' See if record was added.
                If (RecsEffected = 1) Then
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
    ''' Add or edit a POLYCOM record in the specified database.
    ''' </summary>
    ''' <param name="Rec">The record to add or update.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks>If the record already exists, it will be updated instead of added.</remarks>
    Public Function Polycom_AddEdit(ByVal Rec As dbPolycom) As Boolean
        Dim NewItem As DataRow
        Dim MakeNewItem As Boolean
        Dim Sql As String
        Dim Success As Boolean = True

        Try

            ' Condition the input parameters.
            If Len(Rec.MacNum) = 0 Then
                ' Len of Nothing is 0, so a missing or empty MacNum fails before any database
                ' access. Because Success starts True, every other path that completes without an
                ' exception returns True.
                Success = False
            Else
                Sql = "SELECT * FROM POLYCOM WHERE (MacNum='" & FixString(Rec.MacNum) & "')"

                Using Table As New DataTable("POLYCOM")
                    Using da As DbDataAdapter = GetDbDataAdapter(Sql)
                        ' FillSchema brings in the key information that the command builder needs
                        ' to generate an UPDATE for an existing row.
                        da.FillSchema(Table, SchemaType.Source)
                        da.Fill(Table)

                        ' Determine whether it is a new record or updated record.
                        If (Table.Rows.Count = 0) Then
                            ' MakeNewItem is False unless set here, and it later decides between
                            ' the insert and update commands.
                            MakeNewItem = True
                            NewItem = Table.NewRow()
                            NewItem("MacNum") = Rec.MacNum
                        Else
                            ' The fetched row is edited in place, so the adapter treats it as
                            ' Modified and sends an update rather than an insert.
                            NewItem = Table.Rows(0)
                        End If

                        ' Add (or update) the different fields.
                        NewItem("PolyEnabled") = Rec.PolyEnabled
                        NewItem("PolyMCast") = Rec.PolyMCast
                        NewItem("PolyPort") = Rec.PolyPort

                        ' Submit the table update.
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                            If (MakeNewItem = True) Then
                                ' The new row joins the table only here, after all its fields are
                                ' set, so the adapter submits it as a single Added row.
                                Table.Rows.Add(NewItem)
                                da.InsertCommand = cb.GetInsertCommand
                            Else
                                da.UpdateCommand = cb.GetUpdateCommand
                            End If
                            PerformUpdate(da, Table)
                        End Using

                    End Using
                End Using
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Any exception during the select or the update turns the result into False, even
            ' though Success started as True.
            Return False
        End Try

    End Function

    Public Function Polycom_Delete(ByVal MacNum As String, _
                                   ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            Dim Sql As String
            Dim Cntr As Integer

            ' Removes the POLYCOM settings of the box. RecsChanged reports whether a row was
            ' there.
            Sql = "DELETE FROM POLYCOM WHERE (MacNum='" & FixString(MacNum) & "')"
            Cntr = PerformCommand(Sql)
            If (Cntr > 0) Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function Polycom_Exists(ByVal MacNum As String) As Boolean
        Dim Sql As String
        Dim Success As Boolean = False

        Try
            ' Just see if the MAC address exists.
            Sql = "SELECT COUNT(*) FROM POLYCOM WHERE (MacNum='" & FixString(MacNum) & "')"
            If (ExecuteIntQuery(Sql) > 0) Then
                Success = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        ' The return sits outside the Try block, so a query error leaves Success False and reads
        ' as not existing.
        Return Success

    End Function

    Public Function Polycom_GetItem(ByVal MacNum As String, _
                                    ByRef Rec As dbPolycom) As Boolean
        Dim Sql As String
        Dim DataRow As DataRow
        Dim Success As Boolean = False

        Try
            Sql = "SELECT * FROM POLYCOM WHERE (MacNum='" & FixString(MacNum) & "')"
            Using Table As DataTable = FillDataTable("POLYCOM", Sql)
                If (Table.Rows.Count > 0) Then
                    DataRow = Table.Rows(0)
                    Rec = New dbPolycom
                    Rec.MacNum = CStr(DataRow("MacNum"))
                    Rec.PolyEnabled = CBool(DataRow("PolyEnabled"))
                    Rec.PolyMCast = CStr(DataRow("PolyMCast"))
                    Rec.PolyPort = CInt(DataRow("PolyPort"))
                    Success = True
                End If
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function Polycom_IsEnabled(ByVal MacNum As String) As Boolean
        Dim Sql As String
        Dim Success As Boolean = False

        Try
            ' Just see if the MAC address exists.
            Sql = "SELECT PolyEnabled FROM POLYCOM WHERE MacNum='" & FixString(MacNum) & "'"
            ' A query error leaves Success False, so a failed lookup and a disabled or absent box
            ' both report False.
            Success = ExecuteBoolQuery(Sql)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success

    End Function

    Public Function Polycom_MulticastAddrInUse(ByVal MulticastAddr As String) As Boolean
        Dim Sql As String
        Dim Success As Boolean = False

        Try

            ' Condition the input parameters.
            If (Len(MulticastAddr) > 0) Then
                ' Reached only for a non-empty address, because Len of Nothing is 0. The count
                ' covers every box, including the one that may be editing its own address, so a
                ' box already holding this address also gets True.
                Sql = "SELECT COUNT(*) FROM POLYCOM WHERE (PolyMCast='" & FixString(MulticastAddr) & "')"
                If (ExecuteIntQuery(Sql) > 0) Then
                    Success = True
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function Polycom_MulticastPortInUse(ByVal MulticastPort As Integer) As Boolean
        Dim Sql As String
        Dim Success As Boolean = False

        Try
            ' Condition the input parameters.
            If (MulticastPort > 0) Then
                ' A port of zero or below skips the query and reports not in use. Any positive
                ' port is counted across all boxes, the caller's own row included.
                Sql = "SELECT COUNT(*) FROM POLYCOM WHERE (PolyPort=" & MulticastPort & ")"
                If (ExecuteIntQuery(Sql) > 0) Then
                    Success = True
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try

    End Function

    Public Function Polycom_SetAddrPort(ByVal MacNum As String, _
                                        ByVal Addr As String, _
                                        ByVal Port As Integer, _
                                        ByRef RecsChanged As Boolean) As Boolean
        Dim Sql As String, AddrFixed As String

        Try
            RecsChanged = False

            ' Condition the input parameters.
            AddrFixed = FixString(Addr)
            ' The extra WHERE condition skips a row that already holds both values, so RecsChanged
            ' is True only when something really changed. For example, if the row already has port
            ' 5001 and the same address, a call with 5001 matches no row and leaves RecsChanged
            ' False, while a call with 5002 updates the row and sets RecsChanged True.
            Sql = "UPDATE POLYCOM SET " _
                & "PolyMCast='" & AddrFixed & "', " _
                & "PolyPort=" & Port & " " _
                & "WHERE (MacNum='" & FixString(MacNum) & "') AND ((PolyMCast <> '" & AddrFixed & "') OR (PolyPort <> " & Port & "))"
            If (PerformCommand(Sql) > 0) Then
                RecsChanged = True
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function Polycom_SetEnabled(ByVal MacNum As String, _
                                       ByVal IsEnabled As Boolean) As Boolean

        Try
            Dim Sql As String
            Dim Cntr As Integer
            Dim Success As Boolean = False

            ' Condition the input parameters.
            Sql = "UPDATE POLYCOM SET " _
                & "PolyEnabled=" & FixBool(IsEnabled) & " " _
                  & "WHERE (MacNum='" & FixString(MacNum) & "')"
            ' Here a MacNum with no POLYCOM row gives 0 affected rows and returns False. The
            ' delete methods return True in that case and report the difference through
            ' RecsChanged.
            Cntr = PerformCommand(Sql)
            If (Cntr > 0) Then
                Success = True
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

End Class
