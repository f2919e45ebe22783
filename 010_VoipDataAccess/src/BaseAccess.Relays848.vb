' Reads and updates relay settings in two tables: RELAYS holds standard relays and RELAYS848 holds
' relays numbered per device, both keyed by MacNum. Most methods build SQL text, with FixString
' wrapping text values, and run it through PerformCommand or FillDataTable. The update methods
' report through a ByRef RecsChanged flag whether any row was written, and return False only when
' an exception was caught and traced. The synch methods copy a door time from PROPERTIES and a
' relay tone from SIP channel 0 into FollowDTMF relays that have none yet, and
' Relays_SynchDoorUnlockValues runs both. Relays848_GetAllForMap joins relays with channel 0 dial
' codes to produce code-map entries.
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports System.Data.Common

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "RELAYS"

    ''' <summary>
    ''' Empties the relay tone on every RELAYS row of the device. The RelayTone &lt;&gt; ''
    ''' condition keeps rows that are already empty out of the affected count, so RecsChanged is
    ''' True only when at least one tone was actually removed.
    ''' </summary>
    Public Function Relays_ResetRelayTone(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim DBCmd As String = "UPDATE RELAYS " &
                "SET " &
                    "RelayTone=''" &
                " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "(RelayTone <> '')"
            If PerformCommand(DBCmd) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the function of relay 0 on each device picked by the RelayCtlReset device condition,
    ''' using that device's RelayCtl property: RelayCtl 0 selects function 1 and RelayCtl 1 selects
    ''' function 0. The rows are edited in memory and written back in one adapter update. Returns
    ''' False when no condition could be built or an exception occurs.
    ''' </summary>
    Public Function Relays_PerformRelayCtlReset() As Boolean
        Dim DBCmd As String
        Dim RetVal As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim RelayCtl As Integer
        Dim NewFunction As Integer
        Dim Conds As String
        Dim Changed As Boolean
        Dim FindKeys(1) As Object
        Dim RelayRow As DataRow

        Try
            RetVal = True
            Changed = False

            ' DevConds_Build gets the alias "B" because the query below joins BOXES under that
            ' alias. An empty result means there is nothing to select, so the method returns False
            ' without querying.
            Conds = DevConds_Build(New DevConditionParams("B", DevConditionTypes.RelayCtlReset))
            If Conds.Length = 0 Then
                RetVal = False
            Else
                DBCmd = "SELECT P.*, B.DevType " &
                    "FROM PROPERTIES AS P INNER JOIN BOXES AS B ON P.MacNum=B.MacNum " &
                    "WHERE " & Conds
                Using PropsTable As DataTable = FillDataTable("PROPERTIES", DBCmd, True)
                    If PropsTable.Rows.Count > 0 Then
                        ' Only relay 0 rows are loaded. FillSchema must run before Fill so the
                        ' table gets the source primary key; Rows.Find below needs it, and the two
                        ' values passed to Find must match that key's columns in order (MacNum,
                        ' then relay number 0).
                        DBCmd = "SELECT * FROM RELAYS WHERE RelayNum=0"
                        Using RelayTable As New DataTable("RELAYS")
                            Using Adapter As DbDataAdapter = GetDbDataAdapter(DBCmd)
                                Adapter.FillSchema(RelayTable, SchemaType.Source)
                                Adapter.Fill(RelayTable)
                                If RelayTable.Rows.Count > 0 Then
                                    For Each PropRow As DataRow In PropsTable.Rows
                                        MacNum = CStr(PropRow("MacNum"))
                                        DevType = CInt(PropRow("DevType"))
                                        RelayCtl = CInt(PropRow("RelayCtl"))

                                        FindKeys(0) = MacNum
                                        FindKeys(1) = 0
                                        RelayRow = RelayTable.Rows.Find(FindKeys)
                                        If RelayRow IsNot Nothing Then
                                            ' Worked case: RelayCtl 0 with a current function of 0
                                            ' gives NewFunction 1, which differs from 0. If the
                                            ' device type is valid, uses the standard relay style,
                                            ' and lists 1 among its relay functions, the row's
                                            ' function becomes 1.
                                            Dim CurFunction As Integer = CInt(RelayRow("function"))
                                            If RelayCtl = 0 Then
                                                NewFunction = 1
                                            ElseIf RelayCtl = 1 Then
                                                NewFunction = 0
                                            End If

                                            ' AndAlso short-circuits, so DEVINFO(DevType) is only
                                            ' indexed after IsValidDevice has accepted the type.
                                            ' Rows whose function already matches, or whose device
                                            ' cannot take the new function, are left untouched.
                                            If CurFunction <> NewFunction AndAlso
                                                DEVINFO.IsValidDevice(DevType) AndAlso
                                                DEVINFO(DevType).RelayStyle = RelayStyles.Standard AndAlso
                                                VoipDeviceInfo.DeviceInfo.GetRelayFunctions(CType(DevType, DeviceTypes), Nothing).Contains(NewFunction) Then
                                                RelayRow("function") = NewFunction
                                                Changed = True
                                            End If
                                        End If
                                    Next

                                    ' The adapter is only written to when some row was modified.
                                    ' The command builder derives the UPDATE statement from the
                                    ' adapter's select and the loaded key, and PerformUpdate sends
                                    ' the modified rows.
                                    If Changed Then
                                        Using CmdBuilder As DbCommandBuilder = GetDbCommandBuilder(Adapter)
                                            Adapter.UpdateCommand = CmdBuilder.GetUpdateCommand()
                                            PerformUpdate(Adapter, RelayTable)
                                        End Using
                                    End If
                                End If
                            End Using
                        End Using
                    End If
                End Using
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets ScheduleEnable on the device's relays. The BoolCond clause selects only rows that
    ''' currently hold the opposite value, so RecsChanged reflects real changes.
    ''' </summary>
    Public Function Relays_SetScheduleEnable(ByVal MacNum As String, ByVal SchedFunction As Integer, ByVal IsEnabled As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim DBCmd As String = "UPDATE RELAYS " &
                "SET " &
                    "ScheduleEnable=" & FixBool(IsEnabled) &
                " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    BoolCond("ScheduleEnable", Not IsEnabled)
            ' Enabling is limited to relays whose function equals SchedFunction, while disabling
            ' applies to every relay of the device whatever its function. Example: IsEnabled True
            ' with SchedFunction 3 enables only disabled rows with function 3.
            If IsEnabled Then
                DBCmd &= " AND ([function]=" & SchedFunction & ")"
            End If
            If PerformCommand(DBCmd) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the relay tone synch and then the door time synch. The second one runs even if the
    ''' first fails, and the result is False if either reports failure.
    ''' </summary>
    Public Function Relays_SynchDoorUnlockValues(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As VoipDeviceInfo.FeatureSet, ByVal VersObj As Version) As Boolean
        Try
            Dim RetVal As Boolean = True

            If Not Relays_SynchRelayToneToSIP(MacNum, DevType, FeatSet, VersObj) Then
                RetVal = False
            End If
            If Not Relays_SynchDoorTimeToProps(MacNum, DevType, FeatSet, VersObj) Then
                RetVal = False
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the door time from the device's PROPERTIES record to its FollowDTMF relays. Returns
    ''' True when the device does not qualify and nothing is written. Returns False only when an
    ''' exception occurs, including one raised while looking up DEVINFO.
    ''' </summary>
    Public Function Relays_SynchDoorTimeToProps(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As VoipDeviceInfo.FeatureSet, ByVal VersObj As Version) As Boolean
        Dim DBCmd As String
        Dim RetVal As Boolean
        Dim DoorTime As Integer
        Dim PropRec As dbProperties = Nothing

        Try
            RetVal = True

            ' The checks short-circuit in order, so Properties_GetItem, which fills PropRec by
            ' reference, is only called for devices with standard relays that use a local door
            ' time and support the door time feature at VersObj.
            If DEVINFO(DevType).RelayStyle = RelayStyles.Standard AndAlso
                DEVINFO(DevType).UseLocalDoorTime(FeatSet, VersObj) AndAlso
                DEVINFO(DevType).DoorTime.HasFeature(VersObj) AndAlso
                Properties_GetItem(PropRec, MacNum) Then

                DoorTime = PropRec.DoorTime
                ' Only times from 1 to 99 are copied. For example, a property value of 5 is
                ' written to the qualifying relays, while 0 or 120 writes nothing.
                If DoorTime >= 1 And DoorTime <= 99 Then
                    ' Only FollowDTMF relays that have no door time yet (0 or below) take the
                    ' value. Times already set on a relay are kept.
                    DBCmd = "UPDATE RELAYS " &
                        "SET " &
                            "DoorTime=" & DoorTime &
                        " WHERE " &
                            "(MacNum='" & FixString(MacNum) & "') AND " &
                            "(DoorTime <= 0) AND " &
                            "([function]=" & CInt(RelayFuncsStnd.FollowDTMF) & ")"
                    ' The affected row count is not examined; this method has no RecsChanged
                    ' output.
                    PerformCommand(DBCmd)
                End If
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Copies the relay tone of SIP channel 0 to the device's FollowDTMF relays that have an empty
    ''' tone. The device must use standard relays and a local relay tone, have full SIP level, and
    ''' support SIP settings at VersObj. Returns False only on an exception.
    ''' </summary>
    Public Function Relays_SynchRelayToneToSIP(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As VoipDeviceInfo.FeatureSet, ByVal VersObj As Version) As Boolean
        Dim DBCmd As String
        Dim RetVal As Boolean
        Dim RelayTone As String
        Dim SIPRec As dbSIPChannel = Nothing

        Try
            RetVal = True

            If DEVINFO(DevType).RelayStyle = RelayStyles.Standard AndAlso
                DEVINFO(DevType).UseLocalRelayTone(FeatSet, VersObj) AndAlso
                DEVINFO(DevType).SIPLevel = SIPLevels.Full AndAlso
                DEVINFO(DevType).SIPSettings.HasFeature(VersObj) AndAlso
                SIPChannels_GetItem(SIPRec, MacNum, 0) Then

                RelayTone = SIPRec.RelayTone
                ' A blank or whitespace-only tone is skipped so that no empty value is written.
                ' The RelayTone='' condition keeps tones already set on individual relays.
                If Not String.IsNullOrWhiteSpace(RelayTone) Then
                    DBCmd = "UPDATE RELAYS " &
                        "SET " &
                            "RelayTone='" & FixString(RelayTone) & "'" &
                        " WHERE " &
                            "(MacNum='" & FixString(MacNum) & "') AND " &
                            "(RelayTone='') AND " &
                            "([function]=" & CInt(RelayFuncsStnd.FollowDTMF) & ")"
                    PerformCommand(DBCmd)
                End If
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Inserts each record with one reused parameterized command. The ? markers bind by position,
    ''' so parameters are cleared and re-added for each record in the same order as the column list.
    ''' A Nothing or empty list does nothing and returns True.
    ''' </summary>
    Public Function Relays848_Add(ByVal RelayRecs As List(Of dbRelay848)) As Boolean
        Dim DBCmd As String
        Dim RetVal As Boolean
        Dim Rec As dbRelay848

        Try
            RetVal = True

            If RelayRecs IsNot Nothing AndAlso RelayRecs.Count > 0 Then
                DBCmd = "INSERT INTO RELAYS848 " &
                    "([MacNum], [RelayNum], [Description], [DefState], [FollowCode], [FollowRelay], [MonitorInterval], [FollowFormat], [BlinkRate], [BlinkOn], [SIPActiveTime], [VPHActiveTime], [BaseActiveTime], [CtlMode], [DeactivateMode]) " &
                    "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Using Cmd As DbCommand = GetDbCommand(DBCmd)
                    For Each Rec In RelayRecs
                        Cmd.Parameters.Clear()
                        Cmd.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                        Cmd.Parameters.Add(GetDbParameter("@RelayNum", Rec.RelayNum))
                        Cmd.Parameters.Add(GetDbParameter("@Description", Rec.Description))
                        Cmd.Parameters.Add(GetDbParameter("@DefState", Rec.DefState))
                        Cmd.Parameters.Add(GetDbParameter("@FollowCode", Rec.FollowCode))
                        Cmd.Parameters.Add(GetDbParameter("@FollowRelay", Rec.FollowRelay))
                        Cmd.Parameters.Add(GetDbParameter("@MonitorInterval", Rec.MonitorInterval))
                        Cmd.Parameters.Add(GetDbParameter("@FollowFormat", Rec.FollowFormat))
                        Cmd.Parameters.Add(GetDbParameter("@BlinkRate", Rec.BlinkRate))
                        Cmd.Parameters.Add(GetDbParameter("@BlinkOn", Rec.BlinkOn))
                        Cmd.Parameters.Add(GetDbParameter("@SIPActiveTime", Rec.SIPActiveTime))
                        Cmd.Parameters.Add(GetDbParameter("@VPHActiveTime", Rec.VPHActiveTime))
                        Cmd.Parameters.Add(GetDbParameter("@BaseActiveTime", Rec.BaseActiveTime))
                        Cmd.Parameters.Add(GetDbParameter("@CtlMode", Rec.CtlMode))
                        Cmd.Parameters.Add(GetDbParameter("@DeactivateMode", Rec.DeactivateMode))
                        ' Any insert that does not affect exactly one row sets the result to
                        ' False, but the loop still goes on with the remaining records. An
                        ' exception, by contrast, ends the loop at that record.
                        If PerformCommand(Cmd) <> 1 Then
                            RetVal = False
                        End If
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
    ''' Removes every RELAYS848 row of the device. RecsChanged is True only if at least one row
    ''' existed.
    ''' </summary>
    Public Function Relays848_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim DBCmd As String = "DELETE FROM RELAYS848 " &
                "WHERE " &
                    "(MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(DBCmd) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps relay numbers 0 through NumRelays-1 and deletes the rest. Example: NumRelays 4 deletes
    ''' relays 4, 5 and above, and NumRelays 0 deletes all relays of the device.
    ''' </summary>
    Public Function Relays848_DeleteExtra(ByVal MacNum As String, ByVal NumRelays As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim DBCmd As String = "DELETE FROM RELAYS848 " &
                "WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "(RelayNum >= " & NumRelays & ")"
            If PerformCommand(DBCmd) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a new dictionary keyed by relay number, filled in ascending relay order. On an
    ''' exception the method returns False, and the dictionary may hold the rows read before the
    ''' failure. A NULL column fails its CStr or CInt conversion, and a repeated relay number fails
    ''' Dictionary.Add; both end in that path.
    ''' </summary>
    Public Function Relays848_GetAll(ByRef RelayRecs As Dictionary(Of Integer, dbRelay848), ByVal MacNum As String) As Boolean
        Dim DBCmd As String
        Dim RetVal As Boolean = False
        Dim RelayNum As Integer
        Dim Row As DataRow
        Dim Rec As dbRelay848

        Try
            RelayRecs = New Dictionary(Of Integer, dbRelay848)

            DBCmd = "SELECT * FROM RELAYS848 " &
                "WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') " &
                "ORDER BY RelayNum"
            Using Tbl As DataTable = FillDataTable("RELAYS848", DBCmd)
                For Each Row In Tbl.Rows
                    Rec = New dbRelay848
                    RelayNum = CInt(Row("RelayNum"))
                    Rec.MacNum = CStr(Row("MacNum"))
                    Rec.RelayNum = RelayNum
                    Rec.Description = CStr(Row("Description"))
                    Rec.DefState = CStr(Row("DefState"))
                    Rec.FollowCode = CStr(Row("FollowCode"))
                    Rec.FollowRelay = CInt(Row("FollowRelay"))
                    ' FollowFormat is stored as an integer and converted to the CodeMapFormats
                    ' enum.
                    Rec.FollowFormat = CType(CInt(Row("FollowFormat")), CodeMapFormats)
                    Rec.MonitorInterval = CInt(Row("MonitorInterval"))
                    Rec.BlinkRate = CInt(Row("BlinkRate"))
                    Rec.BlinkOn = CStr(Row("BlinkOn"))
                    Rec.SIPActiveTime = CInt(Row("SIPActiveTime"))
                    Rec.VPHActiveTime = CInt(Row("VPHActiveTime"))
                    Rec.BaseActiveTime = CInt(Row("BaseActiveTime"))
                    Rec.CtlMode = CInt(Row("CtlMode"))
                    Rec.DeactivateMode = CInt(Row("DeactivateMode"))
                    RelayRecs.Add(RelayNum, Rec)
                Next
                RetVal = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds one code-map entry per RELAYS848 row whose device has a non-empty dial code on
    ''' channel 0. Entries are sorted by dial code, then relay number, then description. When
    ''' IgnoreFollow is True, relays that follow something (FollowCode other than 'OFF') are left
    ''' out.
    ''' </summary>
    Public Function Relays848_GetAllForMap(ByVal IgnoreFollow As Boolean, ByRef MapRecs As List(Of dbCodeMap)) As Boolean
        Dim RetVal As Boolean = False

        Try
            MapRecs = New List(Of dbCodeMap)

            Dim DBCmd As String = "SELECT R.*, C.dialcode " &
                "FROM RELAYS848 AS R INNER JOIN CHANNELS AS C ON R.MacNum=C.MacNum " &
                "WHERE " &
                    "(C.Channel=0) AND " &
                    "(C.DialCode <> '') "
            ' Each fragment ends with a space so the appended AND and ORDER BY clauses stay
            ' separate words in the SQL.
            If IgnoreFollow Then
                DBCmd &= "AND (R.FollowCode='OFF') "
            End If
            DBCmd &= "ORDER BY C.dialcode, R.RelayNum, R.Description"

            Dim Row As DataRow
            Dim MapRec As dbCodeMap
            Using Tbl As DataTable = FillDataTable("RELAYS848", DBCmd)
                For Each Row In Tbl.Rows
                    MapRec = New dbCodeMap
                    MapRec.MapFormat = CodeMapFormats.Relay848
                    MapRec.MacNum = CStr(Row("MacNum"))
                    MapRec.Index = CInt(Row("RelayNum"))
                    MapRec.DialCode = CStr(Row("dialcode"))
                    MapRec.Description = CStr(Row("Description"))
                    MapRecs.Add(MapRec)
                Next
                RetVal = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' On failure the Finally block empties the list, so a caller never receives a
            ' partially filled set of entries along with False.
            If Not RetVal Then
                MapRecs.Clear()
            End If
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns a new set of the relay numbers stored for the device. The set is empty when there
    ''' are none, and the method still returns True in that case. Returns False only on an
    ''' exception.
    ''' </summary>
    Public Function Relays848_GetLoadedNums(ByVal MacNum As String, ByRef RelayNums As HashSet(Of Integer)) As Boolean
        Dim DBCmd As String
        Dim RelayNum As Integer

        Try
            RelayNums = New HashSet(Of Integer)

            DBCmd = "SELECT RelayNum FROM RELAYS848 " &
                "WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') " &
                "ORDER BY RelayNum"
            Using Tbl As DataTable = FillDataTable("RELAYS848", DBCmd)
                If Tbl.Rows.Count > 0 Then
                    For Each Row As DataRow In Tbl.Rows
                        RelayNum = CInt(Row("RelayNum"))
                        RelayNums.Add(RelayNum)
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
    ''' Fills RelayRec only when a matching row exists and only uses the first row. When no row
    ''' matches, RelayRec is left as passed in and False is returned, so callers must check the
    ''' result before using the record.
    ''' </summary>
    Public Function Relays848_GetItem(ByVal MacNum As String, ByVal RelayNum As Integer, ByRef RelayRec As dbRelay848) As Boolean
        Dim DBCmd As String
        Dim RetVal As Boolean = False

        Try
            DBCmd = "SELECT * FROM RELAYS848 " &
                "WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "(RelayNum=" & RelayNum & ")"

            Dim Row As DataRow
            Using Tbl As DataTable = FillDataTable("RELAYS848", DBCmd)
                If Tbl.Rows.Count > 0 Then
                    Row = Tbl.Rows(0)
                    RelayRec = New dbRelay848
                    RelayRec.MacNum = CStr(Row("MacNum"))
                    RelayRec.RelayNum = CInt(Row("RelayNum"))
                    RelayRec.Description = CStr(Row("Description"))
                    RelayRec.DefState = CStr(Row("DefState"))
                    RelayRec.FollowCode = CStr(Row("FollowCode"))
                    RelayRec.FollowRelay = CInt(Row("FollowRelay"))
                    RelayRec.FollowFormat = CType(CInt(Row("FollowFormat")), CodeMapFormats)
                    RelayRec.MonitorInterval = CInt(Row("MonitorInterval"))
                    RelayRec.BlinkRate = CInt(Row("BlinkRate"))
                    RelayRec.BlinkOn = CStr(Row("BlinkOn"))
                    RelayRec.SIPActiveTime = CInt(Row("SIPActiveTime"))
                    RelayRec.VPHActiveTime = CInt(Row("VPHActiveTime"))
                    RelayRec.BaseActiveTime = CInt(Row("BaseActiveTime"))
                    RelayRec.CtlMode = CInt(Row("CtlMode"))
                    RelayRec.DeactivateMode = CInt(Row("DeactivateMode"))
                    RetVal = True
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Resets the blink rate to the library default and BlinkOn to 'CLOSED'. Only rows where either
    ''' value differs are updated, so RecsChanged is True only when something actually changed.
    ''' </summary>
    Public Function Relays848_ResetBlinkVals(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim DBCmd As String = "UPDATE RELAYS848 " &
                "SET " &
                    "BlinkRate=" & VoipDeviceInfo.DefaultConstants.DEF_RELAY_BLINK_RATE & ", " &
                    "BlinkOn='CLOSED'" &
                " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "((BlinkRate <> " & VoipDeviceInfo.DefaultConstants.DEF_RELAY_BLINK_RATE & ") OR " &
                    "(BlinkOn <> 'CLOSED'))"
            If PerformCommand(DBCmd) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns off following on relays whose FollowFormat is in ResetFormats: the follow code becomes
    ''' 'OFF', the follow relay 0 and the format Unknown. An empty list issues no SQL and returns
    ''' True, and a Nothing list fails on Count and returns False.
    ''' </summary>
    Public Function Relays848_ResetFollowByFormat(ByVal MacNum As String, ByVal ResetFormats As List(Of Integer), ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            If ResetFormats.Count > 0 Then
                Dim DBCmd As String
                ' Build_FieldMatchCond turns the format list into the condition on FollowFormat
                ' that is appended after the MacNum test.
                Dim FormatCond As String = Build_FieldMatchCond("FollowFormat", ResetFormats)

                DBCmd = "UPDATE RELAYS848 " &
                    "SET " &
                        "FollowCode='OFF', " &
                        "FollowRelay=0, " &
                        "FollowFormat=" & CInt(CodeMapFormats.Unknown) &
                    " WHERE " &
                        "(MacNum='" & FixString(MacNum) & "') AND " &
                        FormatCond
                If PerformCommand(DBCmd) > 0 Then
                    RecsChanged = True
                End If
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Restores the four VPH and base activation settings to their library defaults. The WHERE
    ''' clause matches only rows where at least one of them differs, so RecsChanged is True only
    ''' when a value was changed.
    ''' </summary>
    Public Function Relays848_ResetVPHSettings(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim DBCmd As String = "UPDATE RELAYS848 " &
                "SET " &
                    "VPHActiveTime=" & VoipDeviceInfo.DefaultConstants.DEF_VPH_ACTIVATION_TIME & ", " &
                    "BaseActiveTime=" & VoipDeviceInfo.DefaultConstants.DEF_RELAY_ACTIVATION_TIME & ", " &
                    "CtlMode=" & CInt(VoipDeviceInfo.DefaultConstants.DEF_RELAY_CTL_MODE) & ", " &
                    "DeactivateMode=" & CInt(VoipDeviceInfo.DefaultConstants.DEF_RELAY_DEACTIVATE_MODE) &
                " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "((VPHActiveTime <> " & VoipDeviceInfo.DefaultConstants.DEF_VPH_ACTIVATION_TIME & ") OR " &
                    "(BaseActiveTime <> " & VoipDeviceInfo.DefaultConstants.DEF_RELAY_ACTIVATION_TIME & ") OR " &
                    "(CtlMode <> " & CInt(VoipDeviceInfo.DefaultConstants.DEF_RELAY_CTL_MODE) & ") OR " &
                    "(DeactivateMode <> " & CInt(VoipDeviceInfo.DefaultConstants.DEF_RELAY_DEACTIVATE_MODE) & "))"
            If PerformCommand(DBCmd) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one SIP activation time to every relay of the device. Rows already holding that value
    ''' are excluded, so RecsChanged signals that at least one relay actually changed.
    ''' </summary>
    Public Function Relays848_SetSIPActiveTime(ByVal MacNum As String, ByVal SIPActiveTime As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim DBCmd As String = "UPDATE RELAYS848 " &
                "SET " &
                    "SIPActiveTime=" & SIPActiveTime &
                " WHERE " &
                    "(MacNum='" & FixString(MacNum) & "') AND " &
                    "(SIPActiveTime <> " & SIPActiveTime & ")"
            If PerformCommand(DBCmd) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
