' Reads and writes the per-device settings tables SYNAPPSMAIN, SYNAPPSSERVERS, SYSLOG and
' THREATGROUPS, every row keyed by the device MacNum, and builds SQL conditions that filter
' devices by ScanState. Writes take one of three routes: positional-parameter commands, a
' DataAdapter read-modify-write driven by a command builder, or SQL text concatenated through
' FixString, FixBool and EnsureIPData. Nearly every method catches its own exceptions, writes them
' to Trace and reports failure as False (or "" for condition text), so callers see no exceptions.
' The server and threat-group lists have only add-all and delete-by-MacNum methods, so changing
' such a list means deleting the device's rows and adding the new set.
Imports System.Data.Common
Imports System.Data.SQLite
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceInfo
Imports VoipDeviceInfo.DeviceSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "State Condition Support"

    ''' <summary>
    ''' Overload for queries with no table alias; the condition then names the bare ScanState
    ''' column.
    ''' </summary>
    Private Function StateConds_Build(ByVal CondType As StateConditionTypes) As String

        Return StateConds_Build("", CondType)

    End Function

    ''' <summary>
    ''' Builds a WHERE fragment over ScanState for one action type by testing every ScanStates value
    ''' with the matching StateAllows* predicate and handing the matching list to
    ''' Build_FieldMatchCond.
    ''' </summary>
    Private Function StateConds_Build(ByVal TableAlias As String, ByVal CondType As StateConditionTypes) As String

        Try

            Dim ScanField As String = "ScanState"
            ' An alias is trimmed and given a trailing dot when it lacks one, so "S" and "S." both
            ' produce "S.ScanState".
            If (Not String.IsNullOrWhiteSpace(TableAlias)) Then
                Dim X As String = Trim(TableAlias)
                If (X.EndsWith(".") = False) Then X &= "."
                ScanField = X & ScanField
            End If

            ' StateForAny skips the per-state tests entirely and accepts any non-negative state
            ' value.
            If (CondType = StateConditionTypes.StateForAny) Then
                Return "(" & ScanField & " >= 0)"
            End If

            Dim V As Boolean               'True if condition is met
            Dim ScanVal As Integer         'Each possible state value
            ' For the types set to False below, the list holds the states that do NOT allow
            ' the action. The False flag passed with it tells the builder which sense the list
            ' has.
            Dim IsPositive As Boolean = True

            Select Case CondType
                Case StateConditionTypes.StateForSelectScan
                    IsPositive = False
                Case StateConditionTypes.StateForVerifiy
                    IsPositive = False
                Case StateConditionTypes.StateForBoxListRec
                    IsPositive = False
                Case StateConditionTypes.AllStatesButNotInitialized
                    IsPositive = False

            End Select

            Dim RetList As New List(Of Integer)
            ' The cast to Integer() needs ScanStates to have an Integer underlying type; each enum
            ' value is tested once, in enum order.
            For Each ScanVal In CType([Enum].GetValues(GetType(ScanStates)), Integer())

                V = False

                ' A CondType not matched here leaves V False, so for a positive type no state is
                ' added to the list.
                Select Case CondType

                    Case StateConditionTypes.StateForAssignIP
                        V = StateAllowsAssignIP(ScanVal)
                    Case StateConditionTypes.StateForChangePasswd
                        V = StateAllowsChangePasswd(ScanVal)
                    Case StateConditionTypes.StateForFirmware
                        V = StateAllowsFirmware(ScanVal)
                    Case StateConditionTypes.StateForGettingFiles
                        V = StateAllowsGettingFiles(ScanVal)
                    Case StateConditionTypes.StateForReset
                        V = StateAllowsReset(ScanVal)
                    Case StateConditionTypes.StateForSelectScan
                        V = StateAllowsSelectScan(ScanVal)
                    Case StateConditionTypes.StateForUpdate
                        V = StateAllowsUpdate(ScanVal)
                    Case StateConditionTypes.StateForVerifiy
                        V = StateAllowsVerification(ScanVal)
                    Case StateConditionTypes.StateForBoxListRec
                        V = StateAllowsBoxListRec(ScanVal)
                    Case StateConditionTypes.StateForVolumeAdjust
                        V = StateAllowsVolumeAdjust(ScanVal)
                    Case StateConditionTypes.StateForUploadFiles
                        V = StateAllowsUploadFiles(ScanVal)
                    Case StateConditionTypes.StateForDetectSerial
                        V = StateAllowsDetectSerialCards(ScanVal)
                    Case StateConditionTypes.StateForClearDNS
                        V = StateAllowsClearDNS(ScanVal)
                    Case StateConditionTypes.StateForReplace
                        V = StateAllowsReplace(ScanVal)
                    Case StateConditionTypes.StateForCommandShell
                        V = StateAllowsCommandShell(ScanVal)
                    Case StateConditionTypes.StateForTimeAdjust
                        V = StateAllowsTimeAdjust(ScanVal)
                    Case StateConditionTypes.StateForCertManage
                        V = StateAllowsCertManage(ScanVal)
                    Case StateConditionTypes.StateForTimeZone
                        V = StateAllowsTimeZone(ScanVal)
                    Case StateConditionTypes.StateForChannelPaging
                        V = StateAllowsChannelPaging(ScanVal)
                    ' Example: with IsPositive False, only StateUnknown gives V False, so the list
                    ' ends up holding just StateUnknown.
                    Case StateConditionTypes.AllStatesButNotInitialized
                        ' Only a scan state never set (StateUnknown) counts as not initialized.
                        V = (ScanVal <> ScanStates.StateUnknown)

                End Select

                ' A state is kept when V equals IsPositive: allowed states for positive types,
                ' disallowed states for the four negative ones.
                If ((V = True And IsPositive = True) Or (V = False And IsPositive = False)) = True Then
                    RetList.Add(ScanVal)

                End If

            Next

            Return Build_FieldMatchCond(ScanField, RetList, IsPositive)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""

        End Try

    End Function

#End Region

#Region "SynApps Main & Server Item Functions"

    ''' <summary>
    ''' Inserts one SYNAPPSMAIN row and returns True only when exactly one row is affected; a
    ''' duplicate or failing insert returns False through the catch.
    ''' </summary>
    Public Function SynAppsMain_Add(ByVal Rec As dbSynAppsMain) As Boolean

        Try
            Dim RetVal As Boolean = False

            Dim CmdText As String = "INSERT INTO SYNAPPSMAIN ([MacNum], [SynAppsEnabled], [StaticServers], [SynAppsPort])" &
                " VALUES (?,?,?,?)"

            Using SQLCmd As DbCommand = GetDbCommand(CmdText)
                ' The "?" placeholders are positional, so parameters must be added in the same
                ' order as the column list.
                SQLCmd.Parameters.Clear()
                SQLCmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                SQLCmd.Parameters.Add(GetDbParameter("@SynAppsEnabled", Rec.SynAppsEnabled))
                SQLCmd.Parameters.Add(GetDbParameter("@StaticServers", Rec.StaticServers))
                SQLCmd.Parameters.Add(GetDbParameter("@SynAppsPort", Rec.SynAppsPort))

                If (PerformCommand(SQLCmd) = 1) Then
                    RetVal = True
                End If

            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the SYNAPPSMAIN row for Rec.MacNum by reading it into a DataTable,
    ''' setting the fields and letting a command builder write the change back.
    ''' </summary>
    Public Function SynAppsMain_AddEdit(ByVal Rec As dbSynAppsMain) As Boolean

        Try
            Dim RetVal As Boolean = True
            ' Len of Nothing is also 0, so a missing MacNum is rejected here too, without touching
            ' the database.
            If (Len(Rec.MacNum) = 0) Then
                RetVal = False

            Else
                Dim SQLText As String = "SELECT * FROM SYNAPPSMAIN WHERE (MacNum='" &
                    FixString(Rec.MacNum) & "')"

                Dim DR As DataRow
                Dim NewRec As Boolean = False
                Using DT As New DataTable("SYNAPPSMAIN")
                    Using DA As DbDataAdapter = GetDbDataAdapter(SQLText)
                        ' FillSchema loads key information from the table, which the command
                        ' builder needs to generate its update and insert commands.
                        DA.FillSchema(DT, SchemaType.Source)
                        DA.Fill(DT)

                        If DT.Rows.Count = 0 Then
                            NewRec = True
                            DR = DT.NewRow
                            ' MacNum is set only on a new row; an existing row is already located
                            ' by it and only the three settings are overwritten.
                            DR.Item("MacNum") = Rec.MacNum

                        Else
                            DR = DT.Rows(0)

                        End If

                        DR.Item("SynAppsEnabled") = Rec.SynAppsEnabled
                        DR.Item("StaticServers") = Rec.StaticServers
                        DR.Item("SynAppsPort") = Rec.SynAppsPort

                        Using CB As DbCommandBuilder = GetDbCommandBuilder(DA)
                            If NewRec = True Then
                                ' The new row is added to the table only after its fields are
                                ' filled, so the adapter sees it as an insert.
                                DT.Rows.Add(DR)
                                DA.InsertCommand = CB.GetInsertCommand
                            Else
                                DA.UpdateCommand = CB.GetUpdateCommand
                            End If
                            PerformUpdate(DA, DT)
                        End Using
                    End Using
                End Using

            End If

            ' True means the write ran without throwing; the return of PerformUpdate is not
            ' examined.
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Copies the chosen settings from MainRec onto the destination device's existing SYNAPPSMAIN
    ''' row, and only StaticServers and SynAppsPort can be copied; SynAppsEnabled is never touched.
    ''' </summary>
    Public Function SynAppsMain_CopySettings(ByVal MainRec As dbSynAppsMain, ByVal DestItem As CopyDestItem, ByVal CopyItems As HashSet(Of ItemsToCopy),
                                             ByRef RecsChanged As Boolean) As Boolean

        Try
            Dim WorkOK As Boolean = True
            RecsChanged = False

            ' A Nothing DestItem throws here and the catch returns False.
            Dim DestMacNum As String = DestItem.MacNum

            'Check for enough info to perform the copy...
            If (WorkOK = True) Then
                If (MainRec Is Nothing) Then
                    WorkOK = False
                ElseIf (CopyItems Is Nothing) Then
                    WorkOK = False
                ElseIf (CopyItems.Count = 0) Then
                    WorkOK = False
                End If
            End If

            If (WorkOK = True) Then

                'Copy items to the destination. First get the destination data row in an update-able way...
                Dim CmdText As String = "SELECT * FROM SYNAPPSMAIN WHERE (MacNum='" &
                    FixString(DestMacNum) & "')"

                Dim DR As DataRow
                Using DT As New DataTable("SYNAPPSMAIN")
                    Using DA As DbDataAdapter = GetDbDataAdapter(CmdText)
                        DA.FillSchema(DT, SchemaType.Source)
                        DA.Fill(DT)

                        ' The destination row must already exist; this method never creates one
                        ' and returns False instead.
                        If DT.Rows.Count = 0 Then
                            WorkOK = False

                        Else
                            'Copy items and if necessary update the dest record in the table...
                            DR = DT.Rows(0)

                            If (CopyItems.Contains(ItemsToCopy.SynAppsServers) = True) Then
                                ' Each field is written only when it differs, so RecsChanged
                                ' reports a real change; e.g. destination port 5060 and source
                                ' 5061 sets it to 5061 and RecsChanged to True.
                                If (DR.Item("StaticServers") <> MainRec.StaticServers) Then
                                    DR.Item("StaticServers") = MainRec.StaticServers
                                    RecsChanged = True
                                End If

                            End If


                            If (CopyItems.Contains(ItemsToCopy.SynAppsPort) = True) Then
                                If (DR.Item("SynAppsPort") <> MainRec.SynAppsPort) Then
                                    DR.Item("SynAppsPort") = MainRec.SynAppsPort
                                    RecsChanged = True
                                End If

                            End If

                            ' The update is sent only when something changed, so identical
                            ' settings cause no database write.
                            If (RecsChanged = True) Then
                                Using CB As DbCommandBuilder = GetDbCommandBuilder(DA)
                                    DA.UpdateCommand = CB.GetUpdateCommand
                                    PerformUpdate(DA, DT)
                                End Using
                            End If

                        End If

                    End Using
                End Using

            End If

            Return WorkOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes the device's SYNAPPSMAIN row; returns True even when no row matched, with
    ''' RecsChanged telling whether anything was removed.
    ''' </summary>
    Public Function SynAppsMain_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False
            Dim CmdText As String = "DELETE FROM SYNAPPSMAIN WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(CmdText) > 0) Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Counts matching rows, so any count above zero is True; a query error is traced and gives
    ''' False.
    ''' </summary>
    Public Function SynAppsMain_Exists(ByVal MacNum As String) As Boolean

        Dim RetVal As Boolean = False

        Try
            Dim CmdText As String = "SELECT COUNT(*) FROM SYNAPPSMAIN WHERE (MacNum='" & FixString(MacNum) & "')"
            If (ExecuteIntQuery(CmdText) > 0) Then RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Rec is assigned only when a row is found; otherwise the caller's Rec is left as passed and
    ''' False is returned.
    ''' </summary>
    Public Function SynAppsMain_GetItem(ByVal MacNum As String, ByRef Rec As dbSynAppsMain) As Boolean

        Try
            Dim RetVal As Boolean = False

            'Get the data table and see if a record exists...
            Dim CmdText As String = "SELECT * FROM SYNAPPSMAIN WHERE (MacNum='" & FixString(MacNum) & "')"

            Dim DR As DataRow
            Using DT As DataTable = FillDataTable("SYNAPPSMAIN", CmdText)

                If DT.Rows.Count > 0 Then
                    DR = DT.Rows(0)

                    Rec = New dbSynAppsMain
                    ' A DBNull in any column makes its conversion throw, which the catch turns
                    ' into False.
                    Rec.MacNum = CStr(DR.Item("MacNum"))
                    Rec.SynAppsEnabled = CBool(DR.Item("SynAppsEnabled"))
                    Rec.StaticServers = CBool(DR.Item("StaticServers"))
                    Rec.SynAppsPort = CInt(DR.Item("SynAppsPort"))

                    RetVal = True
                End If
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads only the SynAppsEnabled column; query errors are traced and give False.
    ''' </summary>
    Public Function SynAppsMain_IsEnabled(ByVal MacNum As String) As Boolean

        Dim RetVal As Boolean = False

        Try
            Dim CmdText As String = "SELECT SynAppsEnabled FROM SYNAPPSMAIN WHERE MacNum='" & FixString(MacNum) & "'"
            RetVal = ExecuteBoolQuery(CmdText)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Returns True when at least one row is updated; a device without a SYNAPPSMAIN row gives
    ''' False and no row is created.
    ''' </summary>
    Public Function SynAppsMain_SetEnabled(ByVal MacNum As String, ByVal IsEnabled As Boolean) As Boolean

        Try
            Dim RetVal As Boolean = False

            Dim CmdText As String = "UPDATE SYNAPPSMAIN SET SynAppsEnabled=" & FixBool(IsEnabled) & " WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(CmdText) > 0) Then
                RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function


    ''' <summary>
    ''' Inserts every server record with one reused command; a Nothing or empty list returns True
    ''' without writing.
    ''' </summary>
    Public Function SynAppsServers_Add(ByVal Recs As List(Of dbSynAppsServer)) As Boolean

        Try
            Dim RetVal As Boolean = True
            If Not (Recs Is Nothing OrElse Recs.Count = 0) Then
                Dim CmdText As String = "INSERT INTO SYNAPPSSERVERS ([MacNum], [ServerID], [ServerAddress]) VALUES (?,?,?)"

                Using SQLCmd As DbCommand = GetDbCommand(CmdText)
                    For Each SSR In Recs
                        ' Clearing first stops the previous row's parameters from piling up on the
                        ' reused command.
                        SQLCmd.Parameters.Clear()
                        SQLCmd.Parameters.Add(GetDbParameter("@MacNum", SSR.MacNum))
                        SQLCmd.Parameters.Add(GetDbParameter("@ServerID", SSR.ServerID))
                        SQLCmd.Parameters.Add(GetDbParameter("@ServerAddress", SSR.ServerAddress))
                        ' A row that does not insert exactly once marks the result False but the
                        ' loop goes on with the remaining rows; rows already inserted stay when a
                        ' later one throws.
                        If PerformCommand(SQLCmd) <> 1 Then RetVal = False

                    Next

                End Using

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Removes all server rows for the device; returns True whether or not any existed, with
    ''' RecsChanged set when the count is above zero.
    ''' </summary>
    Public Function SynAppsServers_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            Dim CmdText As String = "DELETE FROM SYNAPPSSERVERS WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Cnt As Integer = PerformCommand(CmdText)
            If Cnt > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Always replaces Recs with a new list, filled in ServerID order from the device's
    ''' SYNAPPSSERVERS rows.
    ''' </summary>
    Public Function SynAppsServers_GetAll(ByVal MacNum As String, ByRef Recs As List(Of dbSynAppsServer)) As Boolean


        Dim WorkOK As Boolean = True
        Try
            Recs = New List(Of dbSynAppsServer)

            'Get the data table and see if a record exists...
            Dim CmdText As String = "SELECT * FROM SYNAPPSSERVERS WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY ServerID"

            Dim SSR As dbSynAppsServer
            Using DT As DataTable = FillDataTable("SYNAPPSSERVERS", CmdText)
                For Each DR As DataRow In DT.Rows
                    SSR = New dbSynAppsServer
                    SSR.MacNum = CStr(DR.Item("MacNum"))
                    SSR.ServerID = CInt(DR.Item("ServerID"))
                    SSR.ServerAddress = CStr(DR.Item("ServerAddress"))

                    Recs.Add(SSR)

                Next
            End Using

            Return WorkOK

        Catch ex As Exception
            WorkOK = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Finally also runs after a successful Return, so this check limits the clearing to
            ' the failure path and the caller gets an empty list with False.
            If (WorkOK = False) Then
                If (Recs Is Nothing = False) Then Recs.Clear()
            End If

        End Try

    End Function


    ''' <summary>
    ''' Inserts a SYSLOG row as literal SQL text rather than parameters, with booleans through
    ''' FixBool, addresses through EnsureIPData and port and TTL concatenated as plain numbers.
    ''' </summary>
    Public Function Syslog_Add(ByVal SysRec As dbSyslog) As Boolean

        Try
            Dim RetVal As Boolean = False

            Dim CmdText As String = "INSERT INTO SYSLOG ([MacNum], [TerminalCtl], [UnicastCtl], [MulticastCtl], [UnicastIP], [MulticastIP], [MulticastPort], [TTL])" &
                 " VALUES ('" &
                 FixString(SysRec.MacNum) & "', " &
                 FixBool(SysRec.TerminalCtl) & ", " &
                 FixBool(SysRec.UnicastCtl) & ", " &
                 FixBool(SysRec.MulticastCtl) & ", '" &
                 EnsureIPData(SysRec.UnicastIP) & "', '" &
                 EnsureIPData(SysRec.MulticastIP) & "', " &
                 SysRec.MulticastPort & ", " &
                 SysRec.TTL & ")"

            ' Success means exactly one row inserted; a failing insert ends up in the catch as
            ' False.
            If (PerformCommand(CmdText) = 1) Then
                RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes the device's Syslog row; True unless an error occurs, with RecsChanged showing
    ''' whether a row was removed.
    ''' </summary>
    Public Function Syslog_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            Dim CmdText As String = "DELETE FROM SYSLOG WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Cnt As Integer = PerformCommand(CmdText)
            If Cnt > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Unlike SynAppsMain_GetItem, the record is the first argument; SysRec is assigned only when a
    ''' row exists.
    ''' </summary>
    Public Function Syslog_GetItem(ByRef SysRec As dbSyslog, ByVal MacNum As String) As Boolean

        Try
            'Get the data table and see if a record exists. Note that this query applies to just the Syslog settings for the MAC num...
            Dim CmdText As String = "SELECT * FROM SYSLOG WHERE (MacNum='" & FixString(MacNum) & "')"

            Dim RetVal As Boolean = False

            Dim DR As DataRow
            Using DT As DataTable = FillDataTable("SYSLOG", CmdText)

                If DT.Rows.Count > 0 Then
                    DR = DT.Rows(0)

                    SysRec = New dbSyslog
                    SysRec.MacNum = CStr(DR.Item("MacNum"))
                    ' Any DBNull column makes its conversion throw and the method returns False.
                    SysRec.TerminalCtl = CBool(DR.Item("TerminalCtl"))
                    SysRec.UnicastCtl = CBool(DR.Item("UnicastCtl"))
                    SysRec.MulticastCtl = CBool(DR.Item("MulticastCtl"))
                    SysRec.UnicastIP = CStr(DR.Item("UnicastIP"))
                    SysRec.MulticastIP = CStr(DR.Item("MulticastIP"))
                    SysRec.MulticastPort = CInt(DR.Item("MulticastPort"))
                    SysRec.TTL = CInt(DR.Item("TTL"))

                    RetVal = True
                End If
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Acts as an upsert: tries the update first and falls back to Syslog_Add when no row matched.
    ''' </summary>
    Public Function Syslog_Update(ByVal SysRec As dbSyslog) As Boolean

        Try
            Dim RetVal As Boolean = False

            Dim CmdText As String = "UPDATE SYSLOG SET" &
                " TerminalCtl=" & FixBool(SysRec.TerminalCtl) &
                ", UnicastCtl=" & FixBool(SysRec.UnicastCtl) &
                ", MulticastCtl=" & FixBool(SysRec.MulticastCtl) &
                ", UnicastIP='" & EnsureIPData(SysRec.UnicastIP) & "'" &
                ", MulticastIP='" & EnsureIPData(SysRec.MulticastIP) & "'" &
                ", MulticastPort=" & SysRec.MulticastPort &
                ", TTL=" & SysRec.TTL &
                " WHERE (MacNum='" & FixString(SysRec.MacNum) & "')"

            Dim UpdCount As Integer = PerformCommand(CmdText)
            ' Exactly one updated row is success; zero rows means a missing record and leads to an
            ' insert; more than one leaves RetVal False although those rows were already changed.
            If (UpdCount = 1) Then
                RetVal = True
            ElseIf (UpdCount = 0) Then                  'Record doesn't exist so add it...
                ' The result then depends on the insert, so a failing insert makes the whole call
                ' False.
                If Syslog_Add(SysRec) = True Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

#End Region

#Region "Threat Group Functions"

    ''' <summary>
    ''' Inserts each threat-group record with one reused positional command; a Nothing or empty list
    ''' returns True with nothing written.
    ''' </summary>
    Public Function ThreatGroups_Add(ByVal Recs As List(Of dbThreatGroup)) As Boolean

        Try
            Dim RetVal As Boolean = True
            If Not (Recs Is Nothing OrElse Recs.Count = 0) Then
                Dim CmdText As String = "INSERT INTO THREATGROUPS ([MacNum], [ItemIndex], [GroupID]) VALUES (?,?,?)"

                Using SQLCmd As DbCommand = GetDbCommand(CmdText)
                    For Each TGR In Recs
                        ' Parameters are cleared per record so each execution binds only that
                        ' record's three values, in placeholder order.
                        SQLCmd.Parameters.Clear()
                        SQLCmd.Parameters.Add(GetDbParameter("@MacNum", TGR.MacNum))
                        SQLCmd.Parameters.Add(GetDbParameter("@ItemIndex", TGR.ItemIndex))
                        SQLCmd.Parameters.Add(GetDbParameter("@GroupID", TGR.GroupID))
                        ' One failed row makes the result False without stopping the loop; an
                        ' exception ends it with earlier rows already inserted.
                        If PerformCommand(SQLCmd) <> 1 Then RetVal = False

                    Next

                End Using

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes all threat-group rows for the device; True unless an error occurs, with RecsChanged
    ''' reporting whether any rows were removed.
    ''' </summary>
    Public Function ThreatGroups_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            RecsChanged = False

            Dim CmdText As String = "DELETE FROM THREATGROUPS WHERE (MacNum='" & FixString(MacNum) & "')"
            Dim Cnt As Integer = PerformCommand(CmdText)
            If Cnt > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function


#End Region

End Class
