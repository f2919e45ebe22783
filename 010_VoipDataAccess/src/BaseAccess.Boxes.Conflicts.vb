' Updates, deletes and queries the BOXES table of device records, and reports IP address conflicts
' among devices. Every public function catches its own exceptions, writes them to Trace and
' reports the outcome as a Boolean or a fallback value instead of throwing. SQL text is built by
' concatenation: string values go through FixString, booleans through FixBool and BoolCond, and
' scan states are written as the integer value of DeviceEnums.ScanStates. Deleting boxes or
' clearing virtual relays also calls the Devices_, VirtCodes_ and VirtRelays_ routines so related
' data is removed along with the BOXES rows.
Imports VoipDeviceInfo
Imports Nortavio.Common
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Boxes Public Interface"

    ''' <summary>
    ''' Resets AskedUnsecure for each listed MAC. The result is True unless a MAC or the setup
    ''' fails, and a failing MAC does not stop the loop over the rest.
    ''' </summary>
    Public Function Boxes_ClearAskedUnsecure(ByVal ClearMacs As List(Of String)) As Boolean

        Try
            ' A Nothing or empty list touches no rows and still returns True.
            Boxes_ClearAskedUnsecure = True

            If ClearMacs IsNot Nothing AndAlso ClearMacs.Count > 0 Then
                ' Only rows whose AskedUnsecure is currently true are changed. The single ?
                ' placeholder is filled positionally by the one parameter added per MAC.
                Dim CommandText As String = "UPDATE BOXES SET AskedUnsecure=" &
                                            FixBool(False) & " WHERE (MacNum=?) AND " &
                                            BoolCond("AskedUnsecure", True)
                ' One command is built and reused for all MACs. Its parameter collection is
                ' emptied before each MAC so exactly one value is bound per run.
                Using TheCommand As DbCommand = GetDbCommand(CommandText)
                    For Each MacNum As String In ClearMacs
                        Try
                            ' Blank or whitespace MACs are skipped quietly and do not affect the
                            ' result.
                            If Not String.IsNullOrWhiteSpace(MacNum) Then
                                TheCommand.Parameters.Clear()
                                TheCommand.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                                Call PerformCommand(TheCommand)
                            End If
                        Catch ex As Exception
                            Boxes_ClearAskedUnsecure = False
                            Trace.WriteLine(ex.ToString)
                        End Try
                    Next MacNum
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_ClearAskedUnsecure = False
        End Try

    End Function

    ''' <summary>
    ''' Resets AskedUnsecure on every row with no WHERE clause. Returns False only if the command
    ''' throws.
    ''' </summary>
    Public Function Boxes_ClearAllAskedUnsecure() As Boolean

        Try
            Dim CommandText As String = "UPDATE BOXES SET AskedUnsecure=" & FixBool(False)
            Call PerformCommand(CommandText)
            Boxes_ClearAllAskedUnsecure = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_ClearAllAskedUnsecure = False
        End Try

    End Function

    ''' <summary>
    ''' Resets WasVerified on every row of BOXES. Returns True once the command runs, however many
    ''' rows change.
    ''' </summary>
    Public Function Boxes_ClearAllVerified() As Boolean

        Try
            Dim CommandText As String = "UPDATE BOXES SET WasVerified=" & FixBool(False)
            Call PerformCommand(CommandText)
            Boxes_ClearAllVerified = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_ClearAllVerified = False
        End Try

    End Function

    ''' <summary>
    ''' Clears both UpdateRequired and WasReplaced on every row in a single statement, so either
    ''' both columns are reset or neither is.
    ''' </summary>
    Public Function Boxes_ClearAllUpdateAndReplaced() As Boolean

        Try
            Dim CommandText As String = "UPDATE BOXES SET UpdateRequired=" & FixBool(False) &
                                        ", WasReplaced=" & FixBool(False)
            Call PerformCommand(CommandText)
            Boxes_ClearAllUpdateAndReplaced = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_ClearAllUpdateAndReplaced = False
        End Try

    End Function

    ''' <summary>
    ''' Returns True whenever the command runs, including when no box matched the address.
    ''' </summary>
    Public Function Boxes_ClearIgnoredIP(ByVal IPAddr As String) As Boolean

        Try
            Dim CommandText As String

            ' Only a box at this address that is also in the StateIgnored state is moved to 0.0.0.0.
            ' Other boxes at the same address keep it.
            CommandText = "UPDATE BOXES SET IPAddress='0.0.0.0' WHERE " &
                          "(IPAddress='" & FixString(IPAddr) & "') AND " &
                          "(ScanState=" & CInt(DeviceEnums.ScanStates.StateIgnored).ToString & ")"

            Call PerformCommand(CommandText)
            Boxes_ClearIgnoredIP = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_ClearIgnoredIP = False
        End Try

    End Function

    ''' <summary>
    ''' Deletes one box by MAC and, only if a row was actually removed, its related device data.
    ''' </summary>
    Public Function Boxes_Delete(ByVal MacNum As String) As Boolean

        Try
            Dim NumDel As Integer
            Dim CommandText As String

            Boxes_Delete = True

            CommandText = "DELETE FROM BOXES WHERE MacNum='" & FixString(MacNum) & "'"
            ' PerformCommand's return value is used as the number of rows deleted.
            NumDel = PerformCommand(CommandText)

            ' A MAC with no BOXES row deletes nothing, skips the device-data cleanup and still
            ' returns True.
            If NumDel > 0 Then
                ' Device data for the MAC is removed only after its BOXES row is gone. A failure
                ' here makes the result False, but the row deletion is not undone.
                If Not Devices_RemoveBoxData(MacNum, True) Then
                    Boxes_Delete = False
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_Delete = False
        End Try

    End Function

    ''' <summary>
    ''' Empties BOXES, removes device data according to AllGlobalData, and may bump the database
    ''' compaction counter.
    ''' </summary>
    Public Function Boxes_DeleteAll(ByVal AllGlobalData As Boolean) As Boolean

        Try
            Dim CommandText As String

            Boxes_DeleteAll = True

            CommandText = "DELETE FROM BOXES"
            Dim Rows As Integer = PerformCommand(CommandText)

            ' Device data is cleared even when BOXES had no rows, so the cleanup does not depend
            ' on the row count.
            If Not Devices_RemoveAllData(AllGlobalData) Then
                Boxes_DeleteAll = False
            End If

            ' Both operands are evaluated, since the operator is Or rather than OrElse. Example:
            ' an empty BOXES with AllGlobalData True gives Rows 0 and no count, while the same
            ' call with AllGlobalData False still increments the counter.
            If (Rows > 0) Or Not AllGlobalData Then
                Call DBInfo_AddCompactCount()
            End If

        Catch ex As Exception
            Boxes_DeleteAll = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Sets VirtRelays to 0 on boxes that have virtual relays, then deletes their virtual codes and
    ''' relays. Sample devices are always cleared, and other devices only when SampleOnly is False.
    ''' </summary>
    Public Function Boxes_DeleteVirtualRelays(ByVal SampleOnly As Boolean) As Boolean

        Try
            Dim CommandText As String
            Dim ClearBox As Boolean
            Dim CurrentMac As String
            Dim GetVirtSamples As Boolean
            Dim dbRow As DataRow
            Dim VirtClearMacs As List(Of String)

            Boxes_DeleteVirtualRelays = True

            VirtClearMacs = New List(Of String)

            CommandText = "SELECT * FROM BOXES WHERE (VirtRelays > 0)"
            ' FillSchema loads the table's key information before Fill, so the command builder
            ' below can generate an UPDATE that finds each changed row.
            Using dbBoxes As New DataTable(DbTable_BOXES)
                Using DataAdapter As DbDataAdapter = Me.GetDbDataAdapter(CommandText)
                    DataAdapter.FillSchema(dbBoxes, SchemaType.Source)
                    Call DataAdapter.Fill(dbBoxes)

                    For Each dbRow In dbBoxes.Rows
                        ClearBox = False

                        CurrentMac = CStr(dbRow.Item("MacNum"))

                        ' Repeats the query's VirtRelays > 0 test on the loaded row.
                        If CInt(dbRow.Item("VirtRelays")) > 0 Then
                            ' Truth table: a sample device is always cleared, and a non-sample
                            ' device is cleared only when SampleOnly is False.
                            If DeviceInfo.IsSampleDevice(CurrentMac) Then
                                ClearBox = True
                            Else
                                If Not SampleOnly Then
                                    ClearBox = True
                                End If
                            End If
                        End If

                        If ClearBox Then
                            ' The zero is changed in the in-memory row only. It reaches the
                            ' database through PerformUpdate below.
                            dbRow.Item("VirtRelays") = 0
                            VirtClearMacs.Add(CurrentMac)
                        End If
                    Next dbRow

                    ' When nothing was selected, no update command is built and no delete calls
                    ' are made, and the result stays True.
                    If VirtClearMacs.Count > 0 Then
                        Using dbWriteCmdBldr As DbCommandBuilder = GetDbCommandBuilder(DataAdapter)
                            DataAdapter.UpdateCommand = dbWriteCmdBldr.GetUpdateCommand()
                            Call PerformUpdate(DataAdapter, dbBoxes)
                        End Using

                        ' The changed rows are written back first, then related virtual codes and
                        ' relays are deleted per MAC. A failure on one MAC sets the result False
                        ' but the loop continues.
                        For Each CurrentMac In VirtClearMacs
                            If Not VirtCodes_Delete(CurrentMac, GetVirtSamples) Then
                                Boxes_DeleteVirtualRelays = False
                            End If

                            If Not VirtRelays_Delete(CurrentMac, GetVirtSamples) Then
                                Boxes_DeleteVirtualRelays = False
                            End If
                        Next CurrentMac
                    End If
                End Using
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_DeleteVirtualRelays = False
        End Try

    End Function

    ''' <summary>
    ''' Builds a query from the conditions with both flags set to True and treats its integer result
    ''' as a count. An empty query string yields False without running anything.
    ''' </summary>
    Public Function Boxes_ExistForConditions(ByVal BoxConds As BoxConditions) As Boolean

        Try
            Dim BoxCommand As String

            Boxes_ExistForConditions = False

            BoxCommand = Build_BoxCondition_SQL(BoxConds, True, True)
            If Len(BoxCommand) > 0 Then
                If ExecuteIntQuery(BoxCommand) > 0 Then
                    Boxes_ExistForConditions = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Relies on Boxes_GetNumForDevCondition for the count. Any count above zero gives True, and an
    ''' exception gives False.
    ''' </summary>
    Public Function Boxes_ExistForDevCondition(ByVal CondType As DeviceEnums.DevConditionTypes) As Boolean

        Dim RetVal As Boolean = False

        Try
            Dim Cnt As Integer = Boxes_GetNumForDevCondition(CondType)

            If Cnt > 0 Then
                RetVal = True
            End If

        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same as the overload above, passing ExcludeTypes through to the counting function.
    ''' </summary>
    Public Function Boxes_ExistForDevCondition(ByVal CondType As DeviceEnums.DevConditionTypes,
                                               ByVal ExcludeTypes As List(Of Integer)) As Boolean

        Dim RetVal As Boolean = False

        Try
            Dim Cnt As Integer = Boxes_GetNumForDevCondition(CondType, ExcludeTypes)

            If Cnt > 0 Then
                RetVal = True
            End If

        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Counts BOXES rows matching the clause from StateConds_Build. An empty clause means no query
    ''' is run and the result is False.
    ''' </summary>
    Public Function Boxes_ExistForStateCondition(ByVal CondType As DeviceEnums.StateConditionTypes) As Boolean

        Try
            Dim CommandText As String
            Dim StateCond As String

            Boxes_ExistForStateCondition = False

            StateCond = StateConds_Build(CondType)
            If StateCond.Length > 0 Then
                CommandText = "SELECT COUNT(*) FROM BOXES WHERE " & StateCond

                If ExecuteIntQuery(CommandText) > 0 Then
                    Boxes_ExistForStateCondition = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' True when at least one box in the StateLoaded state matches the DefaultDHCP device condition
    ''' and also has a NETWORK row with EditDHCP set.
    ''' </summary>
    Public Function Boxes_ExistWithDhcpFallback() As Boolean

        Try
            Dim CommandText As String
            Dim DevCond As String
            Dim NetCond As String

            Boxes_ExistWithDhcpFallback = False

            ' The condition is built for alias "B", which has to match the "BOXES AS B" alias in
            ' the query below.
            DevCond = DevConds_Build(New DevConditionParams("B", DeviceEnums.DevConditionTypes.DefaultDHCP))
            If DevCond.Length > 0 Then
                ' Correlated subquery that ties each box to its NETWORK rows by MacNum.
                NetCond = "(EXISTS (SELECT N.MacNum" & " FROM " & DbTable_NETWORK & " AS N" &
                          " WHERE (N.MacNum=B.MacNum) AND " & BoolCond("N.EditDHCP", True) & "))"

                CommandText = "SELECT COUNT(*) FROM BOXES AS B" &
                              " WHERE " &
                              "(B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded).ToString & ")" &
                              " AND " & DevCond & " AND " & NetCond

                If ExecuteIntQuery(CommandText) > 0 Then
                    Boxes_ExistWithDhcpFallback = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Reports whether IPAddr is in conflict: either some row at that address is already flagged
    ''' StateIPConflict, or more than one row holds the address.
    ''' </summary>
    Public Function Boxes_ExistWithIPConflict(ByVal IPAddr As String,
                                               ByVal ExcludeSample As Boolean) As Boolean

        Try
            Dim CommandText As String
            Dim SampleFilter As String

            Boxes_ExistWithIPConflict = False

            ' With ExcludeSample, rows whose MacNum starts with FF-FF-FF are left out of both
            ' counts.
            SampleFilter = " AND (MacNum NOT LIKE 'FF-FF-FF%')"

            CommandText = "SELECT COUNT(*) FROM BOXES WHERE (IPAddress='" & FixString(IPAddr) & "')" &
                          " AND (ScanState=" & CInt(DeviceEnums.ScanStates.StateIPConflict).ToString & ")"
            If ExcludeSample Then
                CommandText &= SampleFilter
            End If

            ' A single row flagged StateIPConflict is enough to answer True. No second query is
            ' run in that case.
            If ExecuteIntQuery(CommandText) > 0 Then
                Boxes_ExistWithIPConflict = True
            Else
                ' Fallback count of all rows at the address, whatever their state. Example: two
                ' unflagged boxes at the same address give 2, which is greater than 1, so the
                ' result is True. A lone unflagged box gives 1, so the result is False.
                CommandText = "SELECT COUNT(*) FROM BOXES WHERE (IPAddress='" & FixString(IPAddr) & "')"
                If ExcludeSample Then
                    CommandText &= SampleFilter
                End If
                If ExecuteIntQuery(CommandText) > 1 Then
                    Boxes_ExistWithIPConflict = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Recomputes HasDefaultGroup from scratch. It is first cleared everywhere and then set only
    ''' when group "999" exists.
    ''' </summary>
    Public Function Boxes_FlagAllForDefaultGroup() As Boolean

        Try
            Dim CommandText As String
            Dim DevCond As String

            Boxes_FlagAllForDefaultGroup = True

            CommandText = "UPDATE BOXES SET HasDefaultGroup=" & FixBool(False)
            ' This clear runs before the group check, so the flag stays false on every row when
            ' group "999" does not exist or the condition below is empty.
            Call PerformCommand(CommandText)

            If Groups_Exists("999") Then
                'Flag all boxes with the default group that have no group assigned as set to have the group.
                'This will prevent the default group from being assigned if it already existed
                'before this boot and the devices already had groups.
                DevCond = DevConds_Build(New DevConditionParams(DeviceEnums.DevConditionTypes.GroupCache))
                ' An empty GroupCache condition makes the function return False, with all flags
                ' already cleared.
                If String.IsNullOrWhiteSpace(DevCond) Then
                    'Something is wrong!!
                    Boxes_FlagAllForDefaultGroup = False
                Else
                    ' Only boxes in the StateLoaded state with no group assigned are flagged.
                    CommandText = "UPDATE BOXES SET HasDefaultGroup=" & FixBool(True) &
                                  " WHERE (ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded).ToString & ")" &
                                  " AND " & DevCond
                    Call PerformCommand(CommandText)
                End If
            End If

        Catch ex As Exception
            Boxes_FlagAllForDefaultGroup = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Marks boxes as StateIPConflict when another box shares their address. Afterwards it removes
    ''' unloaded device data, and that step runs even if the update failed.
    ''' </summary>
    Public Function Boxes_FlagWithIPConflict() As Boolean

        Dim HasError As Boolean = False

        Try
            Dim CommandText As String

            ' Flagging a box also resets its UpdateRequired, ResetRequired, HasDefaultGroup,
            ' FirmSuggest and WasReplaced flags in the same statement.
            CommandText = "UPDATE BOXES SET UpdateRequired=" & FixBool(False) &
                          ", ResetRequired=" & FixBool(False) &
                          ", HasDefaultGroup=" & FixBool(False) &
                          ", FirmSuggest=" & FixBool(False) &
                          ", WasReplaced=" & FixBool(False) &
                          ", ScanState=" & CInt(DeviceEnums.ScanStates.StateIPConflict).ToString &
                          " WHERE (ScanState <> " & CInt(DeviceEnums.ScanStates.StateIPConflict).ToString & ")" &
                          " AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateIgnored).ToString & ")" &
                          " AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateReplaced).ToString & ")" &
                          " AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateLoaded).ToString & ")" &
                          " AND (ScanState <> " & CInt(DeviceEnums.ScanStates.StateFailover).ToString & ")" &
                          " AND (IPAddress <> '0.0.0.0')" &
                          " AND (EXISTS" &
                          " (SELECT B.MacNum FROM BOXES AS B" &
                          " WHERE (B.IPAddress=BOXES.IPAddress) AND (B.MacNum <> BOXES.MacNum)" &
                          " AND (B.MacNum NOT LIKE 'FF-FF-FF%')))"

            Call PerformCommand(CommandText)

        Catch ex As Exception
            HasError = True
            Trace.WriteLine(ex.ToString)
        End Try

        ' This is a separate Try so the cleanup still runs after a failed update. HasError carries
        ' both outcomes into the single result.
        Try
            'These conflicting ips may not be detectable through the same logic as the boxes table.
            If Not Devices_RemoveAllUnloadedData(False) Then
                HasError = True
            End If

            Boxes_FlagWithIPConflict = Not HasError

        Catch ex As Exception
            Boxes_FlagWithIPConflict = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Builds the conflict list from three passes: AllIPSettings, a cross-check of BOXES, and
    ''' failover virtual IPs. LoadedBoxMacs keeps each real MAC to at most one entry across all
    ''' passes.
    ''' </summary>
    Public Function Boxes_GetAllIPConflicts(ByRef IPConflicts As List(Of dbIPItem)) As Boolean

        Try
            Dim AddItem As Boolean
            Dim CommandText As String
            Dim CurrentIP As String
            Dim CurrentMac As String
            Dim CurrentState As Integer
            Dim IPConf As dbIPItem
            Dim LoadedBoxMacs As HashSet(Of String)
            Dim BoxIPs As HashSet(Of String)
            Dim MacNumOnly As HashSet(Of String)

            'Initialize.
            IPConflicts = New List(Of dbIPItem)

            LoadedBoxMacs = New HashSet(Of String)
            BoxIPs = New HashSet(Of String)
            ' MacNumOnly holds IP addresses, not MACs. It makes sure only one placeholder entry is
            ' added per failover virtual IP.
            MacNumOnly = New HashSet(Of String)

            'Find IPs with more than one box.
            CommandText = "SELECT IPAddr, COUNT(*) AS NumEntries FROM AllIPSettings GROUP BY IPAddr HAVING (COUNT(*) > 1)"
            Using dbIPConflicts As DataTable = FillDataTable(DbTable_ALLIPSETTINGS, CommandText)
                For Each dbRow As DataRow In dbIPConflicts.Rows
                    CurrentIP = CStr(dbRow.Item("IPAddr"))

                    If CInt(dbRow.Item("NumEntries")) > 1 Then
                        'All BoxRecs that are good candidates for detecting a conflict.
                        BoxIPs.Add(CurrentIP)
                    End If
                Next dbRow
            End Using

            ' With no shared addresses the list is built only from rows already flagged
            ' IPConflict. With shared addresses every row not set to StateIgnored is read, and BoxIPs
            ' decides which of them count.
            If BoxIPs.Count > 0 Then
                'Don't include boxes set as 'StateIgnored' when checking boxes with the same ip.
                CommandText = "SELECT * FROM AllIPSettings WHERE (ScanState <> " & _
                              CInt(DeviceEnums.ScanStates.StateIgnored).ToString & ")"
            Else
                'Speed things up.
                CommandText = "SELECT * FROM AllIPSettings WHERE (ScanState=" & _
                              CInt(DeviceEnums.ScanStates.StateIPConflict).ToString & ")"
            End If

            'Check for conflict.
            Using dbIPSets As DataTable = FillDataTable(DbTable_ALLIPSETTINGS, CommandText)
                For Each BoxRow As DataRow In dbIPSets.Rows
                    AddItem = False

                    CurrentMac = CStr(BoxRow.Item("MacNum"))
                    CurrentIP = CStr(BoxRow.Item("IPAddr"))

                    CurrentState = CInt(BoxRow.Item("ScanState"))
                    ' Rows are included when they are flagged IPConflict, or when their address is
                    ' in BoxIPs.
                    If CurrentState <> CInt(DeviceEnums.ScanStates.StateIgnored) Then
                        If CurrentState = CInt(DeviceEnums.ScanStates.StateIPConflict) Then
                            'Definitely it is.
                            AddItem = True
                        Else
                            If BoxIPs.Contains(CurrentIP) Then
                                AddItem = True
                            End If
                        End If

                        If AddItem Then
                            ' Addresses that fail DeviceSupport.IsDefinedAddress are dropped. A
                            ' MAC seen earlier keeps its first address, and later rows for it are
                            ' ignored.
                            If DeviceSupport.IsDefinedAddress(CurrentIP) AndAlso
                                Not LoadedBoxMacs.Contains(CurrentMac) Then
                                IPConf = New dbIPItem
                                IPConf.MacNum = CurrentMac
                                IPConf.IPAddr = CurrentIP
                                IPConflicts.Add(IPConf)

                                LoadedBoxMacs.Add(CurrentMac)
                            End If
                        End If
                    End If
                Next BoxRow
            End Using

            'Check BOXES table.
            '- In case BOXES gets out of synch with AllIPSettings
            '   - There was a case when a box was created in BOXES as a replacement, then updated, but was not moved from BOXES to UNITS.
            '---------------------------------
            CommandText = "SELECT A.MacNum, A.IPAddress, A.ScanState" &
                          " FROM BOXES AS A" &
                          " WHERE EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.IPAddress=A.IPAddress) AND (B.MacNum <> A.MacNum))"
            ' Finds BOXES rows that share an address with another BOXES row. These are added even
            ' when AllIPSettings did not report them, unless the box is Ignored or its MAC is
            ' already listed.
            Using dbBoxes As DataTable = FillDataTable(DbTable_BOXES, CommandText)
                For Each dbRow As DataRow In dbBoxes.Rows
                    CurrentMac = CStr(dbRow.Item("MacNum"))
                    CurrentIP = CStr(dbRow.Item("IPAddress"))
                    CurrentState = CInt(dbRow.Item("ScanState"))
                    If CurrentState <> CInt(DeviceEnums.ScanStates.StateIgnored) Then
                        If DeviceSupport.IsDefinedAddress(CurrentIP) AndAlso Not LoadedBoxMacs.Contains(CurrentMac) Then
                            IPConf = New dbIPItem
                            IPConf.MacNum = CurrentMac
                            IPConf.IPAddr = CurrentIP
                            IPConflicts.Add(IPConf)

                            LoadedBoxMacs.Add(CurrentMac)
                        End If
                    End If
                Next dbRow
            End Using

            'Also, check for conflicts with duplicate failover IPs.
            '------------------------------------------------------
            CommandText = "SELECT A.* FROM AllIPSettings AS A WHERE EXISTS (SELECT B.VirtualIP FROM FAILOVER AS B WHERE A.IPAddr=B.VirtualIP)"
            Using dbFoBoxes As DataTable = FillDataTable(DbTable_FAILOVER, CommandText)
                For Each BoxRow As DataRow In dbFoBoxes.Rows
                    CurrentMac = CStr(BoxRow.Item("MacNum"))
                    CurrentIP = CStr(BoxRow.Item("IPAddr"))
                    CurrentState = CInt(BoxRow.Item("ScanState"))
                    If CurrentState <> CInt(DeviceEnums.ScanStates.StateIgnored) Then
                        If DeviceSupport.IsDefinedAddress(CurrentIP) Then 'Just in case a vip is 0.0.0.0.
                            ' A real MAC is added only if no earlier pass listed it. The
                            ' placeholder entry below is added separately, once per address.
                            If Not LoadedBoxMacs.Contains(CurrentMac) Then
                                IPConf = New dbIPItem
                                IPConf.MacNum = CurrentMac
                                IPConf.IPAddr = CurrentIP
                                IPConflicts.Add(IPConf)

                                LoadedBoxMacs.Add(CurrentMac)
                            End If

                            'Can't rule out that 2 boxes with the same vip do not have a conflict and won't show up in the
                            '  boxes table.  So...
                            ' Add the current vip to for updating if having a conflict... if the vip conflicts in BOXES,
                            ' it will get flagged there.  Otherwise, it will be fixed locally.  The mac number is dummy.
                            If Not MacNumOnly.Contains(CurrentIP) Then
                                IPConf = New dbIPItem
                                IPConf.MacNum = "00-00-00-00-00-00"
                                IPConf.IPAddr = CurrentIP
                                IPConflicts.Add(IPConf)

                                MacNumOnly.Add(CurrentIP)
                            End If
                        End If
                    End If
                Next BoxRow
            End Using

            Boxes_GetAllIPConflicts = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Boxes_GetAllIPConflicts = False
        End Try

    End Function

    ''' <summary>
    ''' Returns the DevType of the box, or -1 when no row is found or the read throws. For example,
    ''' a null DevType makes CInt throw, which is caught and leaves -1.
    ''' </summary>
    Public Function Boxes_GetDeviceType(ByVal MacNum As String) As Integer

        Dim ReturnVal As Integer = -1

        Try
            Dim CommandText As String = "SELECT DevType FROM BOXES WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim RetVal As Object = ExecuteObjQuery(CommandText)

            If RetVal IsNot Nothing Then
                ReturnVal = CInt(RetVal)
            Else
                'Not defined in BOXES.
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Boxes_GetDeviceType = ReturnVal
    End Function

    ''' <summary>
    ''' BoxRec is replaced only when a row exists, so with no match the caller's variable is left as
    ''' it was. The result is True only if Boxes_GetRowValues succeeds.
    ''' </summary>
    Public Function Boxes_GetItem(ByRef BoxRec As dbBox,
                                  ByVal MacNum As String) As Boolean
        Try
            Dim CommandText As String

            Boxes_GetItem = False

            CommandText = "SELECT * FROM BOXES WHERE MacNum='" & FixString(MacNum) & "'"
            Using dbBoxes As DataTable = FillDataTable(DbTable_BOXES, CommandText)
                Dim BoxRow As DataRow

                If dbBoxes.Rows.Count > 0 Then
                    ' MacNum is used as a single-row lookup, and only the first returned row is
                    ' read.
                    BoxRow = dbBoxes.Rows(0)

                    BoxRec = New dbBox
                    If Boxes_GetRowValues(BoxRow, BoxRec) Then
                        Boxes_GetItem = True
                    End If
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Loads boxes matching BoxConds, then filters them in memory by BoxConds.SelectedMacs. A
    ''' Nothing or empty set means no MAC filter.
    ''' </summary>
    Public Function Boxes_GetAll(ByRef BoxRecs As List(Of dbBox),
                                 ByVal BoxConds As BoxConditions) As Boolean
        Try
            Dim AddRec As Boolean
            Dim CommandText As String
            Dim CurrentMac As String
            Dim SelectedMacs As HashSet(Of String) = Nothing

            Boxes_GetAll = True

            BoxRecs = New List(Of dbBox)

            ' Both flags are False here, so the query returns rows. Boxes_ExistForConditions
            ' passes True, True to the same builder for its count query.
            CommandText = Build_BoxCondition_SQL(BoxConds, False, False)
            If Len(CommandText) = 0 Then
                Boxes_GetAll = False
            Else
                Using dbBoxes As DataTable = FillDataTable(DbTable_BOXES, CommandText)
                    Dim BoxRec As dbBox
                    Dim BoxRow As DataRow

                    SelectedMacs = BoxConds.SelectedMacs

                    For Each BoxRow In dbBoxes.Rows
                        AddRec = True

                        CurrentMac = CStr(BoxRow.Item("MacNum"))

                        If SelectedMacs IsNot Nothing AndAlso SelectedMacs.Count > 0 Then
                            If Not SelectedMacs.Contains(CurrentMac) Then
                                'skip
                                AddRec = False
                            End If
                        End If

                        If AddRec Then
                            BoxRec = New dbBox
                            ' A row that fails conversion is skipped and sets the result False.
                            ' The remaining rows are still read, but the Finally block discards
                            ' them.
                            If Boxes_GetRowValues(BoxRow, BoxRec) Then
                                BoxRecs.Add(BoxRec)
                            Else
                                Boxes_GetAll = False
                            End If
                        End If
                    Next BoxRow
                End Using
            End If

        Catch ex As Exception
            Boxes_GetAll = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Any failure, whether a conversion error, an empty query or an exception, empties
            ' BoxRecs. Callers never receive a partial list together with False.
            If Not Boxes_GetAll Then
                If BoxRecs IsNot Nothing Then
                    BoxRecs.Clear()
                End If
            End If
        End Try

    End Function

#End Region


End Class
