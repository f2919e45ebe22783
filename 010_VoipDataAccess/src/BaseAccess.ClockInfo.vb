' Reads and writes per-device clock settings in the CLOCKGATEWAY and CLOCKINFO tables, keyed by
' MacNum, and maintains the CODELIST table. In CODELIST, rows whose MacNum is '00-00-00-00-00-00'
' act as a shared master list, and rows carrying a device's own MacNum hold only where that device
' differs from the master. Most setters add a "some value differs" test to their WHERE clause, so
' the affected row count doubles as the change flag returned through RecsChanged. Each method
' catches its own exceptions, writes them to Trace and reports failure through its Boolean result.
' The CODELIST methods flag boxes for update whenever the master list gains or loses rows.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Vars"

#End Region

#Region "CLOCKGATEWAY_XXX"

    '----------------------------------------------------------------------------
    '	ClockGateway_GetItem
    '----------------------------------------------------------------------------
    Public Function ClockGateway_GetItem(ByVal MacNum As String, ByRef Rec As dbClockGateway) As Boolean

        Dim retval As Boolean
        Dim sql As String

        Try
            ' Starting False means a missing row, or an exception before any field is read,
            ' returns False and leaves Rec as the caller passed it.
            retval = False

            ' If several rows share the MacNum, only the first one returned is read.
            sql = "SELECT * FROM CLOCKGATEWAY WHERE (MacNum='" & FixString(MacNum) & "')"
            Using dTable As DataTable = FillDataTable("CLOCKGATEWAY", sql)

                With dTable
                    If .Rows.Count > 0 Then
                        Dim currRow As Data.DataRow
                        currRow = .Rows(0)
                        ' The caller's previous object is replaced rather than modified, so a
                        ' later failure leaves Rec holding a new, partly filled record.
                        Rec = New dbClockGateway
                        ' CStr, CBool and CInt throw on DBNull, so a NULL in any of these columns
                        ' drops into the Catch and the call returns False.
                        Rec.MacNum = CStr(currRow("MacNum"))
                        Rec.NTPDaemon = CBool(currRow("NTPDaemon"))
                        Rec.DaytimeDaemon = CBool(currRow("DaytimeDaemon"))
                        Rec.PresenceEnable = CBool(currRow("PresenceEnable"))
                        Rec.PresenceInterval = CInt(currRow("PresenceInterval"))
                        Rec.BCDEnable = CBool(currRow("BCDEnable"))
                        Rec.BCDInterval = CInt(currRow("BCDInterval"))
                        Rec.RS485Enable = CBool(currRow("RS485Enable"))
                        Rec.RS485Interval = CInt(currRow("RS485Interval"))
                        Rec.NTPCorrect = CBool(currRow("NTPCorrect"))
                        Rec.NTPHour = CInt(currRow("NTPHour"))
                        Rec.NTPMinutes = CInt(currRow("NTPMinutes"))
                        Rec.LCDTimeFormat = CInt(currRow("LCDTimeFormat"))
                        Rec.RestoreLCD = CInt(currRow("RestoreLCD"))
                        Rec.NTPSynchInt = CInt(currRow("NTPSynchInt"))
                        ' DST dates and times are kept and returned as strings exactly as stored;
                        ' nothing here parses them.
                        Rec.DSTStartDate = CStr(currRow("DSTStartDate"))
                        Rec.DSTStartTime = CStr(currRow("DSTStartTime"))
                        Rec.DSTEndDate = CStr(currRow("DSTEndDate"))
                        Rec.DSTEndTime = CStr(currRow("DSTEndTime"))
                        Rec.DSTTimeOffset = CInt(currRow("DSTTimeOffset"))
                        retval = True
                    End If
                End With
            End Using
        Catch ex As Exception
            ' Errors are logged and swallowed; callers see only the False result.
            Trace.WriteLine(ex.ToString)
        End Try

        Return retval

    End Function

    '----------------------------------------------------------------------------
    '	ClockGateway_SetDSTDates
    '----------------------------------------------------------------------------
    Public Function ClockGateway_SetDSTDates(ByVal Rec As dbClockGateway, ByRef RecsChanged As Boolean) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim RowCount As Integer

        Try
            ' Cleared first so that an exception, or a row that needs no change, still leaves
            ' RecsChanged False.
            RecsChanged = False

            ' The row matches only when at least one of the four DST fields differs. If all four
            ' stored values equal Rec's, RowCount is 0 and RecsChanged stays False; if only
            ' DSTEndTime differs, one row is rewritten and RecsChanged becomes True.
            sql = "UPDATE CLOCKGATEWAY SET DSTStartDate='" & FixString(Rec.DSTStartDate) & "', DSTStartTime='" & FixString(Rec.DSTStartTime) & "', DSTEndDate='" & FixString(Rec.DSTEndDate) & "', DSTEndTime='" & FixString(Rec.DSTEndTime) & "' WHERE (MacNum='" & FixString(Rec.MacNum) & "') AND ((DSTStartDate <> '" & FixString(Rec.DSTStartDate) & "') OR (DSTStartTime <> '" & FixString(Rec.DSTStartTime) & "') OR (DSTEndDate <> '" & FixString(Rec.DSTEndDate) & "') OR (DSTEndTime <> '" & FixString(Rec.DSTEndTime) & "'))"
            RowCount = PerformCommand(sql)
            If RowCount > 0 Then RecsChanged = True

            ' True means the statement ran, including when no row has this MacNum or nothing
            ' needed changing.
            retval = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            retval = False
        End Try

        Return retval

    End Function

    '----------------------------------------------------------------------------
    '	ClockGateway_SetNTPCorrectFlag
    '----------------------------------------------------------------------------
    Public Function ClockGateway_SetNTPCorrectFlag(ByVal MacNum As String, ByVal NTPCorrect As Boolean, ByRef RecsChanged As Boolean) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim RowCount As Integer

        Try
            RecsChanged = False

            ' The extra condition is built from the opposite of the requested value, so a row
            ' counts toward RowCount only when its flag actually flips. Setting True on a row that
            ' already holds True leaves RecsChanged False.
            sql = "UPDATE CLOCKGATEWAY SET NTPCorrect=" & FixBool(NTPCorrect) & " WHERE (MacNum='" & FixString(MacNum) & "') AND " & BoolCond("NTPCorrect", Not NTPCorrect)
            RowCount = PerformCommand(sql)
            If RowCount > 0 Then RecsChanged = True

            retval = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            retval = False
        End Try

        Return retval

    End Function

    '----------------------------------------------------------------------------
    '	ClockGateway_SetNTPCorrectVals
    '----------------------------------------------------------------------------
    Public Function ClockGateway_SetNTPCorrectVals(ByVal MacNum As String, ByVal NTPCorrect As Boolean, ByVal NTPHour As Integer, ByVal NTPMinutes As Integer, ByVal NTPSynchInt As Integer) As Boolean

        Dim retval As Boolean

        Try
            ' Receives the change flag from the full overload; this overload discards it.
            Dim Dummy As Boolean
            ' The six-argument overload catches its own errors, so this Catch only sees failures
            ' raised outside that call.
            retval = ClockGateway_SetNTPCorrectVals(MacNum, NTPCorrect, NTPHour, NTPMinutes, NTPSynchInt, Dummy)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return retval

    End Function
    Public Function ClockGateway_SetNTPCorrectVals(ByVal MacNum As String, ByVal NTPCorrect As Boolean, ByVal NTPHour As Integer, ByVal NTPMinutes As Integer, ByVal NTPSynchInt As Integer, ByRef RecsChanged As Boolean) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim RowCount As Integer

        Try
            RecsChanged = False

            ' The four values are written together, and the row is touched when any one of them
            ' differs. With stored NTPHour 2 and a request for NTPHour 3, the other values being
            ' equal, one row is updated and RecsChanged becomes True.
            sql = "UPDATE CLOCKGATEWAY SET NTPCorrect=" & FixBool(NTPCorrect) & ", NTPHour=" & NTPHour & ", NTPMinutes=" & NTPMinutes & ", NTPSynchInt=" & NTPSynchInt & " WHERE (MacNum='" & FixString(MacNum) & "') AND (" & BoolCond("NTPCorrect", Not NTPCorrect) & " OR (NTPHour <> " & NTPHour & ") OR (NTPMinutes <> " & NTPMinutes & ") OR (NTPSynchInt <> " & NTPSynchInt & "))"
            RowCount = PerformCommand(sql)
            If RowCount > 0 Then RecsChanged = True

            retval = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            retval = False
        End Try

        Return retval

    End Function

#End Region

#Region "CLOCKINFO_XXX"

    '----------------------------------------------------------------------------
    '	ClockInfo_Add
    '----------------------------------------------------------------------------
    Public Function ClockInfo_Add(ByVal Rec As dbClockInfo) As Boolean

        Dim retval As Boolean
        Dim sql As String

        Try
            retval = False

            ' The ? placeholders are positional, so the Parameters.Add calls below must stay in
            ' the same order as this column list.
            sql = "INSERT INTO CLOCKINFO ([MacNum], [ServerMode], [NTPRate], [NTPErrorRate], [MCastCtlAddr], [MCastCtlPort], [MonitorAddr], [MonitorPort], [DynNtpSetting]) VALUES (?,?,?,?,?,?,?,?,?)"

            Using cmd As DbCommand = GetDbCommand(sql)
                With cmd
                    ' Cleared so the command carries exactly these nine values.
                    .Parameters.Clear()
                    .Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                    .Parameters.Add(GetDbParameter("@ServerMode", Rec.ServerMode))
                    .Parameters.Add(GetDbParameter("@NTPRate", Rec.NTPRate))
                    .Parameters.Add(GetDbParameter("@NTPErrorRate", Rec.NTPErrorRate))
                    .Parameters.Add(GetDbParameter("@MCastCtlAddr", Rec.MCastCtlAddr))
                    .Parameters.Add(GetDbParameter("@MCastCtlPort", Rec.MCastCtlPort))
                    .Parameters.Add(GetDbParameter("@MonitorAddr", Rec.MonitorAddr))
                    .Parameters.Add(GetDbParameter("@MonitorPort", Rec.MonitorPort))
                    .Parameters.Add(GetDbParameter("@DynNtpSetting", Rec.DynNtpSetting))

                    ' Success requires exactly one inserted row; any other count, or an exception
                    ' from the insert, yields False.
                    If PerformCommand(cmd) = 1 Then retval = True
                End With
            End Using

            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	ClockInfo_AddEdit
    '----------------------------------------------------------------------------
    Public Function ClockInfo_AddEdit(ByVal Rec As dbClockInfo) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim currRow As DataRow
        Dim IsAdd As Boolean

        Try
            ' The result stays True unless MacNum is empty. PerformUpdate's outcome is not
            ' checked, so a failed write shows up only if it throws.
            retval = True

            ' Len returns 0 for Nothing as well as for an empty string, so both are rejected
            ' without querying.
            If Len(Rec.MacNum) = 0 Then
                retval = False
            Else
                sql = "SELECT * FROM CLOCKINFO WHERE (MacNum='" & FixString(Rec.MacNum) & "')"

                Using dTable As New DataTable("CLOCKINFO")
                    Using dAdapter As DbDataAdapter = GetDbDataAdapter(sql)
                        ' FillSchema loads the table's key information, which the command builder
                        ' needs to generate an UPDATE for an existing row.
                        dAdapter.FillSchema(dTable, SchemaType.Source)
                        dAdapter.Fill(dTable)

                        ' Upsert: no row for this MacNum means a new row is built; otherwise the
                        ' existing row is edited in place.
                        If dTable.Rows.Count = 0 Then
                            IsAdd = True
                            currRow = dTable.NewRow
                            ' MacNum is set only on a new row; an existing row keeps its key and
                            ' receives only the other fields.
                            currRow("MacNum") = Rec.MacNum
                        Else
                            currRow = dTable.Rows(0)
                        End If
                        ' These copies apply to both branches. On an existing row they mark it
                        ' modified so the adapter writes it.
                        currRow("ServerMode") = Rec.ServerMode
                        currRow("NTPRate") = Rec.NTPRate
                        currRow("NTPErrorRate") = Rec.NTPErrorRate
                        currRow("MCastCtlAddr") = Rec.MCastCtlAddr
                        currRow("MCastCtlPort") = Rec.MCastCtlPort
                        currRow("MonitorAddr") = Rec.MonitorAddr
                        currRow("MonitorPort") = Rec.MonitorPort
                        currRow("DynNtpSetting") = Rec.DynNtpSetting

                        Using cmdBuild As DbCommandBuilder = GetDbCommandBuilder(dAdapter)
                            If IsAdd Then
                                ' A row from NewRow stays detached until it is added here; only
                                ' then does the adapter treat it as an insert.
                                dTable.Rows.Add(currRow)
                                ' Only the command matching the row's state is generated, because
                                ' the table holds a single row that is either added or modified.
                                dAdapter.InsertCommand = cmdBuild.GetInsertCommand
                            Else
                                dAdapter.UpdateCommand = cmdBuild.GetUpdateCommand
                            End If
                            ' The command chosen above must already be attached to dAdapter when
                            ' this call runs.
                            PerformUpdate(dAdapter, dTable)
                        End Using
                    End Using
                End Using
            End If

            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	ClockInfo_DeleteFromDevice
    '----------------------------------------------------------------------------
    Public Function ClockInfo_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim RowCount As Integer

        Try
            RecsChanged = False
            ' Removes every CLOCKINFO row for the MacNum. RecsChanged is True if any row went, and
            ' the result is True even when none matched.
            sql = "DELETE FROM CLOCKINFO WHERE (MacNum='" & FixString(MacNum) & "')"

            RowCount = PerformCommand(sql)
            If RowCount > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	ClockInfo_Exists
    '----------------------------------------------------------------------------
    Public Function ClockInfo_Exists(ByVal MacNum As String) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim ItemCount As Integer

        Try
            retval = False
            sql = "SELECT COUNT(*) FROM CLOCKINFO WHERE (MacNum='" & FixString(MacNum) & "')"
            ' Any count above zero, duplicates included, means the item exists. An exception also
            ' returns False, which callers cannot tell apart from absence.
            ItemCount = ExecuteIntQuery(sql)

            If ItemCount > 0 Then
                retval = True
            End If

            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	ClockInfo_GetItem
    '----------------------------------------------------------------------------
    Public Function ClockInfo_GetItem(ByVal MacNum As String, ByRef Rec As dbClockInfo) As Boolean

        Dim retval As Boolean
        Dim sql As String

        Try
            retval = False

            ' Reads only the first matching row; with none, Rec is left as passed and False is
            ' returned.
            sql = "SELECT * FROM CLOCKINFO WHERE (MacNum='" & FixString(MacNum) & "')"
            Using dTable As DataTable = FillDataTable("CLOCKINFO", sql)

                With dTable
                    If .Rows.Count > 0 Then
                        Dim currRow As DataRow
                        currRow = .Rows(0)
                        ' Replaces the caller's object. A NULL in any column below throws during
                        ' conversion and the call returns False.
                        Rec = New dbClockInfo
                        Rec.MacNum = CStr(currRow("MacNum"))
                        Rec.ServerMode = CBool(currRow("ServerMode"))
                        Rec.NTPRate = CInt(currRow("NTPRate"))
                        Rec.NTPErrorRate = CInt(currRow("NTPErrorRate"))
                        Rec.MCastCtlAddr = CStr(currRow("MCastCtlAddr"))
                        Rec.MCastCtlPort = CInt(currRow("MCastCtlPort"))
                        Rec.MonitorAddr = CStr(currRow("MonitorAddr"))
                        Rec.MonitorPort = CInt(currRow("MonitorPort"))
                        Rec.DynNtpSetting = CBool(currRow("DynNtpSetting"))
                        retval = True
                    End If
                End With
            End Using

            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	ClockInfo_SetNTPRates
    '----------------------------------------------------------------------------
    Public Function ClockInfo_SetNTPRates(ByVal MacNum As String, ByVal NTPRate As Integer, ByVal NTPErrorRate As Integer, ByRef RecsChanged As Boolean) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim RowCount As Integer

        Try
            RecsChanged = False

            ' Both rates are written together, and the row counts only if either one differs. With
            ' stored 64 and 8, a request for 64 and 16 updates one row and sets RecsChanged; a
            ' request for 64 and 8 updates none.
            sql = "UPDATE CLOCKINFO SET NTPRate=" & NTPRate & ", NTPErrorRate=" & NTPErrorRate & " WHERE (MacNum='" & FixString(MacNum) & "') AND ((NTPRate <> " & NTPRate & ") OR (NTPErrorRate <> " & NTPErrorRate & "))"
            RowCount = PerformCommand(sql)
            If RowCount > 0 Then RecsChanged = True

            retval = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            retval = False
        End Try

        Return retval

    End Function

#End Region

#Region "CODELIST_XXX"

    '----------------------------------------------------------------------------
    '	CodeList_AddForBoxOnLoad
    '----------------------------------------------------------------------------
    Public Function CodeList_AddForBoxOnLoad(ByVal MacNum As String, ByVal ListRecs As List(Of dbCodeList), ByRef NeedsUpdate As Boolean) As Boolean

        ' Rebuilds this box's CODELIST rows from the list the unit reported. Each record is
        ' filtered by device type and lifted to its parent type. A record whose key is missing
        ' from the master list is added as a master row; one whose master row differs in DevType,
        ' DialCode or Description is added as a box row. NeedsUpdate reports that the unit's list
        ' differs from what it should hold.
        Dim retval As Boolean
        Dim sql As String
        Dim NewDevType As Integer
        Dim MasterAddCount As Integer
        Dim BoxAddCount As Integer
        Dim MasterCount As Integer
        ' Filled by DevTypes_GetAll below and passed to the parent-type lookup.
        Dim TypesDict As Dictionary(Of Integer, dbDevType) = Nothing
        Dim dRow As DataRow

        Try
            retval = False
            NeedsUpdate = False
            MasterAddCount = 0
            BoxAddCount = 0
            MasterCount = 0

            'First clear out all of the existing codes for this MAC address. This is used to remove any anomolies we have recorded
            'in the past. This is also why we don't insert when we know that it was not an original master record. We
            'try to force in some insane way that might create problems, and this helps to eliminate them.
            sql = "DELETE FROM CODELIST WHERE MacNum='" & FixString(MacNum) & "'"
            ' The result is ignored. After this delete, dTable below holds master rows only, apart
            ' from rows this call adds.
            PerformCommand(sql)

            'Find out which records exist for this MAC in the master dictionary. If the count is zero, then we
            'have to add it, otherwise we can possibly use it.
            sql = "SELECT * FROM CODELIST WHERE MacNum='00-00-00-00-00-00'"
            Using dTable As New DataTable("CODELIST")
                Using dAdapter As DbDataAdapter = GetDbDataAdapter(sql)
                    dAdapter.FillSchema(dTable, SchemaType.Source)
                    dAdapter.Fill(dTable)
                    ' Counts master rows before any additions; the end-of-loop check relies on
                    ' this original count.
                    MasterCount = dTable.Rows.Count

                    'If the original list was empty, and we did not find any records in the master dictionary, then
                    'we do not have to perform the update.
                    If ListRecs Is Nothing Then
                        retval = True
                    ElseIf ListRecs.Count = 0 Then
                        retval = True
                    End If

                    If retval Then
                        If MasterCount > 0 Then
                            ' The unit reported nothing while a master list exists, so the unit
                            ' needs the list sent to it.
                            NeedsUpdate = True
                        End If
                    ElseIf (DevTypes_GetAll(TypesDict)) Then
                        'Iterature through the list of records on the unit is was passed in...
                        For Each Rec As dbCodeList In ListRecs
                            Dim IsValid As Boolean
                            Dim MasterDevTypeRows As DataRow()
                            Dim FoundInBox As Boolean
                            Dim BoxDefaultRow As DataRow

                            IsValid = True

                            'These is no dialcode for this device, so don't store it.
                            'This helps to fix the bad data that existed when the current structure was put in place.
                            If DEVINFO.IsValidDevice(Rec.DevType) Then
                                If DEVINFO(Rec.DevType).ExcludeFromCodeList Then
                                    IsValid = False
                                    ' Dropping a record the unit holds means the unit's own list
                                    ' must be refreshed.
                                    NeedsUpdate = True
                                End If
                            End If

                            'Make sure that we are not including any invalid item types such as phones or phone software.
                            If IsValid = True Then
                                ' Maps the type to the parent type it is stored under; the result
                                ' equals Rec.DevType when no change is needed.
                                NewDevType = DevTypes_FindParentType(Rec.DevType, TypesDict, False)
                                'If we have to mold the device type to a higher level parent item then we need to return that we have
                                'to perform an update on this unit.
                                If NewDevType <> Rec.DevType Then
                                    Rec.DevType = NewDevType
                                    NeedsUpdate = True

                                    ''If the type does not exist in the DEVINFO, then we don't want to add the record.
                                    If DEVINFO.IsValidDevice(NewDevType) Then
                                        If DEVINFO(NewDevType).ExcludeFromCodeList Then
                                            IsValid = False
                                        End If
                                    End If
                                End If
                            End If

                            If IsValid = True Then
                                'Update the master list if necessary and then our box list if necessary.
                                MasterDevTypeRows = Nothing
                                ' ItemMac, ItemIndex and ItemType together identify a code entry.
                                ' This is a DataTable filter expression, not SQL sent to the
                                ' database.
                                sql = "(ItemMac='" & FixString(Rec.ItemMac) & "') AND (ItemIndex=" & Rec.ItemIndex & ") AND (ItemType=" & Rec.ItemType & ")"
                                ' Select also returns rows added earlier in this loop, so a key
                                ' repeated in ListRecs finds the row added for its first
                                ' occurrence.
                                MasterDevTypeRows = dTable.Select(sql)

                                ' With no row for the key, the record becomes a new master row
                                ' rather than a box row, and later boxes compare against it.
                                If MasterDevTypeRows.Length = 0 Then    'Did not find the base record.
                                    dRow = dTable.NewRow
                                    dRow("MacNum") = "00-00-00-00-00-00"
                                    dRow("ItemMac") = Rec.ItemMac
                                    dRow("ItemIndex") = Rec.ItemIndex
                                    dRow("ItemType") = Rec.ItemType
                                    dRow("DevType") = Rec.DevType
                                    dRow("DialCode") = Rec.DialCode
                                    dRow("Description") = Rec.Description
                                    dTable.Rows.Add(dRow)
                                    MasterAddCount = MasterAddCount + 1
                                Else                                                       'Found the base record
                                    FoundInBox = False
                                    BoxDefaultRow = Nothing
                                    ' A box match ends the scan at once; a master row seen earlier
                                    ' stays in BoxDefaultRow.
                                    For Each dRow In MasterDevTypeRows
                                        If dRow("MacNum") = "00-00-00-00-00-00" Then  'Found the master record
                                            BoxDefaultRow = dRow
                                        ElseIf dRow("MacNum") = MacNum Then           'we found a match for this box
                                            FoundInBox = True
                                            Exit For
                                        End If
                                    Next

                                    'Is the row present for this BOX...
                                    'If not, see if we match the DEFAULT row. If so we don't have to add anything
                                    'as we will use the default row.
                                    If Not FoundInBox Then
                                        If Not BoxDefaultRow Is Nothing Then
                                            ' Or, not OrElse, so all three comparisons run.
                                            ' Description is compared case-sensitively. With a
                                            ' master DialCode of 100 and a reported 101, a box row
                                            ' carrying the unit's values is added.
                                            If BoxDefaultRow("DevType") <> Rec.DevType Or BoxDefaultRow("DialCode") <> Rec.DialCode Or StrComp(CStr(BoxDefaultRow("Description")), Rec.Description, CompareMethod.Binary) <> 0 Then
                                                'Here, we don't match the box default information, so we have to add a new record.
                                                dRow = dTable.NewRow
                                                dRow("MacNum") = MacNum
                                                dRow("ItemMac") = Rec.ItemMac
                                                dRow("ItemIndex") = Rec.ItemIndex
                                                dRow("ItemType") = Rec.ItemType
                                                dRow("DevType") = Rec.DevType
                                                dRow("DialCode") = Rec.DialCode
                                                dRow("Description") = Rec.Description
                                                dTable.Rows.Add(dRow)
                                                BoxAddCount = BoxAddCount + 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        'Save the changes if required.
                        If MasterAddCount > 0 Or BoxAddCount > 0 Then
                            Using cmdBuild As DbCommandBuilder = GetDbCommandBuilder(dAdapter)
                                dAdapter.InsertCommand = cmdBuild.GetInsertCommand
                                PerformUpdate(dAdapter, dTable)
                            End Using
                        End If

                        ' The check is only made when a master list already existed. With 10
                        ' master rows, 2 added and 12 reported records, the counts agree; with 11
                        ' reported, 10 + 2 differs and the unit needs an update. Excluded and
                        ' box-specific records also count in ListRecs, so this compares totals,
                        ' not items.
                        If MasterCount > 0 AndAlso MasterCount + MasterAddCount <> ListRecs.Count Then
                            NeedsUpdate = True
                        End If

                        retval = True
                        'There was no master list, so we added some records.
                        If MasterAddCount > 0 Then Boxes_SetUpdateRequiredForDevCondition(VoipDeviceInfo.DeviceEnums.DevConditionTypes.CodeList)
                    End If
                End Using
            End Using

            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Returns whatever retval holds, so an exception raised after it was set True, for
            ' example in the box flagging, still returns True.
            Return retval
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	CodeList_DeleteAll
    '----------------------------------------------------------------------------
    Public Function CodeList_DeleteAll() As Boolean

        Dim sql As String

        Try
            ' Clears master and box rows alike; no box is flagged for update here.
            sql = "DELETE FROM CODELIST"
            PerformCommand(sql)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	CODELIST_DeleteCode
    '----------------------------------------------------------------------------
    Public Function CodeList_DeleteCode(ByVal ItemMac As String, ByVal ItemIndex As Integer, ByVal ItemType As VoipDeviceInfo.DeviceEnums.CodeListItemTypes, ByVal DialCode As String) As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim RowCount As Integer
        Dim ItemCondition As String

        Try
            retval = True
            ' Or, not OrElse, so both lengths are always read; Nothing for either string throws
            ' here and the Catch returns False.
            If ItemMac.Length = 0 Or DialCode.Length = 0 Or ItemIndex < 0 Or ItemType < 0 Then
                retval = False
            Else
                'The remove condition will be dynamically built to accomodate for different requirements...
                ItemCondition = ""
                ' Only index 0 of Dial and MusicOnHold items gets a wider match; every other case
                ' falls through to the exact four-field condition.
                If ItemIndex = 0 Then
                    Select Case ItemType
                        Case VoipDeviceInfo.DeviceEnums.CodeListItemTypes.Dial
                            'Allow this on items that can be dialed on...
                            ItemCondition = "(CODELIST.ItemMac='" & FixString(ItemMac) & "') AND (CODELIST.DialCode='" & FixString(DialCode) & "') AND (((CODELIST.ItemIndex=" & ItemIndex & ") AND (CODELIST.ItemType=" & CInt(ItemType) & ")) OR (CODELIST.ItemType=" & VoipDeviceInfo.DeviceEnums.CodeListItemTypes.DialTone & ") OR (CODELIST.ItemType=" & VoipDeviceInfo.DeviceEnums.CodeListItemTypes.NewDial & "))"
                        Case VoipDeviceInfo.DeviceEnums.CodeListItemTypes.MusicOnHold
                            'Allow this on items that can be dialed on...
                            ItemCondition = "(CODELIST.ItemMac='" & FixString(ItemMac) & "') AND (CODELIST.DialCode='" & FixString(DialCode) & "') AND (((CODELIST.ItemIndex=" & ItemIndex & ") AND (CODELIST.ItemType=" & CInt(ItemType) & ")) OR (CODELIST.ItemType=" & VoipDeviceInfo.DeviceEnums.CodeListItemTypes.PagingOnHold & "))"
                    End Select
                End If

                If ItemCondition.Length = 0 Then
                    ItemCondition = "(CODELIST.ItemMac='" & FixString(ItemMac) & "') AND (CODELIST.DialCode='" & FixString(DialCode) & "') AND (CODELIST.ItemIndex=" & ItemIndex & ") AND (CODELIST.ItemType=" & CInt(ItemType) & ")"
                End If

                'If we are not removing the master record, then update required for all box record....
                If retval Then
                    ' This must run before the deletes: the EXISTS subquery finds affected boxes
                    ' through the CODELIST rows that are about to go. Boxes already flagged are
                    ' skipped.
                    sql = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & BoolCond("UpdateRequired", False) & " AND (EXISTS (SELECT MacNum FROM CODELIST WHERE (CODELIST.MacNum=BOXES.MacNum) AND " & ItemCondition & "))"
                    PerformCommand(sql)
                End If

                'Remove everything except the master record that matches the code.
                If retval Then
                    ' Box-specific rows go first, so the next delete counts only master rows.
                    sql = "DELETE FROM CODELIST WHERE (MacNum <> '00-00-00-00-00-00') AND " & ItemCondition
                    PerformCommand(sql)
                End If

                'Remove the master code record for that code.
                If retval Then
                    sql = "DELETE FROM CODELIST WHERE " & ItemCondition
                    ' RowCount reflects only master rows. Boxes as a group are flagged only when a
                    ' master entry existed, since box rows were handled above.
                    RowCount = PerformCommand(sql)
                    If RowCount > 0 Then
                        ' The deletes are already done; a failure to flag boxes only changes the
                        ' result to False.
                        If Not Boxes_SetUpdateRequiredForDevCondition(VoipDeviceInfo.DeviceEnums.DevConditionTypes.CodeList) Then retval = False
                    End If
                End If
            End If

            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '----------------------------------------------------------------------------
    '	CodeList_DeleteExcluded
    '----------------------------------------------------------------------------
    Public Function CodeList_DeleteExcluded() As Boolean

        Dim retval As Boolean
        Dim sql As String
        Dim DevCondParams As DevConditionParams
        Dim FromWhereClause As String

        Try
            retval = True

            ' Requests a condition selecting CODELIST rows whose device type is marked
            ' ExcludeFromCodeList.
            DevCondParams = New DevConditionParams("CODELIST", VoipDeviceInfo.DeviceEnums.DevConditionTypes.ExcludeFromCodeList, True)
            FromWhereClause = DevConds_Build(DevCondParams)
            ' An empty clause would leave a bare WHERE, so nothing is deleted and False is
            ' returned.
            If Len(FromWhereClause) = 0 Then
                retval = False
            Else
                sql = "DELETE FROM CODELIST WHERE " & FromWhereClause
                ' Box update flags are not touched here, unlike the other CODELIST removals.
                PerformCommand(sql)
            End If

            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

End Class
