Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Public Methods"

#Region "Methods for PROPERTIES table"

    ''' <summary>
    ''' Updates box item values on front panel (does not include Message Only option).
    ''' </summary>
    ''' <param name="PropsRec">Database record to store values in.</param>
    ''' <param name="DevType">Box device type.</param>
    ''' <param name="FeatSet">Box feature set.</param>
    ''' <param name="VersObj">Object used to track firmware version.</param>
    ''' <returns>True on success, false on any failure.</returns>
    Public Function Properties_UpdateBox(ByVal PropsRec As dbProperties, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try

            RetVal = False

            'Build and perform update command
            SqlStr = "UPDATE PROPERTIES SET LogLevel=" & PropsRec.LogLevel
            ' LogLevel is always set, so the SET list is never empty. Each optional column below
            ' is written only when this device type supports it, checked against the feature set
            ' and firmware version where those are passed. Columns left out keep their stored
            ' values.
            If DEVINFO(DevType).UseSchedInfo Then
                SqlStr = SqlStr & ", PreDelay=" & PropsRec.PreDelay & ", PostDelay=" & PropsRec.PostDelay
            End If
            If DEVINFO(DevType).RelayCtl.HasFeature(VersObj) Then
                SqlStr = SqlStr & ", RelayCtl=" & PropsRec.RelayCtl
            End If
            If DEVINFO(DevType).SIPActive.HasFeature(VersObj) Then
                SqlStr = SqlStr & ", SIPActive=" & FixBool(PropsRec.SIPActive)
            End If
            If DEVINFO(DevType).GMCastActive.HasFeature(VersObj) Then
                SqlStr = SqlStr & ", GMCastActive=" & FixBool(PropsRec.GMCastActive)
            End If
            If DEVINFO(DevType).SpeakerType.HasFeature(FeatSet, VersObj) Then
                SqlStr = SqlStr & ", SpeakerType=" & PropsRec.SpeakerType
            End If
            If DEVINFO(DevType).OverrideOrigPage.HasFeature(FeatSet, VersObj) Then
                SqlStr = SqlStr & ", DisablePageOverride=" & FixBool(PropsRec.DisablePageOverride)
            End If
            SqlStr = SqlStr & " WHERE (MacNum='" & FixString(PropsRec.MacNum) & "')"

            ' Success means exactly one row changed. An unknown MacNum (zero rows) or a MacNum on
            ' several rows returns false.
            If PerformCommand(SqlStr) = 1 Then
                RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Updates supervision values for Fast Fault in PROPERTIES table.
    ''' </summary>
    ''' <param name="MacNum">Mac address of box.</param>
    ''' <param name="ExtDialCode">Extended Dial Code.</param>
    ''' <param name="LogMsg">Log Message.</param>
    ''' <param name="RptInterval">Reporting Interval.</param>
    ''' <returns>True on success, false on any failure.</returns>
    Public Function Properties_UpdateSupervision(ByVal MacNum As String, ByVal ExtDialCode As String, ByVal LogMsg As String, ByVal RptInterval As Integer) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try

            RetVal = False

            'Update values
            SqlStr = "UPDATE PROPERTIES SET GfSupExtDialCode='" & FixString(ExtDialCode) & "', GfSupLogMsg='" & FixString(LogMsg) &
                "', GfSupRptInterval=" & RptInterval & " WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(SqlStr) = 1 Then RetVal = True

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Updates terminal block and general fields in PROPERTIES table.
    ''' </summary>
    ''' <param name="PropsRec">Database record to store values in.</param>
    ''' <param name="IgnoreDoorTime">Set to ignore DoorTime value.</param>
    ''' <returns>True on success, false on any failure.</returns>
    Public Function Properties_UpdateTB(ByVal PropsRec As dbProperties, ByVal IgnoreDoorTime As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            'Build command string to update PROPERTIES table
            SqlStr = "UPDATE PROPERTIES SET "
            ' The optional DoorTime fragment carries its own trailing comma, so the SET list stays
            ' valid whether or not it is included.
            If Not IgnoreDoorTime Then SqlStr = SqlStr & "DoorTime=" & PropsRec.DoorTime & ", "
            SqlStr = SqlStr & "HoldTime=" & PropsRec.HoldTime & ", Threshold=" & PropsRec.Threshold & ", XmtDelay=" & PropsRec.XmtDelay &
                " WHERE (MacNum='" & FixString(PropsRec.MacNum) & "')"

            If PerformCommand(SqlStr) = 1 Then RetVal = True

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Updates Time fields in PROPERTIES table.
    ''' </summary>
    ''' <param name="PropsRec">Database record to store values in.</param>
    ''' <param name="DevType">Box device type.</param>
    ''' <param name="VersObj">Object used to track firmware version.</param>
    ''' <returns>True on success, false on any failure.</returns>
    Public Function Properties_UpdateTimeVals(ByVal PropsRec As dbProperties, ByVal DevType As Integer, ByVal VersObj As Version) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            'Build command string to update PROPERTIES table
            Dim AddComma As Boolean = False

            ' SET has no trailing space, because every column fragment below starts with its own
            ' leading space.
            SqlStr = "UPDATE PROPERTIES SET"
            If DEVINFO(DevType).TimeLevel = TimeLevels.NamedZones Then
                AddComma = True
                SqlStr = SqlStr & " BoxTimeZone=" & PropsRec.BoxTimeZone
            ElseIf DEVINFO(DevType).TimeLevel = TimeLevels.Offsets Then
                AddComma = True
                SqlStr = SqlStr & " TimeOffset=" & PropsRec.TimeOffset & ", UseDST=" & FixBool(PropsRec.UseDST) &
                              ", HoursOffset=" & PropsRec.HoursOffset & ", MinsOffset=" & PropsRec.MinsOffset &
                              ", PosixString='" & FixString(PropsRec.PosixString) & "'"
            End If
            If DEVINFO(DevType).Fmt24Hour.HasFeature(VersObj) Then
                ' The comma is added only when a time zone column comes before Fmt24Hour.
                If AddComma Then SqlStr = SqlStr & ","
                AddComma = True
                SqlStr = SqlStr & " Fmt24Hour=" & FixBool(PropsRec.Fmt24Hour)
            End If
            SqlStr = SqlStr & " WHERE (MacNum='" & FixString(PropsRec.MacNum) & "')"

            ' AddComma doubles as the flag for "at least one column added". With no supported
            ' column the statement would read "SET WHERE", so it is skipped and the call counts as
            ' success. For example, a device whose TimeLevel is neither Time24 nor PosixTZ and
            ' whose firmware lacks Fmt24Hour returns true without touching the database.
            If Not AddComma Then
                RetVal = True
            Else
                If PerformCommand(SqlStr) = 1 Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

#End Region

#Region "Methods for RCAPROPS table"

    ''' <summary>
    ''' Adds or edits record in RCAPROPS table.
    ''' </summary>
    ''' <param name="PropsRec">Database record containing values.</param>
    ''' <returns>True on success, false on any failure.</returns>
    Public Function RCAProps_AddEdit(ByVal PropsRec As dbRCAProps) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = True

            'Ensure we have a valid MacNum
            If Len(PropsRec.MacNum) = 0 Then
                RetVal = False
            Else
                'Determine whether to add or edit entry in RCAPROPS table
                SqlStr = "SELECT * FROM RCAPROPS WHERE (MacNum='" & FixString(PropsRec.MacNum) & "')"
                Using AdptTable As New DataTable("RCAPROPS")
                    Using TblAdpt As DbDataAdapter = GetDbDataAdapter(SqlStr)
                        Dim Dr As DataRow
                        Dim AddFlag As Boolean
                        ' FillSchema applies the source column types and key to the table before
                        ' the data is loaded.
                        TblAdpt.FillSchema(AdptTable, SchemaType.Source)
                        TblAdpt.Fill(AdptTable)
                        If AdptTable.Rows.Count = 0 Then
                            AddFlag = True
                            Dr = AdptTable.NewRow
                            Dr.Item("MacNum") = PropsRec.MacNum
                        Else
                            Dr = AdptTable.Rows(0)
                        End If
                        Dr.Item("UseMainNetMask") = PropsRec.UseMainNetMask
                        Dr.Item("UseMainGateway") = PropsRec.UseMainGateway
                        Dr.Item("RcaCtlMcast") = PropsRec.RcaCtlMcast
                        Dr.Item("RcaCtlPort") = PropsRec.RcaCtlPort
                        Dr.Item("RcaScanPort") = PropsRec.RcaScanPort
                        Dr.Item("OWMcast") = PropsRec.OWMcast
                        Dr.Item("OWPort") = PropsRec.OWPort
                        Dr.Item("HFPort") = PropsRec.HFPort
                        Dr.Item("PreAnnLen") = PropsRec.PreAnnLen
                        Dr.Item("HFGainToSpkr") = PropsRec.HFGainToSpkr
                        Dr.Item("HFGainFromSpkr") = PropsRec.HFGainFromSpkr
                        Dr.Item("HFGainPrivacy") = PropsRec.HFGainPrivacy
                        Dr.Item("HFGainPreAnn") = PropsRec.HFGainPreAnn
                        Dr.Item("HFGainConf") = PropsRec.HFGainConf
                        Dr.Item("OWGainToSpkr") = PropsRec.OWGainToSpkr
                        Dr.Item("OWGainPreAnn") = PropsRec.OWGainPreAnn
                        Using CmdBuilder As DbCommandBuilder = GetDbCommandBuilder(TblAdpt)
                            If AddFlag Then
                                ' The new row joins the table only after every column is set, so
                                ' it is saved as one complete row.
                                AdptTable.Rows.Add(Dr)
                                TblAdpt.InsertCommand = CmdBuilder.GetInsertCommand()
                            Else
                                TblAdpt.UpdateCommand = CmdBuilder.GetUpdateCommand()
                            End If
                            ' RetVal is not changed by the save. The call returns true unless an
                            ' exception is thrown.
                            PerformUpdate(TblAdpt, AdptTable)
                        End Using
                    End Using
                End Using
            End If
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks whether given control multicast address is in use.
    ''' </summary>
    ''' <param name="Addr">Multicast address.</param>
    ''' <returns>True if address is already in use, false on error or if not in use.</returns>
    Public Function RCAProps_CtlMCastInUse(ByVal Addr As String) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            ' An empty address returns false without a query. The count covers every box,
            ' including the one being edited, so a box's own current address reports as in use.
            If Len(Addr) > 0 Then
                SqlStr = "SELECT COUNT(*) FROM RCAPROPS WHERE (RcaCtlMcast='" & FixString(Addr) & "')"
                If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Checks whether given Control port number is in use.
    ''' </summary>
    ''' <param name="Port">Port number.</param>
    ''' <returns>True if number is already in use, false on error or if not in use.</returns>
    Public Function RCAProps_CtlPortInUse(ByVal Port As Integer) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            ' A zero or negative port returns false without a query. The count covers every box,
            ' including the one being edited.
            If Port > 0 Then
                SqlStr = "SELECT COUNT(*) FROM RCAPROPS WHERE (RcaCtlPort=" & Port & ")"
                If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Obtains control multicast address and port using RCAPROPS values.
    ''' </summary>
    ''' <param name="Addr">Multicast address.</param>
    ''' <param name="Port">Port number.</param>
    ''' <returns>True on success, false on error.</returns>
    Public Function RCAProps_GetActiveCtl(ByRef Addr As String, ByRef Port As Integer) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            'Pull all entries from RCAPROPS table
            SqlStr = "SELECT DISTINCT RcaCtlMcast, RcaCtlPort FROM RCAPROPS"
            ' DISTINCT collapses boxes that share the same address and port. Exactly one row means
            ' every box uses the same control pair. No rows, or two boxes on different ports (two
            ' rows), return false.
            Using CtlCenterTable As DataTable = FillDataTable("RCAPROPS", SqlStr)
                Dim Dr As DataRow

                'Get the only entry and exit
                If CtlCenterTable.Rows.Count = 1 Then
                    Dr = CtlCenterTable.Rows(0)
                    Addr = CStr(Dr.Item("RcaCtlMcast"))
                    Port = CInt(Dr.Item("RcaCtlPort"))
                    RetVal = True
                End If

            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' This runs on every failure path, including exceptions, so callers never get stale or
            ' partial values. Addr becomes empty and Port becomes 0.
            If Not RetVal Then
                Addr = String.Empty : Port = 0
            End If
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Obtains record in RCAPROPS table using given MacNum.
    ''' </summary>
    ''' <param name="MacNum">Mac address of box.</param>
    ''' <param name="PropsRec">Record to fill in.</param>
    ''' <returns>True on success, false on any error.</returns>
    Public Function RCAProps_GetItem(ByVal MacNum As String, ByRef PropsRec As dbRCAProps) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            SqlStr = "SELECT * FROM RCAPROPS WHERE (MacNum='" & FixString(MacNum) & "')"
            Using PropsTable As DataTable = FillDataTable("RCAPROPS", SqlStr)
                Dim Dr As DataRow

                'Get the RCAPROPS record with given MacNum
                If PropsTable.Rows.Count > 0 Then
                    Dr = PropsTable.Rows(0)
                    ' PropsRec is replaced only when a row is found; otherwise the caller's record
                    ' is left as passed. It is replaced before the column conversions, so a
                    ' conversion error leaves a partly filled record together with a false return.
                    PropsRec = New dbRCAProps
                    PropsRec.MacNum = CStr(Dr.Item("MacNum"))
                    PropsRec.UseMainNetMask = CBool(Dr.Item("UseMainNetMask"))
                    PropsRec.UseMainGateway = CBool(Dr.Item("UseMainGateway"))
                    PropsRec.RcaCtlMcast = CStr(Dr.Item("RcaCtlMcast"))
                    PropsRec.RcaCtlPort = CInt(Dr.Item("RcaCtlPort"))
                    PropsRec.RcaScanPort = CInt(Dr.Item("RcaScanPort"))
                    PropsRec.OWMcast = CStr(Dr.Item("OWMcast"))
                    PropsRec.OWPort = CInt(Dr.Item("OWPort"))
                    PropsRec.HFPort = CInt(Dr.Item("HFPort"))
                    PropsRec.PreAnnLen = CInt(Dr.Item("PreAnnLen"))
                    PropsRec.HFGainToSpkr = CInt(Dr.Item("HFGainToSpkr"))
                    PropsRec.HFGainFromSpkr = CInt(Dr.Item("HFGainFromSpkr"))
                    PropsRec.HFGainPrivacy = CInt(Dr.Item("HFGainPrivacy"))
                    PropsRec.HFGainPreAnn = CInt(Dr.Item("HFGainPreAnn"))
                    PropsRec.HFGainConf = CInt(Dr.Item("HFGainConf"))
                    PropsRec.OWGainToSpkr = CInt(Dr.Item("OWGainToSpkr"))
                    PropsRec.OWGainPreAnn = CInt(Dr.Item("OWGainPreAnn"))
                    RetVal = True
                End If

            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Checks whether given hidden network multicast address is in use.
    ''' </summary>
    ''' <param name="Addr">Multicast address.</param>
    ''' <returns>True if address is already in use, false on error or if not in use.</returns>
    Public Function RCAProps_HiddenAddrInUse(ByVal Addr As String) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            ' Only OWMcast is compared here; RcaCtlMcast is checked separately. An empty address
            ' returns false without a query.
            If Len(Addr) > 0 Then
                SqlStr = "SELECT COUNT(*) FROM RCAPROPS WHERE (OWMcast='" & FixString(Addr) & "')"
                If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Checks Port against the RcaScanPort, OWPort and HFPort columns of every box; RcaCtlPort is
    ''' not included. A zero or negative port returns false without a query.
    ''' </summary>
    Public Function RCAProps_HiddenPortInUse(ByVal Port As Integer) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            'Look for selected port in all three network port data fields in RCAPROPS table
            If Port > 0 Then
                SqlStr = "SELECT COUNT(*) FROM RCAPROPS WHERE (RcaScanPort=" & Port & ") OR (OWPort=" & Port & ") OR (HFPort=" & Port & ")"
                If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Updates control multicast and port values for a given box.
    ''' </summary>
    ''' <param name="MacNum">Mac address of box being tested.</param>
    ''' <param name="MCast">Multicast address.</param>
    ''' <param name="Port">Port number.</param>
    ''' <returns>True on success, false on error.</returns>
    Public Function RCAProps_UpdateCtlVals(ByVal MacNum As String, ByVal MCast As String, ByVal Port As Integer) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try

            RetVal = False

            'Update values
            SqlStr = "UPDATE RCAPROPS SET RcaCtlMcast='" & FixString(MCast) & "', RcaCtlPort=" & Port &
                " WHERE (MacNum='" & FixString(MacNum) & "')"
            ' Succeeds only when exactly one row for MacNum is updated. An unknown MacNum returns
            ' false.
            If PerformCommand(SqlStr) = 1 Then RetVal = True

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

#End Region

#Region "Methods for RELAYCONTROLDATA table"

    ''' <summary>
    ''' Adds record to RELAYGROUP table.
    ''' </summary>
    ''' <param name="GroupRec">Record of values to add.</param>
    ''' <returns>True on success, false on any failure.</returns>
    Public Function RelayGroup_Add(ByVal GroupRec As dbControlGroup) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            SqlStr = "INSERT INTO RELAYGROUP ([DialCode], [GroupName]) VALUES ('" & FixString(GroupRec.DialCode) & "', '" & FixString(GroupRec.GroupName) & "')"
            ' Succeeds only when exactly one row is inserted.
            If PerformCommand(SqlStr) = 1 Then RetVal = True

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Goes through grounp entries for an MCUC 400 box and makes sure they are valid for network.
    ''' </summary>
    ''' <param name="MacNum">Box MAC address.</param>
    ''' <param name="EntryRecs">Records to check.</param>
    ''' <param name="NeedsUpdate">Set to true when user must update database.</param>
    ''' <returns>True on success, false on error.</returns>
    ''' <remarks>This should be called on database startup.</remarks>
    Public Function RelayGroup_AddForBoxOnLoad(ByVal MacNum As String, ByVal EntryRecs As List(Of dbControlGroup),
                                               ByRef NeedsUpdate As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = True
            ' NeedsUpdate is cleared first so that it reflects only this call, including calls
            ' that return false.
            NeedsUpdate = False

            Dim HasCfgEntries As Boolean = False
            Dim AddToGroupTable As Boolean = False
            Dim AddToGroupEntryTable As Boolean = False
            Dim ReportCfgChanged As Boolean = False
            If EntryRecs IsNot Nothing AndAlso EntryRecs.Count > 0 Then HasCfgEntries = True

            'First, determine which groups have members in RELAYGROUPMEMS table
            Dim MemGroups As HashSet(Of String) = Nothing
            ' MemGroups starts as the dial codes that have members in RELAYGROUPMEMS. Each dial
            ' code the box reports is removed below. Whatever remains afterwards is a group with
            ' local members that the box did not report, and that sets NeedsUpdate.
            If Not RelayGroupMems_GetGroupsWithMems(MemGroups) = True Then
                RetVal = False

                'No config entries, update the control box if there are groups with entries
            ElseIf Not HasCfgEntries Then
                ' When the box reports no groups, nothing is written locally. The box needs
                ' updating only if local groups have members to send to it.
                If MemGroups.Count > 0 Then NeedsUpdate = True

            Else

                'Open the RELAYGROUP table
                SqlStr = "SELECT * FROM RELAYGROUP ORDER BY DialCode"
                Using GroupTable As New DataTable("RELAYGROUP")
                    Using GroupDapter As DbDataAdapter = GetDbDataAdapter(SqlStr)
                        GroupDapter.FillSchema(GroupTable, SchemaType.Source)
                        GroupDapter.Fill(GroupTable)

                        'Open and fill RELAYGROUPENTRY table
                        SqlStr = "SELECT * FROM RELAYGROUPENTRY WHERE (MacNum='" & FixString(MacNum) & "')"
                        Using EntryTable As New DataTable("RELAYGROUPENTRY")
                            Using EntryDapter As DbDataAdapter = GetDbDataAdapter(SqlStr)
                                Dim Dr As DataRow
                                Dim DaRows() As DataRow
                                Dim GroupExists As Boolean
                                Dim EntryGrpName As String
                                EntryDapter.FillSchema(EntryTable, SchemaType.Source)
                                EntryDapter.Fill(EntryTable)

                                For Each GroupRec As dbControlGroup In EntryRecs
                                    GroupExists = False

                                    'Store selected record's data
                                    Dim TmpDialCode As String = GroupRec.DialCode
                                    Dim TmpGroupName As String = GroupRec.GroupName

                                    'Check for selected DialCode in RELAYGROUPMEMS table
                                    '(if yes, remove from hashset)
                                    If MemGroups.Remove(TmpDialCode) Then
                                        GroupExists = True

                                        'Not found in hashset, but group may still have members
                                    ElseIf GroupRec.NumMembers > 0 Then
                                        GroupExists = True
                                    End If

                                    'Make entry for group name in RELAYGROUP table
                                    DaRows = Nothing : SqlStr = "DialCode='" & TmpDialCode & "'"
                                    ' DataTable.Select also returns rows added earlier in this
                                    ' loop, so a dial code repeated in EntryRecs is added to
                                    ' RELAYGROUP only once.
                                    DaRows = GroupTable.Select(SqlStr)
                                    If DaRows.Length = 0 Then
                                        'Need to add to RELAYGROUP table
                                        Dr = GroupTable.NewRow
                                        Dr.Item("DialCode") = TmpDialCode : Dr.Item("GroupName") = TmpGroupName
                                        GroupTable.Rows.Add(Dr)
                                        AddToGroupTable = True

                                        'Set a flag to see if we need to report config changed to control box
                                        If GroupExists Then ReportCfgChanged = True
                                    Else
                                        'Names don't match, so need to update with value from MCUC 400
                                        Dr = DaRows(0) : EntryGrpName = CStr(Dr.Item("GroupName"))
                                        ' The binary comparison is case-sensitive, so names that
                                        ' differ only in letter case count as a mismatch and go
                                        ' through the branches below.
                                        If StrComp(EntryGrpName, TmpGroupName, CompareMethod.Binary) <> 0 Then
                                            'If group name field was blank in RELAYGROUP table but not in RELAYGROUPENTRY table,
                                            'update the group name and set a flag to report config changed to control box
                                            If Len(EntryGrpName) = 0 And Len(TmpGroupName) > 0 Then
                                                Dr.Item("GroupName") = TmpGroupName
                                                AddToGroupTable = True
                                                If GroupExists Then ReportCfgChanged = True

                                                'If group name field has a value in RELAYGROUP table but has no value in RELAYGROUPENTRY table, then
                                                'set the need update flag to when returning to config to get the changes back into the control box
                                            ElseIf Len(EntryGrpName) > 0 And Len(TmpGroupName) = 0 Then
                                                If GroupExists Then NeedsUpdate = True
                                            Else
                                                'There was actually a group name mismatch, so set flag to update group name fields when user returns to config page
                                                'First see if there already is an entry in RELAYGROUPENTRY table for this record
                                                DaRows = Nothing : SqlStr = "(MacNum='" & FixString(MacNum) & "') AND (DialCode='" & TmpDialCode & "')"
                                                DaRows = EntryTable.Select(SqlStr)
                                                ' At most one conflict row is kept per MacNum and
                                                ' DialCode. EntryTable holds this box's existing
                                                ' rows, so a conflict recorded on an earlier load is
                                                ' not inserted again.
                                                If DaRows.Length = 0 Then
                                                    'Need to add to RELAYGROUPENTRY table
                                                    Dr = EntryTable.NewRow
                                                    Dr.Item("MacNum") = MacNum : Dr.Item("DialCode") = TmpDialCode : Dr.Item("GroupName") = TmpGroupName
                                                    EntryTable.Rows.Add(Dr)
                                                    AddToGroupEntryTable = True
                                                    NeedsUpdate = True
                                                Else
                                                    'Already in table, don't need to add again
                                                End If
                                            End If
                                        Else
                                            'Names match, so don't need to update anything
                                        End If
                                    End If
                                Next

                                'Save changes to tables if needed
                                If AddToGroupTable Then
                                    ' Both commands are built because one pass may add new group
                                    ' rows and also rename existing ones.
                                    Using GroupBuilder As DbCommandBuilder = GetDbCommandBuilder(GroupDapter)
                                        GroupDapter.InsertCommand = GroupBuilder.GetInsertCommand()
                                        GroupDapter.UpdateCommand = GroupBuilder.GetUpdateCommand()
                                        PerformUpdate(GroupDapter, GroupTable)
                                    End Using
                                End If
                                If AddToGroupEntryTable Then
                                    ' Only an insert command is needed, since the loop never
                                    ' changes existing RELAYGROUPENTRY rows.
                                    Using EntryBuilder As DbCommandBuilder = GetDbCommandBuilder(EntryDapter)
                                        EntryDapter.InsertCommand = EntryBuilder.GetInsertCommand()
                                        PerformUpdate(EntryDapter, EntryTable)
                                    End Using
                                End If

                                'Need to update box if anything left in HashSet (these groups need to be added to the box)
                                If MemGroups.Count > 0 Then NeedsUpdate = True

                                'If needed, report configuration changed to Relay Control Data on the home tab
                                If ReportCfgChanged Then Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ControlGroups)

                            End Using
                        End Using
                    End Using
                End Using

            End If

            Return RetVal

        Catch ex As Exception
            ' An exception partway through can leave NeedsUpdate already set, and RELAYGROUP
            ' changes already saved if its update had run.
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Checks whether any record in RELAYGROUP table has no members in RELAYGROUPMEMS table.
    ''' </summary>
    ''' <returns>True if any group has no members, false if not or on any failure.</returns>
    Public Function RelayGroup_AnyEmpty() As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            'Look for any groups referenced in RELAYGROUP table that have no entries in RELAYGROUPMEMS
            SqlStr = "SELECT COUNT(*) FROM RELAYGROUP AS A WHERE (NOT EXISTS (SELECT B.DialCode FROM RELAYGROUPMEMS AS B WHERE (B.DialCode=A.DialCode)))"
            ' True when at least one RELAYGROUP row has no RELAYGROUPMEMS row with the same
            ' DialCode. An empty RELAYGROUP table returns false.
            If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Checks if there are any entries in table RELAYGROUPENTRY.
    ''' This table contains entries for group codes that are deleted or renamed on
    ''' the control box but not returned by a form upload.
    ''' </summary>
    ''' <returns>True if any records found, false if not or on error.</returns>
    Public Function RelayGroup_DataConflictsExist() As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            RetVal = False

            'Look for records in table
            SqlStr = "SELECT COUNT(*) FROM RELAYGROUPENTRY"
            ' Counts conflict rows for all boxes, not for a single MacNum.
            If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Deletes all records from relay control tables on the control box.
    ''' These are the RELAYGROUP, RELAYGROUPMEMS and RELAYGROUPENTRY tables.
    ''' </summary>
    ''' <param name="AnyRemoved">Returns true if any records were deleted, false if not.</param>
    ''' <returns>True on succcess, false on any failure.</returns>
    ''' <remarks>RELAYGROUPENTRY may contain entries to delete from the control box.
    ''' No need to worry about deleting these entries.</remarks>
    Public Function RelayGroup_DeleteAll(ByRef AnyRemoved As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            AnyRemoved = False

            'Clear the entry table
            SqlStr = "DELETE FROM RELAYGROUPENTRY"
            ' Entry rows are cleared first and their count is ignored, so AnyRemoved reports only
            ' member or group rows removed. Each delete is a separate command. If a later one
            ' throws, the earlier deletes stay done and false is returned.
            PerformCommand(SqlStr)

            'Clear the member table
            SqlStr = "DELETE FROM RELAYGROUPMEMS"
            If PerformCommand(SqlStr) > 0 Then AnyRemoved = True

            'Clear the group table
            SqlStr = "DELETE FROM RELAYGROUP"
            If PerformCommand(SqlStr) > 0 Then AnyRemoved = True

            RetVal = True
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a record from relay control tables on the control box.
    ''' These are the RELAYGROUP, RELAYGROUPMEMS and RELAYGROUPENTRY tables.
    ''' </summary>
    ''' <param name="DialCode">Dial Code of group to remove.</param>
    ''' <param name="AnyRemoved">Returns true if record was deleted, false if not.</param>
    ''' <returns>True on success, false on any failure.</returns>
    ''' <remarks>RELAYGROUPENTRY may contain entry to delete from control box.
    ''' No need to worry about deleting the entry.</remarks>
    Public Function RelayGroup_Delete(ByVal DialCode As String, ByRef AnyRemoved As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim SqlStr As String

        Try
            AnyRemoved = False

            'Clear from the entry table
            SqlStr = "DELETE FROM RELAYGROUPENTRY WHERE (DialCode='" & FixString(DialCode) & "')"
            ' Entry rows for this dial code are removed without affecting AnyRemoved. As in
            ' DeleteAll, a failure in a later step leaves the earlier deletes in place.
            PerformCommand(SqlStr)

            'Clear from the member table
            SqlStr = "DELETE FROM RELAYGROUPMEMS WHERE (DialCode='" & FixString(DialCode) & "')"
            If PerformCommand(SqlStr) > 0 Then AnyRemoved = True

            'Clear from the group table
            SqlStr = "DELETE FROM RELAYGROUP WHERE (DialCode='" & FixString(DialCode) & "')"
            If PerformCommand(SqlStr) > 0 Then AnyRemoved = True

            RetVal = True
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns a true value if group exists.
    ''' </summary>
    ''' <param name="DialCode">Dial code to look for.</param>
    ''' <returns>True if group exists, false if group is not in table or on error.</returns>
    Public Function RelayGroup_Exists(ByVal DialCode As String) As Boolean

        Dim RetVal, Done As Boolean
        Dim SqlStr As String

        Try
            Done = False : RetVal = False

            'No length, exit
            If Len(DialCode) = 0 Then Done = True

            'Look for selected DialCode in both RELAYGROUP and RELAYGROUPENTRY tables
            If Not Done Then
                ' The UNION means a dial code found only in RELAYGROUPENTRY, as a recorded
                ' conflict, also counts as existing.
                SqlStr = "SELECT DISTINCT A.DialCode FROM RELAYGROUP AS A WHERE (A.DialCode='" & FixString(DialCode) &
                         "') UNION SELECT DISTINCT B.DialCode FROM RELAYGROUPENTRY AS B WHERE (B.DialCode='" & FixString(DialCode) & "')"
                Dim ExistsStr As String = ExecuteStrQuery(SqlStr)
                If ExistsStr.Length > 0 Then RetVal = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

#End Region

#End Region

End Class
