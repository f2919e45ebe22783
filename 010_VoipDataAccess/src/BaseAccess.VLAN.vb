' Stores and reads per-device settings for virtual relays, VLAN options, VM item links and phone
' options, with every row keyed by a MacNum string. Reads run a query through FillDataTable and
' copy each DataRow into a dbVirtRelay, dbVLAN or dbVMInfo object. Writes take one of two paths: a
' positional INSERT built with GetDbCommand and run by PerformCommand, or loading the matching
' rows into a DataTable, editing them and saving them through a command builder and PerformUpdate.
' The narrow update and delete methods report through a ByRef RecsChanged flag whether any row was
' actually affected. Each public method catches its own exceptions, writes them to Trace and
' returns a failing Boolean, so callers must check the return value instead of expecting a throw.
Imports System.Data.Common
Imports System.Data.SQLite
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "VirtRelays Methods"

    ' Add/Edit record in database:
    ' VirtRelays:
    Public Function VirtRelays_AddEdit(ByVal MacNum As String, ByVal Recs As List(Of dbVirtRelay)) As Boolean
        ' Add-or-update for a device's virtual relays: loads every existing row for MacNum, then
        ' for each record either edits the matching row or creates a new one, and saves all of
        ' them in one PerformUpdate call.
        Try
            Dim Result As Boolean = True
            ' A blank MacNum or an empty or Nothing list skips all database work, and the method
            ' still returns True.
            If ((Not String.IsNullOrWhiteSpace(MacNum)) AndAlso (Recs Is Nothing) = False AndAlso (Recs.Count > 0)) Then
                Dim SelectCmd As String = "SELECT * FROM VIRTRELAYS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY RelayNum"
                Using Table As New DataTable("VIRTRELAYS")
                    Using Adapter As DbDataAdapter = GetDbDataAdapter(SelectCmd)
                        ' FillSchema brings in the primary key, which Rows.Find needs; without a
                        ' key on the table, Find throws and the whole call returns False.
                        Adapter.FillSchema(Table, SchemaType.Source)
                        Adapter.Fill(Table)

                        ' PKeys(1) declares two slots, filled in key order as MacNum then
                        ' RelayNum; the lookup relies on the table's key columns being in that
                        ' order. Slot 0 is set once and slot 1 is overwritten for each record.
                        Dim PKeys(1) As Object
                        PKeys(0) = MacNum

                        For Each Rec In Recs
                            ' Records whose MacNum differs from the argument are skipped silently
                            ' and do not cause a False result.
                            If (Rec.MacNum = MacNum) Then
                                Dim Add As Boolean = False
                                PKeys(1) = Rec.RelayNum
                                Dim RowObj As Object = Table.Rows.Find(PKeys)
                                Dim Row As DataRow
                                If (RowObj Is Nothing) Then
                                    Add = True
                                    Row = Table.NewRow
                                Else
                                    Row = CType(RowObj, DataRow)
                                End If
                                ' If any record fails to convert, the loop stops and the update
                                ' step below is skipped, so no rows from this call reach the
                                ' database, including earlier ones that converted cleanly. A new
                                ' row joins the table only after its values are set.
                                If (VirtRelays_SetRowValues(Row, Rec) = False) Then
                                    Result = False
                                    Exit For
                                End If
                                If Add Then
                                    Table.Rows.Add(Row)
                                End If
                            End If
                        Next Rec

                        ' Perform the update on the table:
                        If Result Then
                            ' Only insert and update commands are generated, so rows already
                            ' stored for MacNum but missing from Recs are kept;
                            ' VirtRelays_DeleteExtra is the method that trims rows above a count.
                            Using CmdBuilder As DbCommandBuilder = GetDbCommandBuilder(Adapter)
                                Adapter.InsertCommand = CmdBuilder.GetInsertCommand
                                Adapter.UpdateCommand = CmdBuilder.GetUpdateCommand
                                PerformUpdate(Adapter, Table)
                            End Using ' cmdbuilder
                        End If

                    End Using ' adapter
                End Using ' table
            End If ' len
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ' Delete records in database:
    ' VirtRelays:
    Public Function VirtRelays_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            ' RecsChanged is cleared before the command runs, so if an exception is thrown it
            ' stays False while the method returns False.
            RecsChanged = False
            Dim DeleteCmd As String = "DELETE FROM VIRTRELAYS WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Affected As Integer = PerformCommand(DeleteCmd)
            If (Affected > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ' VirtRelays: Delete extra items (greater or equal than specified relay number):
    Public Function VirtRelays_DeleteExtra(ByVal MacNum As String, ByVal NumRelays As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            ' Removes every relay row whose number is at or above the count. For example,
            ' NumRelays = 4 deletes RelayNum 4, 5 and up and keeps RelayNum 3 and below; NumRelays
            ' = 0 deletes every relay for the device.
            Dim DeleteCmd As String = "DELETE FROM VIRTRELAYS WHERE (MacNum='" & FixString(MacNum) & "') " _
                & "AND (RelayNum >= " & NumRelays & ")"
            Dim Affected As Integer = PerformCommand(DeleteCmd)
            If (Affected > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ' Get record(s) in database:
    ' VirtRelays:
    Public Function VirtRelays_GetAll(ByVal MacNum As String, ByRef Recs As Dictionary(Of Integer, dbVirtRelay)) As Boolean
        Try
            Dim Result As Boolean = True
            ' The dictionary is replaced before querying, so on any failure the caller receives an
            ' empty or partly filled dictionary rather than its old contents.
            Recs = New Dictionary(Of Integer, dbVirtRelay)
            Dim QueryCmd As String = "SELECT * FROM VIRTRELAYS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY RelayNum"
            Using Table As DataTable = FillDataTable("VIRTRELAYS", QueryCmd)
                For Each Row As DataRow In Table.Rows
                    ' Keys come straight from the RelayNum column. Two rows with the same number
                    ' would make Add throw, and the whole call would then return False.
                    Dim RelayNum As Integer = CInt(Row("RelayNum"))
                    Dim Rec As New dbVirtRelay
                    ' A row that fails to convert is left out and turns the result False, but the
                    ' loop goes on, so the caller still gets every row that did convert.
                    If (VirtRelays_GetRowValues(Row, Rec)) Then
                        Recs.Add(RelayNum, Rec)
                    Else
                        Result = False
                    End If
                Next Row
            End Using ' table
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Reads a single relay. When no row matches, Rec is left as the caller passed it and the
    ''' result is False. When the row exists but VirtRelays_GetRowValues fails, Rec is a new, partly
    ''' filled object and the result is still False.
    ''' </summary>
    Public Function VirtRelays_GetItem(ByVal MacNum As String, ByVal RelayNum As Integer, ByRef Rec As dbVirtRelay) As Boolean
        Dim Result As Boolean = False
        Try
            Dim QueryCmd As String = "SELECT * FROM VIRTRELAYS WHERE (MacNum='" & FixString(MacNum) & "') " _
                & "AND (RelayNum=" & RelayNum & ")"
            Using Table As DataTable = FillDataTable("VIRTRELAYS", QueryCmd)
                If (Table.Rows.Count > 0) Then
                    Dim Row As DataRow = Table.Rows(0)
                    Rec = New dbVirtRelay
                    If (VirtRelays_GetRowValues(Row, Rec)) Then
                        Result = True
                    End If
                End If
            End Using ' table
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Collects the relay numbers already stored for a device. If there are none, the result is an
    ''' empty set and True, which differs from a query failure.
    ''' </summary>
    Public Function VirtRelays_GetLoadedNums(ByVal MacNum As String, ByRef RelayNums As HashSet(Of Integer)) As Boolean
        Try
            RelayNums = New HashSet(Of Integer)
            Dim QueryCmd As String = "SELECT RelayNum FROM VIRTRELAYS WHERE (MacNum='" & FixString(MacNum) & "') " _
                & "ORDER BY RelayNum"
            Dim Num As Integer
            Using Table As DataTable = FillDataTable("VIRTRELAYS", QueryCmd)
                If (Table.Rows.Count > 0) Then
                    For Each Row As DataRow In Table.Rows
                        Num = CInt(Row("RelayNum"))
                        RelayNums.Add(Num)
                    Next Row
                End If
            End Using ' table
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

#End Region

#Region "VLAN Methods"

    ' Add records to database:
    Public Function VLAN_Add(ByVal Rec As dbVLAN) As Boolean
        ' The ? placeholders are filled by position, so the order of the Parameters.Add calls must
        ' match the column list. Success means exactly one row was inserted.
        Dim Result As Boolean = False
        Try
            Dim CmdText As String = "INSERT INTO VLAN " _
                & "([MacNum], [StaticID], [VlanDHCP], [VlanLLDP], [VlanAppType], [LLDPTimeout]) " _
                & "VALUES (?,?,?,?,?,?)"
            Using Cmd As DbCommand = GetDbCommand(CmdText)
                Cmd.Parameters.Clear()
                Cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                Cmd.Parameters.Add(GetDbParameter("@StaticID", Rec.StaticID))
                Cmd.Parameters.Add(GetDbParameter("@VlanDHCP", Rec.VlanDHCP))
                Cmd.Parameters.Add(GetDbParameter("@VlanLLDP", Rec.VlanLLDP))
                Cmd.Parameters.Add(GetDbParameter("@VlanAppType", Rec.VlanAppType))
                Cmd.Parameters.Add(GetDbParameter("@LLDPTimeout", Rec.LLDPTimeout))
                Dim Affected As Integer = PerformCommand(Cmd)
                If (Affected = 1) Then
                    Result = True
                End If
            End Using ' cmd
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ' Add/Edit record in database:
    Public Function VLAN_AddEdit(ByVal Rec As dbVLAN) As Boolean
        Try
            Dim Result As Boolean = True
            Dim NewRec As Boolean
            ' A record without a MacNum fails before any query runs, because MacNum is the only
            ' way to find or create the row.
            If (String.IsNullOrWhiteSpace(Rec.MacNum)) Then
                Result = False
            Else
                Dim SelectCmd As String = "SELECT * FROM VLAN WHERE (MacNum='" & FixString(Rec.MacNum) & "')"
                Using Table As New DataTable("VLAN")
                    Using Adapter As DbDataAdapter = GetDbDataAdapter(SelectCmd)
                        Adapter.FillSchema(Table, SchemaType.Source)
                        Adapter.Fill(Table)

                        Dim Row As DataRow
                        ' If no row exists, a new one is created and given its MacNum; otherwise
                        ' only the first row returned is edited, even if several share the MacNum.
                        If (Table.Rows.Count = 0) Then
                            NewRec = True
                            Row = Table.NewRow
                            Row("MacNum") = Rec.MacNum
                        Else
                            Row = Table.Rows(0)
                        End If
                        Row("StaticID") = Rec.StaticID
                        Row("VlanDHCP") = Rec.VlanDHCP
                        Row("VlanLLDP") = Rec.VlanLLDP
                        Row("VlanAppType") = Rec.VlanAppType
                        Row("LLDPTimeout") = Rec.LLDPTimeout

                        ' Perform the update on the table:
                        Using CmdBuilder As DbCommandBuilder = GetDbCommandBuilder(Adapter)
                            ' NewRec starts as False because it has no initializer. The new row is
                            ' added to the table only here, and only the command needed for that
                            ' case (insert or update) is assigned.
                            If NewRec Then
                                Table.Rows.Add(Row)
                                Adapter.InsertCommand = CmdBuilder.GetInsertCommand
                            Else
                                Adapter.UpdateCommand = CmdBuilder.GetUpdateCommand
                            End If
                            PerformUpdate(Adapter, Table)
                        End Using ' cmdbuilder

                    End Using ' adapter
                End Using ' table
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ' Delete records in database:
    Public Function VLAN_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim DeleteCmd As String = "DELETE FROM VLAN WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Affected As Integer = PerformCommand(DeleteCmd)
            If (Affected > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ' Check existence in database for:
    Public Function VLAN_Exists(ByVal MacNum As String) As Boolean
        ' Assigning to the function name sets the return value. An exception leaves it False, so a
        ' query failure looks the same as a missing record.
        VLAN_Exists = False
        Try
            Dim CountCmd As String = "SELECT COUNT(*) FROM VLAN WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Count As Integer = ExecuteIntQuery(CountCmd)
            If (Count > 0) Then
                VLAN_Exists = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ' Get records in database:
    Public Function VLAN_GetItem(ByVal MacNum As String, ByRef Rec As dbVLAN) As Boolean
        Dim Result As Boolean = False
        Try
            Dim QueryCmd As String = "SELECT * FROM VLAN WHERE (MacNum='" & FixString(MacNum) & "')"
            Using Table As DataTable = FillDataTable("VLAN", QueryCmd)
                If (Table.Rows.Count > 0) Then
                    Dim Row As DataRow = Table.Rows(0)
                    ' Rec is allocated only when a row exists. A DBNull in any column makes CInt,
                    ' CBool or CStr throw; the catch then returns False, and Rec may already hold
                    ' a partly filled object.
                    Rec = New dbVLAN
                    Rec.MacNum = CStr(Row("MacNum"))
                    Rec.StaticID = CInt(Row("StaticID"))
                    Rec.VlanDHCP = CBool(Row("VlanDHCP"))
                    Rec.VlanLLDP = CBool(Row("VlanLLDP"))
                    Rec.VlanAppType = CInt(Row("VlanAppType"))
                    Rec.LLDPTimeout = CInt(Row("LLDPTimeout"))
                    Result = True
                End If
            End Using ' table
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ' Reset LLDP fields to their defaults:
    Public Function VLAN_ResetLLDP(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            ' The defaults written back are app type 1 and a 60 timeout, with VlanLLDP off. The
            ' WHERE clause matches only rows that differ from these defaults in at least one
            ' field. A row already at False, 1 and 60 is not touched, so RecsChanged stays False
            ' and means that nothing really changed.
            Dim DefType As Integer = 1
            Dim DefTimeout As Integer = 60
            Dim UpdateCmd As String = "UPDATE VLAN SET " _
                & "VlanLLDP=" & FixBool(False) & ", " _
                & "VlanAppType=" & DefType & ", " _
                & "LLDPTimeout=" & DefTimeout & " " _
                & "WHERE (MacNum ='" & FixString(MacNum) & "') " _
                & "AND (" & BoolCond("VlanLLDP", True) & " " _
                & "OR (VlanAppType <> " & DefType & ") " _
                & "OR (LLDPTimeout <> " & DefTimeout & "))"
            Dim Affected As Integer = PerformCommand(UpdateCmd)
            If (Affected > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    Public Function VLAN_UpdateDHCP(ByVal MacNum As String, ByVal VLanDHCP As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            ' The condition tests for the opposite of the new value, so a row already holding it
            ' is not counted. For example, setting True on a row that is already True affects 0
            ' rows and leaves RecsChanged False.
            Dim UpdateCmd As String = "UPDATE VLAN SET " _
                & "VlanDHCP=" & FixBool(VLanDHCP) & " " _
                & "WHERE (MacNum='" & FixString(MacNum) & "') " _
                & "AND " & BoolCond("VlanDHCP", (Not VLanDHCP))
            Dim Affected As Integer = PerformCommand(UpdateCmd)
            If (Affected > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function
    Public Function VLAN_UpdateStaticID(ByVal MacNum As String, ByVal StaticID As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            ' Same pattern as the DHCP update: the StaticID <> test makes the affected count, and
            ' so RecsChanged, show a real change only.
            Dim UpdateCmd As String = "UPDATE VLAN SET " _
                & "StaticID=" & StaticID & " " _
                & "WHERE (MacNum='" & FixString(MacNum) & "') " _
                & "AND (StaticID <> " & StaticID & ")"
            Dim Affected As Integer = PerformCommand(UpdateCmd)
            If (Affected > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

#End Region

#Region "VMInfo Methods"

    ' Add records to database:
    Public Function VMInfo_Add(ByVal Recs As List(Of dbVMInfo)) As Boolean
        ' Inserts each link with one reused command, clearing and rebinding the parameters on
        ' every pass. A record that does not insert exactly one row turns the result False, but
        ' later records are still inserted. An exception partway leaves the earlier rows stored. A
        ' Nothing or empty list returns True.
        Dim Result As Boolean
        Try
            Result = True
            If (Recs IsNot Nothing) AndAlso (Recs.Count > 0) Then
                Dim CmdText As String = "INSERT INTO VMINFO " _
                    & "([MacNum], [ItemMac], [ItemTag]) " _
                    & "VALUES (?,?,?)"
                Using Cmd As DbCommand = GetDbCommand(CmdText)
                    Dim Affected As Integer
                    For Each Rec As dbVMInfo In Recs
                        Cmd.Parameters.Clear()
                        Cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                        Cmd.Parameters.Add(GetDbParameter("@ItemMac", Rec.ItemMac))
                        Cmd.Parameters.Add(GetDbParameter("@ItemTag", Rec.ItemTag))
                        Affected = PerformCommand(Cmd)
                        If (Affected <> 1) Then
                            Result = False
                        End If
                    Next Rec
                End Using ' cmd
            End If
            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ' Delete records in database:
    Public Function VMInfo_Delete(ByVal MacNum As String) As Boolean
        Try
            ' The affected row count is ignored, so the method returns True whether or not any
            ' rows existed for MacNum.
            Dim DeleteCmd As String = "DELETE FROM VMINFO WHERE MacNum='" & FixString(MacNum) & "'"
            PerformCommand(DeleteCmd)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ' Get records in database, given mac number:
    Public Function VMInfo_GetItems(ByVal MacNum As String, ByVal OrderByTag As Boolean, ByRef Recs As List(Of dbVMInfo)) As Boolean
        Dim Result As Boolean
        Try
            Result = True
            Recs = New List(Of dbVMInfo)
            ' The OrderByTag flag only chooses the sort column, ItemTag or ItemMac; the filter on
            ' MacNum is the same either way.
            Dim QueryCmd As String = "SELECT * FROM VMINFO WHERE (MacNum='" & FixString(MacNum) & "') "
            If OrderByTag Then
                QueryCmd = QueryCmd & "ORDER BY ItemTag"
            Else
                QueryCmd = QueryCmd & "ORDER BY ItemMac"
            End If
            Dim Rec As dbVMInfo
            Using Table As DataTable = FillDataTable("VMINFO", QueryCmd)
                For Each Row As DataRow In Table.Rows
                    Rec = New dbVMInfo
                    Rec.MacNum = CStr(Row("MacNum"))
                    Rec.ItemMac = CStr(Row("ItemMac"))
                    Rec.ItemTag = CStr(Row("ItemTag"))
                    Recs.Add(Rec)
                Next Row
            End Using ' table
            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ' Get a list of parent for all devices (item mac as key, mac num as parent). 
    ' If more than one parent found, then Parent will be empty.
    Public Function VMInfo_GetParentLookup(ByRef Recs As Dictionary(Of String, String)) As Boolean
        ' Builds a map from each ItemMac to the MacNum that owns it, across all devices. Rows
        ' where either value is blank are skipped. A DBNull in either column makes CStr throw, and
        ' the whole call then returns False.
        Dim Result As Boolean
        Try
            Result = True
            Recs = New Dictionary(Of String, String)
            Dim QueryCmd As String = "SELECT * FROM VMINFO ORDER BY MacNum, ItemMac"
            Dim ParentMac As String
            Dim ItemMac As String
            Using Table As DataTable = FillDataTable("VMINFO", QueryCmd)
                For Each Row As DataRow In Table.Rows
                    ParentMac = CStr(Row("MacNum"))
                    ItemMac = CStr(Row("ItemMac"))
                    If (Not String.IsNullOrWhiteSpace(ParentMac) And Not String.IsNullOrWhiteSpace(ItemMac)) Then
                        ' The first owner seen is stored. A later row with a different owner,
                        ' compared case-insensitively, sets the value to empty. For example, item
                        ' X under A and then B maps to an empty string, and any further owner
                        ' leaves it empty because a non-blank owner never equals it. Item X under
                        ' A and then "a" keeps A. Dictionary keys use the default case-sensitive
                        ' comparer, so ItemMac values that differ only in case are kept as
                        ' separate entries.
                        If (Recs.ContainsKey(ItemMac) = False) Then
                            Recs.Add(ItemMac, ParentMac)
                        ElseIf (StrComp(Recs(ItemMac), ParentMac, CompareMethod.Text) <> 0) Then
                            Recs(ItemMac) = String.Empty
                        End If
                    End If
                Next Row
            End Using ' table
            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

#End Region

#Region "VoipPhone Methods"


    ' Add record to database:
    Public Function VoipPhone_Add(ByVal Rec As dbVoipPhone) As Boolean
        ' Writes one phone settings row from 16 fields bound to positional placeholders. The
        ' column list, the count of ? marks and the order of the Parameters.Add calls must stay in
        ' step; adding a field means changing all three at the same position. Any affected count
        ' other than 1 returns False.
        Try
            Dim Result As Boolean = True
            Dim CmdText As String = "INSERT INTO VOIPPHONE " _
                & "([MacNum], [IdleTimeout], [CallTimer], [BusyMessage], [FwdBusy], [XmtVol], [PassCode], " _
                & "[StartKey], [RelayKey], [RelayActivate], [RelayDeactivate], [SwitchKey], " _
                & "[SwitchActivate], [SwitchDeactivate], [FirstKeyTimeout], [InterKeyTimeout]) " _
                & "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
            Using Cmd As DbCommand = GetDbCommand(CmdText)
                Cmd.Parameters.Clear()
                Cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                Cmd.Parameters.Add(GetDbParameter("@IdleTimeout", Rec.IdleTimeout))
                Cmd.Parameters.Add(GetDbParameter("@CallTimer", Rec.CallTimer))
                Cmd.Parameters.Add(GetDbParameter("@BusyMessage", Rec.BusyMessage))
                Cmd.Parameters.Add(GetDbParameter("@FwdBusy", Rec.FwdBusy))
                Cmd.Parameters.Add(GetDbParameter("@XmtVol", Rec.XmtVol))
                Cmd.Parameters.Add(GetDbParameter("@PassCode", Rec.PassCode))
                Cmd.Parameters.Add(GetDbParameter("@StartKey", Rec.StartKey))
                Cmd.Parameters.Add(GetDbParameter("@RelayKey", Rec.RelayKey))
                Cmd.Parameters.Add(GetDbParameter("@RelayActivate", Rec.RelayActivate))
                Cmd.Parameters.Add(GetDbParameter("@RelayDeactivate", Rec.RelayDeactivate))
                Cmd.Parameters.Add(GetDbParameter("@SwitchKey", Rec.SwitchKey))
                Cmd.Parameters.Add(GetDbParameter("@SwitchActivate", Rec.SwitchActivate))
                Cmd.Parameters.Add(GetDbParameter("@SwitchDeactivate", Rec.SwitchDeactivate))
                Cmd.Parameters.Add(GetDbParameter("@FirstKeyTimeout", Rec.FirstKeyTimeout))
                Cmd.Parameters.Add(GetDbParameter("@InterKeyTimeout", Rec.InterKeyTimeout))
                Dim Affected As Integer = PerformCommand(Cmd)
                If (Affected <> 1) Then
                    Result = False
                End If
            End Using ' cmd
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

#End Region

End Class
