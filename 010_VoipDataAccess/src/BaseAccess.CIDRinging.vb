' Reads and writes per-channel settings in the CHANNELS table and caller-ID ringing rules in the
' CIDRINGING table, where each rule maps a FromMin/FromMax range to a Destination for one device
' identified by MacNum. Channel methods build UPDATE statements by string concatenation keyed on
' MacNum and Channel and run them through PerformCommand or PerformMultiCommands. CID ringing add
' and edit load a DataTable through a DbDataAdapter, change rows in memory, then let a
' DbCommandBuilder generate the INSERT/UPDATE commands that PerformUpdate applies. Editing also
' sets UpdateRequired on each affected BOXES row. Every method catches exceptions, writes them to
' Trace, and reports failure through its Boolean result instead of throwing.
Imports System.Data.Common
Imports VoipDeviceInfo

Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.SQLiteSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Imports Nortavio.Common.DeviceSupport

Partial Public Class BaseAccess : Inherits AccessHost

#Region "Channels Table"

    ''' <summary>
    ''' Writes every editable column of one channel from Rec in a single UPDATE. Text values are
    ''' quoted and passed through FixString, flags go through FixBool, and numbers are concatenated
    ''' as they are. The result is True only when PerformCommand reports exactly one row, so a
    ''' MacNum/Channel pair that matches no row, or matches several, returns False.
    ''' </summary>
    Public Function Channels_Update(ByVal Rec As dbChannel) As Boolean
        Const ProcName As String = "Channels_Update"
        Dim sSQL As String
        Dim Success As Boolean = False

        Try
            ' MacNum and Channel appear only in the WHERE clause, so this method cannot move a
            ' channel to another device or index.
            sSQL = "UPDATE CHANNELS SET dialcode='" & FixString(Rec.DialCode) & "', " &
            "Description='" & FixString(Rec.Description) & "', " &
            "autodestination='" & FixString(Rec.AutoDestination) & "', " &
            "secautodestination='" & FixString(Rec.SecAutoDestination) & "', " &
            "cidname='" & FixString(Rec.CIDName) & "', " &
            "cidnumber='" & FixString(Rec.CIDNumber) & "', " &
            "codectype=" & Rec.CodecType & ", " &
            "fwdbusy='" & FixString(Rec.FwdBusy) & "', " &
            "fwdnoanswer='" & FixString(Rec.FwdNoAnswer) & "', " &
            "numrings=" & Rec.NumRings & ", " &
            "vox=" & FixBool(Rec.VOX) & ", " &
            "recvol=" & Rec.RecVol & ", " &
            "xmtvol=" & Rec.XmtVol & ", " &
            "privacytone=" & FixBool(Rec.PrivacyTone) & ", " &
            "PreAnnounce=" & FixBool(Rec.PreAnnounce) & ", " &
            "dndoverride=" & Rec.DNDOverride & ", " &
            "RingbackTone=" & FixBool(Rec.RingbackTone) & ", " &
            "IncompleteMsg=" & FixBool(Rec.IncompleteMsg) & ", " &
            "AuxInput=" & FixBool(Rec.AuxInput) & ", " &
            "IdleTimeout=" & Rec.IdleTimeout & ", " &
            "CallTimer=" & Rec.CallTimer & ", " &
            "Supervised=" & FixBool(Rec.Supervised) & ", " &
            "OneWayFlag=" & FixBool(Rec.OneWayFlag) & ", " &
            "LineOutFlag=" & FixBool(Rec.LineOutFlag) & ", " &
            "AutoDTMF='" & FixString(Rec.AutoDTMF) & "', " &
            "AutoAnswer=" & FixBool(Rec.AutoAnswer) & ", " &
            "DisableSpeaker=" & FixBool(Rec.DisableSpeaker) & ", " &
            "HalfDuplex=" & FixBool(Rec.HalfDuplex) & ", " &
            "SupLogMsg='" & FixString(Rec.SupLogMsg) & "', " &
            "SupRptInterval=" & Rec.SupRptInterval & ", " &
            "SupExtDialCode='" & FixString(Rec.SupExtDialCode) & "', " &
            "SupTestTime='" & FixString(Rec.SupTestTime) & "', " &
            "AnalogFailover=" & FixBool(Rec.AnalogFailover) & ", " &
            "PageVol=" & Rec.PageVol & ", " &
            "ExtRecVol=" & Rec.ExtRecVol & ", " &
            "ExtXmtVol=" & Rec.ExtXmtVol & ", " &
            "NoFwdTimeout=" & Rec.NoFwdTimeout & ", " &
            "RingToneValue=" & Rec.RingToneValue & ", " &
            "DTMFTone=" & FixBool(Rec.DTMFTone) & ", " &
            "ExtStatusEnabled=" & FixBool(Rec.ExtStatusEnabled) & ", " &
            "ExtStatusBankID=" & Rec.ExtStatusBankID & ", " &
            "StealthEnable=" & FixBool(Rec.StealthEnable) & ", " &
            "StealthPassword='" & FixString(Rec.StealthPassword) & "', " &
            "RingToneVolume=" & Rec.RingToneVolume & ", " &
            "RingbackVolume=" & Rec.RingbackVolume & ", " &
            "PrivacyVolume=" & Rec.PrivacyVolume & ", " &
            "PreAnnVolume=" & Rec.PreAnnVolume & ", " &
            "AudioStatusEnabled=" & FixBool(Rec.AudioStatusEnabled) & ", " &
            "AudioStatusAddress='" & FixString(Rec.AudioStatusAddress) & "', " &
            "AudioStatusPort=" & Rec.AudioStatusPort & ", " &
            "AudioStatusExtID='" & FixString(Rec.AudioStatusExtID) & "', " &
            "DisableCallQueue=" & FixBool(Rec.DisableCallQueue) & ", " &
            "SecondarySpeaker=" & FixBool(Rec.SecondarySpeaker) & " " &
            "WHERE (MacNum='" & FixString(Rec.MacNum) & "') AND (Channel=" & Rec.Channel & ")"

            ' Any exception is traced in the Catch block and the method returns False, because
            ' Success is still at its initial value.
            If PerformCommand(sSQL) = 1 Then Success = True
            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Sets a channel's dial code and, when UseForCIDNumber is set, copies it to cidnumber too.
    ''' With ClearRelated, it then blanks every routing field on this same channel that now equals
    ''' the new code. That covers auto and secondary destinations, both forwards, the INPUTS auto
    ''' and secondary values, and the matching HUNTGROUPS row.
    ''' </summary>
    Public Function Channels_UpdateCode(ByVal MacNum As String, ByVal Channel As Integer,
     ByVal DialCode As String, ByVal UseForCIDNumber As Boolean, ByVal ClearRelated As Boolean) As Boolean
        Const ProcName As String = "Channels_UpdateCode"
        Dim sSQL As String

        Try
            ' Starts True because the first UPDATE returns early on failure, so only the cleanup
            ' batch can still turn this False.
            Dim Success As Boolean = True
            Dim FixedDialCode As String = FixString(DialCode)
            Dim CurMacNum As String = FixString(MacNum)

            sSQL = "UPDATE CHANNELS SET dialcode='" & FixedDialCode & "'"
            If UseForCIDNumber Then sSQL &= ", cidnumber='" & FixedDialCode & "'"
            sSQL &= " WHERE (MacNum='" & CurMacNum & "') AND (Channel=" & Channel & ")"

            ' The cleanup is skipped unless exactly one channel row was updated.
            If PerformCommand(sSQL) <> 1 Then
                Return False
            End If

            If ClearRelated Then
                ' The cleanup statements are collected and handed to PerformMultiCommands as one
                ' batch. A False result from it gives an overall False, even though the dial code
                ' itself was already written.
                Dim cmds As List(Of String) = New List(Of String)

                ' Each cleanup statement compares against the new dial code, within this MacNum
                ' and Channel only. For example, after setting code "201", an autodestination of
                ' "201" on this channel becomes '' and other values are left alone.
                sSQL = "UPDATE CHANNELS SET autodestination='' " &
                "WHERE (MacNum='" & CurMacNum & "') AND (Channel=" & Channel & ") AND " &
                "(autodestination='" & FixedDialCode & "')"
                cmds.Add(sSQL)

                sSQL = "UPDATE CHANNELS SET secautodestination='' " &
                "WHERE (MacNum='" & CurMacNum & "') AND (Channel=" & Channel & ") AND " &
                "(secautodestination='" & FixedDialCode & "')"
                cmds.Add(sSQL)

                sSQL = "UPDATE CHANNELS SET fwdbusy='' " &
                "WHERE (MacNum='" & CurMacNum & "') AND (Channel=" & Channel & ") AND " &
                "(fwdbusy='" & FixedDialCode & "')"
                cmds.Add(sSQL)

                sSQL = "UPDATE CHANNELS SET fwdnoanswer='' " &
                "WHERE (MacNum='" & CurMacNum & "') AND (Channel=" & Channel & ") AND " &
                "(fwdnoanswer='" & FixedDialCode & "')"
                cmds.Add(sSQL)

                sSQL = "UPDATE INPUTS SET ValAuto='' " &
                "WHERE (MacNum='" & CurMacNum & "') AND (Channel=" & Channel & ") AND " &
                "(ValAuto='" & FixedDialCode & "')"
                cmds.Add(sSQL)

                sSQL = "UPDATE INPUTS SET ValSec='' " &
                "WHERE (MacNum='" & CurMacNum & "') AND (Channel=" & Channel & ") AND " &
                "(ValSec='" & FixedDialCode & "')"
                cmds.Add(sSQL)

                ' In HUNTGROUPS the channel number is matched against ItemIndex, not a Channel
                ' column.
                sSQL = "DELETE FROM HUNTGROUPS WHERE (MacNum='" & CurMacNum & "') AND " &
                "(ItemIndex=" & Channel & ") AND (DialCode='" & FixedDialCode & "')"
                cmds.Add(sSQL)

                If PerformMultiCommands(cmds) = False Then
                    Success = False
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Changes only the four supervision columns of one channel, which are the same columns
    ''' Channels_Update writes. Success needs exactly one affected row. An exception leaves Success
    ''' False, and the method returns it after the Try block.
    ''' </summary>
    Public Function Channels_UpdateSupervision(ByVal MacNum As String, ByVal Channel As Integer,
     ByVal ExtDialCode As String, ByVal LogMsg As String, ByVal RptInterval As Integer,
     ByVal TestTime As String) As Boolean
        Const ProcName As String = "Channels_UpdateSupervision"
        Dim sSQL As String
        Dim Success As Boolean = False

        Try
            sSQL = "UPDATE CHANNELS SET " &
            "SupExtDialCode='" & FixString(ExtDialCode) & "', " &
            "SupLogMsg='" & FixString(LogMsg) & "', " &
            "SupRptInterval=" & RptInterval & ", " &
            "SupTestTime='" & FixString(TestTime) & "' " &
            "WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"

            If PerformCommand(sSQL) = 1 Then Success = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function
#End Region

#Region "CIDRinging Table"

    ''' <summary>
    ''' Inserts each record as a new CIDRINGING row without checking for existing or duplicate
    ''' entries. A Nothing or empty list counts as success and touches no data.
    ''' </summary>
    Public Function CIDRinging_Add(ByVal CIDRecs As List(Of dbCIDRinging)) As Boolean
        Const ProcName As String = "CIDRinging_Add"
        Dim iCtr As Integer
        Dim sSQL As String
        Dim CurRow As DataRow
        Dim Success As Boolean = False

        Try
            If CIDRecs Is Nothing Then
                Success = True
                Return Success
            ElseIf CIDRecs.Count = 0 Then
                Success = True
                Return Success
            End If

            ' The condition 1=2 matches no row, so the adapter loads only the table schema. Every
            ' row added afterwards is new, so only an insert command is needed.
            sSQL = "SELECT * FROM CIDRINGING WHERE 1=2"

            Using dtb As DataTable = New DataTable("CIDRINGING")
                Using dad As DbDataAdapter = GetDbDataAdapter(sSQL)
                    dad.FillSchema(dtb, SchemaType.Source)
                    dad.Fill(dtb)

                    For iCtr = 0 To CIDRecs.Count - 1
                        ': Add new item
                        CurRow = dtb.NewRow
                        CurRow("MacNum") = CIDRecs(iCtr).MacNum
                        CurRow("FromMin") = CIDRecs(iCtr).FromMin
                        CurRow("FromMax") = CIDRecs(iCtr).FromMax
                        CurRow("Destination") = CIDRecs(iCtr).Destination
                        dtb.Rows.Add(CurRow)
                    Next

                    ' The command builder derives the INSERT from the adapter's SELECT. Success is
                    ' set only after PerformUpdate returns without throwing.
                    Using bld As DbCommandBuilder = GetDbCommandBuilder(dad)
                        dad.InsertCommand = bld.GetInsertCommand
                        PerformUpdate(dad, dtb)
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

    ''' <summary>
    ''' Applies one CID ringing rule (CIDRec) to every box that meets the CID ringing device
    ''' conditions and the state conditions. FromMin/FromMax name the existing rule being edited,
    ''' and an empty FromMin means add. Each box gets a new row when it has no row with the old key,
    ''' or its row is overwritten when any field differs. Boxes whose row was added or changed get
    ''' UpdateRequired set. Example: editing 100–199 to 100–299 over three boxes, two of which hold
    ''' the old row, updates those two, adds a row for the third, and flags all three.
    ''' </summary>
    Public Function CIDRinging_AddEdit(ByVal CIDRec As dbCIDRinging, ByVal FromMin As String,
     ByVal FromMax As String) As Boolean
        Const ProcName As String = "CIDRinging_AddEdit"
        Dim MacCtr As Integer
        Dim MacCount As Integer
        Dim sSQL As String
        Dim MacNum As String
        Dim CurMacRow As DataRow
        Dim CurCIDRingingRow As DataRow
        Dim FoundRows() As DataRow
        Dim BoxesChanged As Boolean = False
        Dim CIDRingingChanged As Boolean = False
        Dim CharString As String
        Dim QualString As String
        Dim MacMatch As Boolean
        Dim Success As Boolean = False

        Try
            Dim CIDFromMin As String = CIDRec.FromMin
            Dim CIDFromMax As String = CIDRec.FromMax
            Dim Destination As String = CIDRec.Destination

            ' Both strings are SQL condition fragments. If either is empty, nothing is queried and
            ' the method returns False.
            CharString = DevConds_Build(New DevConditionParams(DevConditionTypes.CIDRinging))
            QualString = StateConds_Build(StateConditionTypes.AllStatesButNotInitialized)

            If Len(CharString) > 0 And Len(QualString) > 0 Then
                'Get applicable boxes
                sSQL = "SELECT MacNum, UpdateRequired FROM BOXES WHERE " & CharString & " AND " & QualString & " ORDER BY MacNum"
                Using dtbBoxes As DataTable = New DataTable("BOXES")
                    Using dad As DbDataAdapter = GetDbDataAdapter(sSQL)
                        dad.FillSchema(dtbBoxes, SchemaType.Source)
                        dad.Fill(dtbBoxes)

                        MacCount = dtbBoxes.Rows.Count
                        If MacCount > 0 Then
                            If Len(FromMin) > 0 Then
                                ' Loads only rows with the old key, for all boxes. The per-box
                                ' lookup below then picks from this in-memory set.
                                sSQL = "SELECT * FROM CIDRINGING WHERE " &
                                "(FromMin='" & FixString(FromMin) & "') AND " &
                                "(FromMax='" & FixString(FromMax) & "') ORDER BY MacNum"
                            Else
                                ' When adding, the table stays empty, so every selected box falls
                                ' through to the new-row branch.
                                sSQL = "SELECT * FROM CIDRINGING WHERE 1=2"
                            End If
                            Using dtbCIDRinging As DataTable = New DataTable("CIDRINGING")
                                Using dad2 As DbDataAdapter = GetDbDataAdapter(sSQL)
                                    dad2.FillSchema(dtbCIDRinging, SchemaType.Source)
                                    dad2.Fill(dtbCIDRinging)

                                    For MacCtr = 0 To MacCount - 1
                                        MacMatch = False
                                        CurCIDRingingRow = Nothing
                                        CurMacRow = dtbBoxes.Rows(MacCtr)
                                        MacNum = CStr(CurMacRow("MacNum"))

                                        If Len(FromMin) > 0 Then
                                            FoundRows = Nothing
                                            ' This is a DataTable filter expression evaluated in
                                            ' memory, not SQL. If a box has several rows with the
                                            ' old key, only the first one found is edited.
                                            sSQL = "MacNum='" & MacNum & "'"
                                            FoundRows = dtbCIDRinging.Select(sSQL)
                                            If FoundRows.Length > 0 Then
                                                CurCIDRingingRow = FoundRows(0)
                                            End If
                                        End If
                                        If CurCIDRingingRow Is Nothing Then
                                            ': Add new item
                                            CurCIDRingingRow = dtbCIDRinging.NewRow
                                            CurCIDRingingRow("MacNum") = MacNum
                                            CurCIDRingingRow("FromMin") = CIDFromMin
                                            CurCIDRingingRow("FromMax") = CIDFromMax
                                            CurCIDRingingRow("Destination") = Destination
                                            dtbCIDRinging.Rows.Add(CurCIDRingingRow)
                                            CIDRingingChanged = True
                                            MacMatch = True
                                        Else
                                            ' A row that already holds the same range and
                                            ' destination leaves MacMatch False, so that box is
                                            ' not flagged for update.
                                            If CurCIDRingingRow("FromMin") <> CIDFromMin _
                                             Or CurCIDRingingRow("FromMax") <> CIDFromMax _
                                             Or CurCIDRingingRow("Destination") <> Destination Then
                                                CurCIDRingingRow("FromMin") = CIDFromMin
                                                CurCIDRingingRow("FromMax") = CIDFromMax
                                                CurCIDRingingRow("Destination") = Destination
                                                CIDRingingChanged = True
                                                MacMatch = True
                                            End If
                                        End If
                                        If MacMatch Then
                                            ' Only rows not already flagged are changed, so
                                            ' BoxesChanged, and with it the BOXES write, occurs
                                            ' only when some flag actually flips.
                                            If Not CurMacRow("UpdateRequired") Then
                                                CurMacRow("UpdateRequired") = True
                                                BoxesChanged = True
                                            End If
                                        End If
                                    Next

                                    ' Both insert and update commands are generated because the
                                    ' table can hold new rows and modified rows together.
                                    If CIDRingingChanged Then
                                        Using bld As DbCommandBuilder = GetDbCommandBuilder(dad2)
                                            dad2.InsertCommand = bld.GetInsertCommand
                                            dad2.UpdateCommand = bld.GetUpdateCommand
                                            PerformUpdate(dad2, dtbCIDRinging)
                                        End Using
                                    End If

                                    ' In add mode every box got a new row, so CIDRingingChanged is
                                    ' True whenever at least one box was selected. If no box was
                                    ' selected, Success stays False in either mode.
                                    If Len(FromMin) > 0 Then
                                        ': Editing one item...do not ever change Success unless the record was edited
                                        Success = True
                                    Else
                                        Success = CIDRingingChanged
                                    End If

                                    ' BOXES is written through the first adapter, whose SELECT
                                    ' returned MacNum and UpdateRequired. Success is already set
                                    ' before this write, so an exception here returns the value
                                    ' chosen above.
                                    If BoxesChanged Then
                                        Using bld As DbCommandBuilder = GetDbCommandBuilder(dad)
                                            dad.UpdateCommand = bld.GetUpdateCommand
                                            PerformUpdate(dad, dtbBoxes)
                                        End Using
                                    End If
                                End Using
                            End Using
                        End If
                    End Using
                End Using
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Reports True when some FromMin/FromMax pair maps to more than one Destination across
    ''' devices. Example: rows (100,199,A) and (100,199,B) give 1 distinct pair but 2 distinct
    ''' triplets, so the counts differ. An empty table gives 0 pairs, skips the second query and
    ''' returns False.
    ''' </summary>
    Public Function CIDRinging_DataConflictsExist() As Boolean
        Const ProcName As String = "CIDRinging_DataConflictsExist"
        Dim DistinctFromCnt As Integer
        Dim FromMaxCnt As Integer
        Dim sSQL As String
        Dim Conflicts As Boolean = False

        Try
            'Outer select should return 1 record for the COUNT of distinct FromMin/max pairs
            'Inner select should return 1 record for EVERY distinct FromMin/max pair
            sSQL = "SELECT COUNT(*) FROM (SELECT DISTINCT FromMin, FromMax FROM CIDRINGING)"
            DistinctFromCnt = ExecuteIntQuery(sSQL)
            If DistinctFromCnt > 0 Then
                'Outer select should return 1 record for the COUNT of distinct FromMin/max/Destination triplets
                'Inner select should return 1 record for EVERY distinct FromMin/max/Destination triplet
                sSQL = "SELECT COUNT(*) FROM (SELECT DISTINCT FromMin, FromMax, Destination FROM CIDRINGING)"
                FromMaxCnt = ExecuteIntQuery(sSQL)
                If DistinctFromCnt <> FromMaxCnt Then
                    Conflicts = True
                End If
            End If

            Return Conflicts

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Conflicts
        End Try
    End Function

    ''' <summary>
    ''' True when any device has a row with exactly this FromMin and FromMax. Matching is exact
    ''' string equality, not range overlap.
    ''' </summary>
    Public Function CIDRinging_RangeInUse(ByVal FromMin As String, ByVal FromMax As String) As Boolean
        Const ProcName As String = "CIDRinging_RangeInUse"
        Dim sSQL As String
        Dim Result As Boolean = False

        Try
            sSQL = "SELECT COUNT(*) FROM CIDRINGING WHERE " &
            "(FromMin='" & FixString(FromMin) & "') AND " &
            "(FromMax='" & FixString(FromMax) & "')"
            If ExecuteIntQuery(sSQL) > 0 Then Result = True

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' When either bound is empty, the WHERE clause is omitted and every CIDRINGING row is deleted.
    ''' The result is True whether or not any rows matched.
    ''' </summary>
    Public Function CIDRinging_DeleteEntries(ByVal FromMin As String, ByVal FromMax As String) As Boolean
        Const ProcName As String = "CIDRinging_DeleteEntries"
        Dim sSQL As String

        Try
            sSQL = "DELETE FROM CIDRINGING"
            If Len(FromMin) > 0 And Len(FromMax) > 0 Then
                sSQL &= " WHERE (FromMin='" & FixString(FromMin) & "') AND (FromMax='" & FixString(FromMax) & "')"
            End If
            PerformCommand(sSQL)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' RecsChanged is reset first, so it reads False on exception or when the device had no rows.
    ''' It becomes True only when PerformCommand reports at least one deleted row.
    ''' </summary>
    Public Function CIDRinging_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Const ProcName As String = "CIDRinging_DeleteFromDevice"
        Dim sSQL As String

        Try
            RecsChanged = False
            sSQL = "DELETE FROM CIDRINGING WHERE (MacNum='" & FixString(MacNum) & "')"

            'Number of rows changed
            If PerformCommand(sSQL) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct devices that hold the given range, or every device with any rule when
    ''' either bound is empty. MacNums is replaced with a new list before querying, so on exception
    ''' the caller gets an empty or partly filled list and a False result.
    ''' </summary>
    Public Function CIDRinging_GetAllMacs(ByVal FromMin As String, ByVal FromMax As String, _
     ByRef MacNums As List(Of String)) As Boolean
        Const ProcName As String = "CIDRinging_GetAllMacs"
        Dim sSQL As String
        Dim CurRow As DataRow
        Dim Success As Boolean = False

        Try
            MacNums = New List(Of String)
            MacNums.Clear()

            If Len(FromMin) > 0 And Len(FromMax) > 0 Then
                sSQL = "SELECT DISTINCT MacNum FROM CIDRINGING " &
                "WHERE (FromMin='" & FixString(FromMin) & "') AND (FromMax='" & FixString(FromMax) & "') " &
                "ORDER BY MacNum"
            Else
                sSQL = "SELECT DISTINCT MacNum FROM CIDRINGING ORDER BY MacNum"
            End If

            Using dtbMacs As DataTable = FillDataTable("CIDRINGING", sSQL)
                For Each CurRow In dtbMacs.Rows
                    MacNums.Add(CStr(CurRow.Item("MacNum")))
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
    ''' UniqueOnly reads the AllCIDRingingQuery source, whose rows are not read for a MacNum. Those
    ''' records get the constant MacNum declared below. Otherwise every row is returned with its own
    ''' device.
    ''' </summary>
    Public Function CIDRinging_GetAll(ByRef CIDRecs As List(Of dbCIDRinging), _
     ByVal UniqueOnly As Boolean) As Boolean
        Const ProcName As String = "CIDRinging_GetAll"
        Dim sSQL As String
        Dim CurRow As DataRow
        Dim NewRec As dbCIDRinging
        Dim Success As Boolean = False
        Const MacNum As String = "00-00-00-00-00-00"

        Try
            CIDRecs = New List(Of dbCIDRinging)

            If UniqueOnly Then
                sSQL = "SELECT * FROM AllCIDRingingQuery"
            Else
                ' Sorting by range, then destination, then device keeps the entries for the same
                ' rule next to each other.
                sSQL = "SELECT * FROM CIDRINGING ORDER BY FromMin, FromMax, Destination, MacNum"
            End If
            Using dtb As DataTable = FillDataTable("CIDRINGING", sSQL)
                For Each CurRow In dtb.Rows
                    NewRec = New dbCIDRinging
                    If UniqueOnly Then
                        NewRec.MacNum = MacNum
                    Else
                        NewRec.MacNum = CStr(CurRow.Item("MacNum"))
                    End If
                    NewRec.FromMin = CStr(CurRow.Item("FromMin"))
                    NewRec.FromMax = CStr(CurRow.Item("FromMax"))
                    NewRec.Destination = CStr(CurRow.Item("Destination"))
                    CIDRecs.Add(NewRec)
                Next

                Success = True
            End Using
            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success

        Finally
            ' The Finally block runs after either return, so a failed read always leaves the
            ' caller with an empty list rather than partial results.
            If Not Success Then CIDRecs.Clear()  ': This will clear items if an exception is thrown
        End Try
    End Function

    ''' <summary>
    ''' Returns one device's rules ordered by range and destination. An unknown MacNum yields an
    ''' empty list with a True result.
    ''' </summary>
    Public Function CIDRinging_GetByBox(ByRef CIDRecs As List(Of dbCIDRinging), ByVal MacNum As String) As Boolean
        Const ProcName As String = "CIDRinging_GetByBox"
        Dim sSQL As String
        Dim CurRow As DataRow
        Dim NewRec As dbCIDRinging
        Dim Success As Boolean = False

        Try
            CIDRecs = New List(Of dbCIDRinging)

            sSQL = "SELECT * FROM CIDRINGING WHERE MacNum='" & FixString(MacNum) & "' " &
            "ORDER BY FromMin, FromMax, Destination"
            Using dtb As DataTable = FillDataTable("CIDRINGING", sSQL)
                For Each CurRow In dtb.Rows
                    NewRec = New dbCIDRinging
                    ' MacNum is taken from the argument rather than the row, since the query
                    ' already restricts rows to that device.
                    NewRec.MacNum = MacNum
                    NewRec.FromMin = CStr(CurRow.Item("FromMin"))
                    NewRec.FromMax = CStr(CurRow.Item("FromMax"))
                    NewRec.Destination = CStr(CurRow.Item("Destination"))
                    CIDRecs.Add(NewRec)
                Next

                Success = True
            End Using
            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success

        Finally
            If Not Success Then CIDRecs.Clear()  ': This will clear items if an exception is thrown
        End Try
    End Function
#End Region


End Class
