' Data-access routines on the shared BaseAccess class for two tables: RELAYSUPERVISE, which holds
' supervised IP addresses per device and relay, and ROUTERINPUTS, which holds a device's router
' inputs keyed by MacNum and InputID. The relay routines load rows into DataTables through
' GetDbDataAdapter, edit them in memory, and write them back through PerformUpdate using commands
' generated by DbCommandBuilder. The router-input routines mostly build SQL text and run it
' through PerformCommand, ExecuteIntQuery or FillDataTable. The migration routine moves relay
' supervision addresses into DEVSUPERITEMS and then switches the device's supervision properties
' to filtering. Every routine here catches exceptions from its body, writes them to Trace, and
' reports failure through its return value.
Imports System.Data.Common

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Moves RELAYSUPERVISE addresses for one device (or one relay of it) into the device's
    ''' DEVSUPERITEMS list, deletes the moved relay rows, and, when anything was added, sets the
    ''' device's supervision mode, enabled flag and possibly fail threshold. Returns False on any
    ''' failed step or exception. RecsChanged reports whether any stored data was altered, even when
    ''' the overall result is False.
    ''' </summary>
    Public Function RelaySupervise_Migrate(ByVal MacNum As String, ByVal DevType As Integer, ByVal VersObj As Version, ByVal RelayNum As Integer, ByVal RequireBlank As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim SQL As String
        Dim IPAddr As String
        Dim Result As Boolean
        Dim NumItems As Integer
        Dim RecsOK As Boolean
        Dim RecsDeleted As Boolean
        Dim RecsAdded As Boolean
        Dim CanSplit As Boolean
        Dim FailThresh As Integer
        Dim Values(1) As Object
        Dim SourceRow As DataRow
        Dim NewRow As DataRow

        Try
            Result = True
            RecsChanged = False
            ' A blank or whitespace MAC number skips all work and returns True with RecsChanged
            ' False.
            If Not String.IsNullOrWhiteSpace(MacNum) Then
                SQL = "SELECT * FROM RELAYSUPERVISE WHERE (MacNum='" & FixString(MacNum) & "') "
                ' A negative RelayNum leaves out the relay filter, so every relay row for the
                ' device is migrated.
                If RelayNum >= 0 Then
                    SQL &= "AND (RelayNum=" & RelayNum & ") "
                End If
                SQL &= "ORDER BY RelayNum, IPAddr"

                Using RelayTable As New DataTable("RELAYSUPERVISE")
                    Using RelayAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                        ' FillSchema with SchemaType.Source loads the primary key. The command
                        ' builder needs that key later to generate the DeleteCommand for these
                        ' rows.
                        RelayAdapter.FillSchema(RelayTable, SchemaType.Source)
                        RelayAdapter.Fill(RelayTable)
                        If RelayTable.Rows.Count > 0 Then
                            ' Count the device's existing supervision items. With none, migration
                            ' can go ahead directly.
                            NumItems = DevSuperItems_GetNumItems(MacNum)
                            If NumItems = 0 Then
                                CanSplit = True
                            Else
                                ' When items already exist and RequireBlank is True, CanSplit
                                ' stays False: nothing is migrated, and the method returns True
                                ' without changes. Otherwise the Monitoring-type items are deleted
                                ' first, and migration continues only if that delete succeeds.
                                If Not RequireBlank Then
                                    If Not DevSuperItems_DeleteType(MacNum, DevSuperModes.Monitoring, RecsOK) Then
                                        Result = False
                                    Else
                                        CanSplit = True
                                        If RecsOK Then
                                            RecsChanged = True
                                        End If
                                    End If
                                End If
                            End If

                            If CanSplit And Result Then
                                SQL = "SELECT * FROM DEVSUPERITEMS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY ItemText"

                                Using ListTable As New DataTable("DEVSUPERITEMS")
                                    Using ListAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                                        ListAdapter.FillSchema(ListTable, SchemaType.Source)
                                        ListAdapter.Fill(ListTable)
                                        ' Recount after the possible delete. The 1000-item limit
                                        ' below applies to the whole list, so items that remain
                                        ' count toward it.
                                        NumItems = ListTable.Rows.Count
                                        ' Values is the key for Rows.Find. MacNum fills the first
                                        ' slot once, and each relay's IPAddr fills the second
                                        ' slot. This relies on the primary key of DEVSUPERITEMS
                                        ' loaded by FillSchema being exactly these two columns in
                                        ' this order.
                                        Values(0) = MacNum

                                        For Each SourceRow In RelayTable.Rows
                                            ' At the limit the loop stops. Relay rows not yet
                                            ' visited are neither copied nor deleted, so they stay
                                            ' in RELAYSUPERVISE. Example: with 998 items and five
                                            ' relay rows holding new addresses, two are moved and
                                            ' three remain.
                                            If NumItems >= 1000 Then Exit For

                                            ' CStr on a DBNull IPAddr throws. That ends the whole
                                            ' migration in the Catch block with Result False,
                                            ' before any updates are written.
                                            IPAddr = CStr(SourceRow("IPAddr"))
                                            If Not String.IsNullOrWhiteSpace(IPAddr) Then
                                                Values(1) = IPAddr
                                                ' An address already in the list, or one already
                                                ' added earlier in this loop for another relay, is
                                                ' not added again. Its relay row is still deleted.
                                                NewRow = ListTable.Rows.Find(Values)
                                                If NewRow Is Nothing Then
                                                    NewRow = ListTable.NewRow
                                                    NewRow("MacNum") = MacNum
                                                    NewRow("ItemText") = IPAddr
                                                    NewRow("ItemType") = 0
                                                    ListTable.Rows.Add(NewRow)
                                                    NumItems += 1
                                                    RecsAdded = True
                                                End If
                                            End If

                                            ' Every visited relay row is marked for deletion,
                                            ' including rows with a blank address that added
                                            ' nothing.
                                            SourceRow.Delete()
                                            RecsDeleted = True
                                        Next

                                        ' Inserts are written before the relay deletes. If the
                                        ' insert update throws, the Catch block is reached before
                                        ' the deletes run, so the source rows survive.
                                        If RecsAdded Then
                                            Using InsertCmd As DbCommandBuilder = GetDbCommandBuilder(ListAdapter)
                                                ListAdapter.InsertCommand = InsertCmd.GetInsertCommand
                                                PerformUpdate(ListAdapter, ListTable)
                                                RecsChanged = True
                                            End Using
                                        End If
                                    End Using
                                End Using

                                ' Deleted rows are flagged in memory only. This update sends them
                                ' to RELAYSUPERVISE using the builder's DeleteCommand.
                                If RecsDeleted Then
                                    Using ListCmd As DbCommandBuilder = GetDbCommandBuilder(RelayAdapter)
                                        RelayAdapter.DeleteCommand = ListCmd.GetDeleteCommand
                                        PerformUpdate(RelayAdapter, RelayTable)
                                        RecsChanged = True
                                    End Using
                                End If

                                ' The supervision properties change only when at least one new
                                ' item was inserted. Deleting duplicate or blank relay rows alone
                                ' leaves the mode and enabled flag untouched.
                                If RecsAdded Then
                                    If Not DevSuperProps_SetMode(MacNum, DevSuperModes.Filtering, RecsOK) Then
                                        Result = False
                                    ElseIf RecsOK Then
                                        RecsChanged = True
                                    End If

                                    If Not DevSuperProps_SetEnabled(MacNum, True, RecsOK) Then
                                        Result = False
                                    ElseIf RecsOK Then
                                        RecsChanged = True
                                    End If

                                    ' The threshold is copied only when earlier steps succeeded
                                    ' and this device type and version support relay fail
                                    ' thresholds.
                                    If Result AndAlso DEVINFO(DevType).RelayFailThreshold.HasFeature(VersObj) Then
                                        FailThresh = Relays_GetFailThreshold(MacNum, RelayNum)
                                        ' A threshold of zero or less is not copied. A positive
                                        ' value is clamped to the range 2 to 10: for example, 1
                                        ' becomes 2, 15 becomes 10, and 6 stays 6.
                                        If FailThresh > 0 Then
                                            If FailThresh < 2 Then
                                                FailThresh = 2
                                            ElseIf FailThresh > 10 Then
                                                FailThresh = 10
                                            End If

                                            If Not DevSuperProps_SetFailThreshold(MacNum, FailThresh, True, RecsOK) Then
                                                Result = False
                                            ElseIf RecsOK Then
                                                RecsChanged = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End Using
                End Using
            End If

        Catch ex As Exception
            ' Any exception marks the migration failed. Changes already written and RecsChanged
            ' stay as they were.
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result
    End Function


    ''' <summary>
    ''' Replaces OldIP with NewIP in all RELAYSUPERVISE rows, or removes those rows when NewIP is
    ''' not a defined address. It then flags the affected devices as needing an update. AnyChanged
    ''' is True once the table update has run. The result is True only when there was nothing to do
    ''' or the device flagging succeeded.
    ''' </summary>
    Public Function RelaySupervise_Modify(ByVal NewIP As String, ByVal OldIP As String, ByRef AnyChanged As Boolean) As Boolean
        Dim RowCount As Integer
        Dim RowNum As Integer
        Dim SQL As String
        Dim FoundRows() As DataRow
        Dim MacNum As String
        Dim Result As Boolean
        Dim NewExists As Boolean

        Try
            Result = False
            AnyChanged = False
            ' An undefined old address, or no change of address, counts as success with nothing
            ' changed.
            If Not IsDefinedAddress(OldIP) Or OldIP = NewIP Then
                Result = True
            Else
                Dim MacList As New List(Of String) ' Mac numbers that will need updates.

                '************************************************************************************
                SQL = "SELECT * FROM RELAYSUPERVISE WHERE (IPAddr='" & FixString(OldIP) & "') ORDER BY MacNum, RelayNum"

                ' First get all current/old records.
                Using SupvTable As New DataTable("RELAYSUPEROLD")
                    Using SupvAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                        SupvAdapter.FillSchema(SupvTable, SchemaType.Source)
                        SupvAdapter.Fill(SupvTable)

                        ' No rows use the old address, so there is nothing to update and no device
                        ' to flag.
                        RowCount = SupvTable.Rows.Count
                        If RowCount = 0 Then
                            Result = True
                        Else
                            ' Then get all that may already have the new IP.
                            Using NewTable As New DataTable("RELAYSUPERNEW")
                                ' NewExists stays False for an undefined new address. The loop
                                ' below then deletes every old row instead of renaming it.
                                If IsDefinedAddress(NewIP) Then
                                    NewExists = True
                                    SQL = "SELECT * FROM RELAYSUPERVISE WHERE (IPAddr='" & FixString(NewIP) & "') ORDER BY MacNum, RelayNum"

                                    Using NewAdapter As DbDataAdapter = GetDbDataAdapter(SQL)
                                        NewAdapter.FillSchema(NewTable, SchemaType.Source)
                                        NewAdapter.Fill(NewTable)
                                    End Using
                                End If

                                ' Now process the table of old records.
                                For RowNum = RowCount - 1 To 0 Step -1
                                    ' Deleting a fetched row only marks it as Deleted, so indices
                                    ' stay valid as the loop walks backward.
                                    With SupvTable.Rows(RowNum)
                                        MacNum = CStr(.Item("MacNum"))

                                        ' If the new IP isn't valid, we won't
                                        ' be replacing old records with new ones.
                                        If Not NewExists Then
                                            .Delete()
                                        Else
                                            SQL = "MacNum='" & FixString(MacNum) & "'"
                                            ' The match is by device only, not by relay. Example:
                                            ' if device X has relay 1 on the old address and relay
                                            ' 2 already on the new one, relay 1's row is deleted
                                            ' rather than renamed. NewTable is not changed in this
                                            ' loop, so two old rows for the same device with no
                                            ' new row are both renamed.
                                            FoundRows = NewTable.Select(SQL)

                                            ' If there is already a new record for this stream, we don't
                                            ' need the old record -- we can eat it.
                                            ' If there is no new record for this stream, we'll use the old one.
                                            If FoundRows.Length > 0 Then
                                                .Delete()
                                            Else
                                                .Item("IPAddr") = NewIP
                                            End If
                                        End If

                                        ' Each device is listed once, whether its row was deleted
                                        ' or renamed.
                                        If Not MacList.Contains(MacNum) Then
                                            MacList.Add(MacNum)
                                        End If
                                    End With
                                Next
                            End Using

                            If MacList.Count = 0 Then
                                Result = True
                            Else
                                ' One update sends both the deletions and the IPAddr edits, using
                                ' builder commands based on the primary key loaded by FillSchema.
                                Using SysCmd As DbCommandBuilder = GetDbCommandBuilder(SupvAdapter)
                                    SupvAdapter.DeleteCommand = SysCmd.GetDeleteCommand
                                    SupvAdapter.UpdateCommand = SysCmd.GetUpdateCommand
                                    PerformUpdate(SupvAdapter, SupvTable)
                                    AnyChanged = True
                                End Using

                                ' The table changes are already written at this point. If flagging
                                ' the devices fails, the method still returns False, while
                                ' AnyChanged stays True.
                                If Boxes_SetUpdateRequired(True, MacList) Then Result = True
                            End If
                        End If
                    End Using
                End Using
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Inserts one router input with a literal SQL INSERT, with text values passed through
    ''' FixString and MCast through FixBool. Success requires PerformCommand to report exactly one
    ''' affected row.
    ''' </summary>
    Public Function RouterInputs_Add(ByVal InputRec As dbRouterInput) As Boolean
        Dim SQL As String
        Dim Result As Boolean

        Try
            Result = False
            SQL = "INSERT INTO ROUTERINPUTS (" &
                                         "[MacNum], " &
                                         "[InputID], " &
                                         "[MCast], " &
                                         "[Addr], " &
                                         "[Port], " &
                                         "[WhiteList], " &
                                         "[OutputList], " &
                                         "[MCastTTL]) " &
                                         "VALUES ('" &
                                         FixString(InputRec.MacNum) & "', " &
                                         InputRec.InputID & ", " &
                                         FixBool(InputRec.MCast) & ", '" &
                                         FixString(InputRec.Addr) & "', " &
                                         InputRec.Port & ", " &
                                         InputRec.WhiteList & ", " &
                                         InputRec.OutputList & ", " &
                                         InputRec.MCastTTL & ")"

            If PerformCommand(SQL) = 1 Then Result = True
            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Inserts several router inputs in one adapter update. A Nothing or empty list counts as
    ''' success without touching the database.
    ''' </summary>
    Public Function RouterInputs_Add(ByVal InputRecs As List(Of dbRouterInput)) As Boolean
        Dim SQL As String
        Dim Result As Boolean
        Dim DataRec As DataRow
        Dim InputRec As dbRouterInput

        Try
            If InputRecs Is Nothing Then
                Result = True
            ElseIf InputRecs.Count = 0 Then
                Result = True
            Else
                ' The condition 1=2 returns no rows. The query serves only to give FillSchema the
                ' column layout, and to give the command builder a source for the InsertCommand.
                SQL = "SELECT * FROM ROUTERINPUTS WHERE 1=2"
                Using DataTable As New DataTable("ROUTERINPUTS")
                    Using Adapter As DbDataAdapter = GetDbDataAdapter(SQL)
                        Adapter.FillSchema(DataTable, SchemaType.Source)
                        Adapter.Fill(DataTable)

                        ' Add the records.
                        For Each InputRec In InputRecs
                            ' Each record becomes a new Added row. PerformUpdate then sends all of
                            ' them through the single generated InsertCommand.
                            DataRec = DataTable.NewRow
                            DataRec("MacNum") = InputRec.MacNum
                            DataRec("InputID") = InputRec.InputID
                            DataRec("MCast") = InputRec.MCast
                            DataRec("Addr") = InputRec.Addr
                            DataRec("Port") = InputRec.Port
                            DataRec("WhiteList") = InputRec.WhiteList
                            DataRec("OutputList") = InputRec.OutputList
                            DataRec("MCastTTL") = InputRec.MCastTTL

                            DataTable.Rows.Add(DataRec)
                        Next

                        Using CmdBuilder As DbCommandBuilder = GetDbCommandBuilder(Adapter)
                            Adapter.InsertCommand = CmdBuilder.GetInsertCommand
                            PerformUpdate(Adapter, DataTable)
                            ' Success is set only after PerformUpdate returns without throwing.
                            ' How many rows were actually written is not checked.
                            Result = True
                        End Using
                    End Using
                End Using
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Deletes one input of a device. The result is True even when no row matched, and False only
    ''' on an exception.
    ''' </summary>
    Public Function RouterInputs_Delete(ByVal MacNum As String, ByVal InputID As Integer) As Boolean
        Dim SQL As String

        Try
            SQL = "DELETE FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "') AND " &
            "(InputID=" & InputID & ")"

            PerformCommand(SQL)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every router input of a device. A device with no inputs still gives True.
    ''' </summary>
    Public Function RouterInputs_DeleteAll(ByVal MacNum As String) As Boolean
        Dim SQL As String

        Try
            SQL = "DELETE FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "')"

            PerformCommand(SQL)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the device's inputs whose MCast flag matches MCastSource, using the condition
    ''' built by BoolCond.
    ''' </summary>
    Public Function RouterInputs_DeleteAll(ByVal MacNum As String, ByVal MCastSource As Boolean) As Boolean
        Dim SQL As String

        Try
            SQL = "DELETE FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "') AND " &
            BoolCond("MCast", MCastSource)
            PerformCommand(SQL)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects the distinct OutputList numbers, in ascending order, used by the device's inputs
    ''' other than ExcludeInputID. A caller can then tell which lists stay in use if that input
    ''' changes. An ID that matches no input excludes nothing.
    ''' </summary>
    Public Function RouterInputs_GetActiveLists(ByVal MacNum As String, ByVal ExcludeInputID As Integer, ByRef ActiveLists As List(Of Integer)) As Boolean
        Dim SQL As String
        Dim Result As Boolean
        Dim Value As Integer

        Try
            Result = True
            ' The list is created before the query runs. On an exception it keeps any values added
            ' so far and the result is False.
            ActiveLists = New List(Of Integer)

            SQL = "SELECT DISTINCT OutputList FROM ROUTERINPUTS WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "(InputID <> " & ExcludeInputID & ") " &
                      "ORDER BY OutputList"

            Using DataTable As DataTable = FillDataTable("ROUTERINPUTS", SQL)
                With DataTable
                    For Each Rec As DataRow In .Rows
                        ' CInt on a DBNull OutputList throws, which turns the whole call into a
                        ' failure.
                        Value = CInt(Rec("OutputList"))
                        ActiveLists.Add(Value)
                    Next
                End With
            End Using

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads all inputs of a device in InputID order into a fresh list. A device with no inputs
    ''' gives True and an empty list.
    ''' </summary>
    Public Function RouterInputs_GetAll(ByVal MacNum As String, ByRef InputRecs As List(Of dbRouterInput)) As Boolean
        Dim SQL As String
        Dim Result As Boolean
        Dim InputRec As dbRouterInput

        Try
            Result = True
            InputRecs = New List(Of dbRouterInput)
            SQL = "SELECT * FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "') ORDER BY " &
            "InputID"

            Using DataTable As DataTable = FillDataTable("ROUTERINPUTS", SQL)
                With DataTable
                    For Each Rec As DataRow In .Rows
                        InputRec = New dbRouterInput
                        InputRec.MacNum = CStr(Rec("MacNum"))
                        InputRec.InputID = CInt(Rec("InputID"))
                        InputRec.MCast = CBool(Rec("MCast"))
                        InputRec.Addr = CStr(Rec("Addr"))
                        InputRec.Port = CInt(Rec("Port"))
                        InputRec.WhiteList = CInt(Rec("WhiteList"))
                        InputRec.OutputList = CInt(Rec("OutputList"))
                        InputRec.MCastTTL = CInt(Rec("MCastTTL"))
                        InputRecs.Add(InputRec)
                    Next
                End With
            End Using

            Return Result

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' On failure the Finally block empties the list. Callers therefore never see a partly
            ' filled result alongside False.
            If Not Result Then
                InputRecs.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same as reading all inputs of a device, limited to inputs with the given Port. A failure
    ''' clears the list in the same way.
    ''' </summary>
    Public Function RouterInputs_GetAllForPort(ByVal MacNum As String, ByVal Port As Integer, ByRef InputRecs As List(Of dbRouterInput)) As Boolean
        Dim SQL As String
        Dim Result As Boolean
        Dim InputRec As dbRouterInput

        Try
            Result = True
            InputRecs = New List(Of dbRouterInput)
            SQL = "SELECT * FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "') AND " &
            "(Port=" & Port & ") ORDER BY " &
            "InputID"

            Using DataTable As DataTable = FillDataTable("ROUTERINPUTS", SQL)
                With DataTable
                    For Each Rec As DataRow In .Rows
                        InputRec = New dbRouterInput
                        InputRec.MacNum = CStr(Rec("MacNum"))
                        InputRec.InputID = CInt(Rec("InputID"))
                        InputRec.MCast = CBool(Rec("MCast"))
                        InputRec.Addr = CStr(Rec("Addr"))
                        InputRec.Port = CInt(Rec("Port"))
                        InputRec.WhiteList = CInt(Rec("WhiteList"))
                        InputRec.OutputList = CInt(Rec("OutputList"))
                        InputRec.MCastTTL = CInt(Rec("MCastTTL"))
                        InputRecs.Add(InputRec)
                    Next
                End With
            End Using

            Return Result

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            If Not Result Then
                InputRecs.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Counts the device's inputs. A failure returns 0, the same value as a device without inputs.
    ''' </summary>
    Public Function RouterInputs_GetCount(ByVal MacNum As String) As Integer
        Dim SQL As String
        Dim NumRecs As Integer

        Try
            NumRecs = 0
            SQL = "SELECT COUNT(*) FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "')"

            NumRecs = ExecuteIntQuery(SQL)
            Return NumRecs

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRecs
        End Try
    End Function

    ''' <summary>
    ''' Counts only the device's inputs whose MCast flag matches MCastSource. A failure returns 0.
    ''' </summary>
    Public Function RouterInputs_GetCount(ByVal MacNum As String, ByVal MCastSource As Boolean) As Integer
        Dim SQL As String
        Dim NumRecs As Integer

        Try
            NumRecs = 0
            SQL = "SELECT COUNT(*) FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "') AND " &
            BoolCond("MCast", MCastSource)

            NumRecs = ExecuteIntQuery(SQL)
            Return NumRecs

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRecs
        End Try
    End Function

    ''' <summary>
    ''' Loads the input with the given MacNum and InputID into InputRec. Only the first matching row
    ''' is used. With no match, InputRec is left as the caller passed it and the result is False.
    ''' </summary>
    Public Function RouterInputs_GetItem(ByVal MacNum As String, ByVal InputID As Integer, ByRef InputRec As dbRouterInput) As Boolean
        Dim SQL As String
        Dim Rec As DataRow
        Dim Result As Boolean

        Try
            Result = False
            SQL = "SELECT * FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "') AND " &
            "(InputID=" & InputID & ")"

            Using DataTable As DataTable = FillDataTable("ROUTERINPUTS", SQL)
                With DataTable
                    If .Rows.Count > 0 Then
                        Rec = .Rows(0)
                        InputRec = New dbRouterInput
                        InputRec.MacNum = CStr(Rec("MacNum"))
                        InputRec.InputID = CInt(Rec("InputID"))
                        InputRec.MCast = CBool(Rec("MCast"))
                        InputRec.Addr = CStr(Rec("Addr"))
                        InputRec.Port = CInt(Rec("Port"))
                        InputRec.WhiteList = CInt(Rec("WhiteList"))
                        InputRec.OutputList = CInt(Rec("OutputList"))
                        InputRec.MCastTTL = CInt(Rec("MCastTTL"))
                        Result = True
                    End If
                End With
            End Using

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the lowest free InputID for a device, from 1 to 500. A result of 0 means no ID could
    ''' be found or the query failed.
    ''' </summary>
    Public Function RouterInputs_GetNextID(ByVal MacNum As String) As Integer
        Dim SQL As String
        Dim Result As Integer
        Dim NextID As Integer
        Dim MacNumFix As String

        Try
            Result = 0
            MacNumFix = FixString(MacNum)

            SQL = "SELECT COUNT(*) FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & MacNumFix & "') AND " &
            "(InputID=" & 1 & ")"
            ' ID 1 is checked separately, because the gap query below only finds IDs that come
            ' after an existing one.
            If ExecuteIntQuery(SQL) = 0 Then
                Result = 1
            Else
                ' Find the lowest unused ID. (Returns zero if no ID is available.)
                SQL = "SELECT A.InputID FROM ROUTERINPUTS AS A WHERE (A.MacNum='" & MacNumFix & "') AND " &
                      "(NOT EXISTS (SELECT B.InputID FROM ROUTERINPUTS " &
                      "AS B WHERE (B.MacNum='" & MacNumFix & "') AND " &
                      "(B.InputID=(A.InputID + 1)))) ORDER BY A.InputID"

                NextID = ExecuteIntQuery(SQL)
                ' Only a found ID from 1 to 499 gives a next ID. Example: if 1 to 500 are all
                ' taken, the first value is 500, and the result stays 0.
                If NextID >= 1 And NextID < 500 Then
                    Result = NextID + 1
                End If
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Collects the distinct OutputList numbers, in ascending order, used by the device's inputs
    ''' whose MCast flag matches MCastSource. On an exception the result is False, and the list
    ''' keeps any values added before it.
    ''' </summary>
    Public Function RouterInputs_GetUsedLists(ByVal MacNum As String, ByVal MCastSource As Boolean, ByRef UsedLists As List(Of Integer)) As Boolean
        Dim SQL As String
        Dim Result As Boolean
        Dim Value As Integer

        Try
            Result = True
            UsedLists = New List(Of Integer)
            SQL = "SELECT DISTINCT OutputList FROM ROUTERINPUTS WHERE (" &
                           "MacNum='" & FixString(MacNum) & "') AND " &
                           BoolCond("MCast", MCastSource) & " " &
                           "ORDER BY OutputList"

            Using DataTable As DataTable = FillDataTable("ROUTERINPUTS", SQL)
                With DataTable
                    For Each Rec As DataRow In .Rows
                        Value = CInt(Rec("OutputList"))
                        UsedLists.Add(Value)
                    Next
                End With
            End Using

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any input of the device uses the given output list, without excluding any
    ''' InputID. A query failure returns False, the same as an unused list.
    ''' </summary>
    Public Function RouterInputs_OutputListUsed(ByVal MacNum As String, ByVal OutputList As Integer) As Boolean
        Dim SQL As String
        Dim RecCount As Integer
        Dim Result As Boolean

        Try
            Result = False
            SQL = "SELECT COUNT(*) FROM ROUTERINPUTS WHERE " &
            "(MacNum='" & FixString(MacNum) & "') AND " &
            "(OutputList=" & OutputList & ")"

            RecCount = ExecuteIntQuery(SQL)
            If RecCount > 0 Then Result = True
            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function
End Class
