' Keeps three kinds of per-device record in database tables keyed by a text MacNum column:
' VOIPPHONE settings, VOLUMEOFFSETS volume values, and IGNORELIST box names. Edits follow a
' read-modify-write pattern: a SELECT fills a DataTable through an adapter, FillSchema runs first,
' rows are changed in memory, and a command builder supplies the INSERT or UPDATE commands that
' are passed to PerformUpdate. Deletes, existence checks and the direct insert instead send SQL
' text to PerformCommand or ExecuteIntQuery. VolumeOffsets_AddEdit also sets BOXES.UpdateRequired
' for each box whose offsets change, and it reports those boxes to the caller. Every public method
' catches its own exceptions, writes them to Trace, and reports failure through its Boolean
' result, so callers never see an exception.
Imports System.IO
Imports Nortavio.VoIP.VoipAudio
Imports VoipDeviceInfo
Imports System.Data.SQLite
Imports Nortavio.Common
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "VoIP Phone Parameters Routines"

    ''' <summary>
    ''' Inserts or updates the single VOIPPHONE row for Rec.MacNum. It returns True when the row is
    ''' written or left as it was, and False for a blank MacNum or any exception.
    ''' </summary>
    Public Function VoipPhone_AddEdit(Rec As dbVoipPhone) As Boolean

        Dim SelStr As String
        Dim VoipPhoneRow As DataRow
        Dim IsNew As Boolean
        Dim RetVal As Boolean

        Try

            RetVal = True

            ' A null, empty or whitespace-only MacNum is rejected before any query runs, so no row
            ' is ever keyed on a blank value.
            If String.IsNullOrWhiteSpace(Rec.MacNum) Then

                RetVal = False

            Else

                SelStr = "SELECT * " &
                    "FROM VOIPPHONE " &
                    "WHERE (MacNum='" & FixString(Rec.MacNum) & "')"

                Using Table As New DataTable("VOIPPHONE")
                    Using Adapt As Common.DbDataAdapter = GetDbDataAdapter(SelStr)
                        ' FillSchema runs before Fill so the table carries the source column types
                        ' and key information, which the command builder needs to generate its
                        ' commands.
                        Adapt.FillSchema(Table, SchemaType.Source)
                        Adapt.Fill(Table)
                        If Table.Rows.Count = 0 Then
                            ' VoipPhone doesn't exist yet: add it
                            IsNew = True
                            ' The new row is detached until it is added to Rows below, so it is
                            ' only written if that later step runs.
                            VoipPhoneRow = Table.NewRow
                            VoipPhoneRow("MacNum") = Rec.MacNum
                        Else
                            ' When several rows share the MacNum, only the first one returned is
                            ' edited.
                            VoipPhoneRow = Table.Rows(0)
                        End If
                        ' Every settings column is overwritten from Rec whether or not it changed.
                        ' MacNum is written only for a new row, so an existing row keeps its key.
                        VoipPhoneRow("IdleTimeout") = Rec.IdleTimeout
                        VoipPhoneRow("CallTimer") = Rec.CallTimer
                        VoipPhoneRow("BusyMessage") = Rec.BusyMessage
                        VoipPhoneRow("FwdBusy") = Rec.FwdBusy
                        VoipPhoneRow("XmtVol") = Rec.XmtVol
                        VoipPhoneRow("PassCode") = Rec.PassCode
                        VoipPhoneRow("StartKey") = Rec.StartKey
                        VoipPhoneRow("RelayKey") = Rec.RelayKey
                        VoipPhoneRow("RelayActivate") = Rec.RelayActivate
                        VoipPhoneRow("RelayDeactivate") = Rec.RelayDeactivate
                        VoipPhoneRow("SwitchKey") = Rec.SwitchKey
                        VoipPhoneRow("SwitchActivate") = Rec.SwitchActivate
                        VoipPhoneRow("SwitchDeactivate") = Rec.SwitchDeactivate
                        VoipPhoneRow("FirstKeyTimeout") = Rec.FirstKeyTimeout
                        VoipPhoneRow("InterKeyTimeout") = Rec.InterKeyTimeout
                        ' An existing row already belongs to Table and is marked modified by the
                        ' assignments above, so only the update command is needed for it. A new
                        ' row needs Rows.Add followed by the insert command.
                        Using Builder = GetDbCommandBuilder(Adapt)
                            If IsNew Then
                                Table.Rows.Add(VoipPhoneRow)
                                Adapt.InsertCommand = Builder.GetInsertCommand()
                            Else
                                Adapt.UpdateCommand = Builder.GetUpdateCommand()
                            End If
                            PerformUpdate(Adapt, Table)
                        End Using
                    End Using
                End Using
            End If

            ' Reaching here means success, or a blank MacNum that left RetVal at False.
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies the groups of settings named in CopyItems from Rec onto the existing VOIPPHONE row
    ''' for DestItem.MacNum. RecsChanged reports whether any column actually differed and was
    ''' written. BusyMessage and FwdBusy are not part of any copy group.
    ''' </summary>
    Public Function VoipPhone_Copy(Rec As dbVoipPhone, DestItem As CopyDestItem, FeatSet As FeatureSet, CopyItems As HashSet(Of DeviceEnums.ItemsToCopy), ByRef RecsChanged As Boolean) As Boolean

        Dim SelStr As String
        Dim VoipPhoneRow As DataRow
        Dim MacNum As String
        Dim RetVal As Boolean

        Try

            RetVal = True
            ' RecsChanged is cleared first, so an early failure reports no change.
            RecsChanged = False

            ' DestItem is dereferenced before any check. A Nothing DestItem raises an exception,
            ' which the Catch turns into a False result.
            MacNum = DestItem.MacNum

            ' make sure there's something to copy
            If Rec Is Nothing Then
                RetVal = False
            ElseIf CopyItems Is Nothing Then
                RetVal = False
            ElseIf CopyItems.Count = 0 Then
                RetVal = False
            End If

            ' A missing Rec, a missing CopyItems set or an empty CopyItems set skips the query
            ' entirely and returns False.
            If RetVal Then

                SelStr = "SELECT * " &
                    "FROM VOIPPHONE " &
                    "WHERE (MacNum='" & FixString(MacNum) & "')"

                Using Table As New DataTable("VOIPPHONE")
                    Using Adapt As Common.DbDataAdapter = GetDbDataAdapter(SelStr)
                        Adapt.FillSchema(Table, SchemaType.Source)
                        Adapt.Fill(Table)
                        ' The copy never creates a row. A destination MacNum with no VOIPPHONE row
                        ' returns False and changes nothing.
                        If Table.Rows.Count = 0 Then
                            ' can't copy to something that's not there
                            RetVal = False
                        Else
                            VoipPhoneRow = Table.Rows(0)

                            ' Each group follows the same rule: a column is assigned, and
                            ' RecsChanged is set, only when the stored value differs from Rec. For
                            ' example, an IdleTimeout of 30 copied onto a stored 30 leaves the row
                            ' untouched.
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.VPHIdleTimeout) Then
                                If (VoipPhoneRow("IdleTimeout") <> Rec.IdleTimeout) Then
                                    VoipPhoneRow("IdleTimeout") = Rec.IdleTimeout
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.VPHCallTimer) Then
                                If (VoipPhoneRow("CallTimer") <> Rec.CallTimer) Then
                                    VoipPhoneRow("CallTimer") = Rec.CallTimer
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.VPHXmtVol) Then
                                If (VoipPhoneRow("XmtVol") <> Rec.XmtVol) Then
                                    VoipPhoneRow("XmtVol") = Rec.XmtVol
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.VPHPassCode) Then
                                If (VoipPhoneRow("PassCode") <> Rec.PassCode) Then
                                    VoipPhoneRow("PassCode") = Rec.PassCode
                                    RecsChanged = True
                                End If
                            End If

                            ' VPHKeyTimeouts covers both the first-key and inter-key timeouts.
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.VPHKeyTimeouts) Then
                                If (VoipPhoneRow("FirstKeyTimeout") <> Rec.FirstKeyTimeout) Then
                                    VoipPhoneRow("FirstKeyTimeout") = Rec.FirstKeyTimeout
                                    RecsChanged = True
                                End If

                                If (VoipPhoneRow("InterKeyTimeout") <> Rec.InterKeyTimeout) Then
                                    VoipPhoneRow("InterKeyTimeout") = Rec.InterKeyTimeout
                                    RecsChanged = True
                                End If
                            End If

                            ' VPHCtrlKeys also carries StartKey and all three Switch fields,
                            ' not only the Relay ones.
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.VPHCtrlKeys) Then

                                If (VoipPhoneRow("StartKey") <> Rec.StartKey) Then
                                    VoipPhoneRow("StartKey") = Rec.StartKey
                                    RecsChanged = True
                                End If

                                If (VoipPhoneRow("RelayKey") <> Rec.RelayKey) Then
                                    VoipPhoneRow("RelayKey") = Rec.RelayKey
                                    RecsChanged = True
                                End If

                                If (VoipPhoneRow("RelayActivate") <> Rec.RelayActivate) Then
                                    VoipPhoneRow("RelayActivate") = Rec.RelayActivate
                                    RecsChanged = True
                                End If

                                If (VoipPhoneRow("RelayDeactivate") <> Rec.RelayDeactivate) Then
                                    VoipPhoneRow("RelayDeactivate") = Rec.RelayDeactivate
                                    RecsChanged = True
                                End If

                                If (VoipPhoneRow("SwitchKey") <> Rec.SwitchKey) Then
                                    VoipPhoneRow("SwitchKey") = Rec.SwitchKey
                                    RecsChanged = True
                                End If

                                If (VoipPhoneRow("SwitchActivate") <> Rec.SwitchActivate) Then
                                    VoipPhoneRow("SwitchActivate") = Rec.SwitchActivate
                                    RecsChanged = True
                                End If

                                If (VoipPhoneRow("SwitchDeactivate") <> Rec.SwitchDeactivate) Then
                                    VoipPhoneRow("SwitchDeactivate") = Rec.SwitchDeactivate
                                    RecsChanged = True
                                End If

                            End If

                            ' update records if needed
                            If RecsChanged Then

                                ' Only an update command is built because the row already exists.
                                ' When nothing differed, no write is sent at all.
                                Using Builder = GetDbCommandBuilder(Adapt)
                                    Adapt.UpdateCommand = Builder.GetUpdateCommand()
                                    PerformUpdate(Adapt, Table)
                                End Using

                            End If

                        End If
                    End Using
                End Using

            End If


        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        ' RetVal is False if validation failed, the destination was missing, or an exception was
        ' caught; otherwise it is True.
        Return RetVal


    End Function

    ''' <summary>
    ''' Deletes every VOIPPHONE row with this MacNum. It returns True even when no row matched, and
    ''' RecsChanged tells the two cases apart.
    ''' </summary>
    Public Function VoipPhone_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr As String

        Try

            RecsChanged = False

            CmdStr = "DELETE FROM VOIPPHONE " &
                     "WHERE (MacNum='" & FixString(MacNum) & "')"

            ' A positive count from PerformCommand is taken as the number of rows deleted, so any
            ' match sets RecsChanged.
            If PerformCommand(CmdStr) > 0 Then
                RecsChanged = True
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports whether at least one VOIPPHONE row has this MacNum.
    ''' </summary>
    Public Function VoipPhone_Exists(MacNum As String) As Boolean

        ' Assume that a VoipPhone record with this MacNum does not exist in the database
        ' until it has been proved otherwise. Start by preparing the return value.

        Dim SelStr As String
        Dim RetVal As Boolean = False

        Try

            ' See if any VoipPhone records exist with this MacNum

            SelStr = "SELECT COUNT(*) FROM VOIPPHONE " &
                "WHERE (MacNum='" & FixString(MacNum) & "')"

            ' A failed query is only traced and leaves RetVal False, so False means either no row
            ' was found or the query failed.
            If ExecuteIntQuery(SelStr) > 0 Then
                ' yes. This phone already exists.
                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Reads the VOIPPHONE row for MacNum into a new dbVoipPhone and returns True. It returns False
    ''' when no row matches or an exception is caught.
    ''' </summary>
    Public Function VoipPhone_GetItem(MacNum As String, ByRef Rec As dbVoipPhone) As Boolean

        Dim SelStr As String
        Dim VoipPhoneRow As DataRow
        Dim RetVal As Boolean

        Try

            RetVal = False

            SelStr = "SELECT * " &
                "FROM VOIPPHONE " &
                "WHERE (MacNum='" & FixString(MacNum) & "')"

            Using Table = FillDataTable("VOIPPHONE", SelStr)
                If Table.Rows.Count > 0 Then
                    VoipPhoneRow = Table.Rows(0)
                    ' Rec is replaced only when a row is found. If no row matches, the caller's
                    ' Rec is left exactly as passed in.
                    Rec = New dbVoipPhone
                    Rec.MacNum = VoipPhoneRow("MacNum")
                    Rec.IdleTimeout = VoipPhoneRow("IdleTimeout")
                    Rec.CallTimer = VoipPhoneRow("CallTimer")
                    Rec.BusyMessage = VoipPhoneRow("BusyMessage")
                    Rec.FwdBusy = VoipPhoneRow("FwdBusy")
                    Rec.XmtVol = VoipPhoneRow("XmtVol")
                    Rec.PassCode = VoipPhoneRow("PassCode")
                    Rec.StartKey = VoipPhoneRow("StartKey")
                    Rec.RelayKey = VoipPhoneRow("RelayKey")
                    Rec.RelayActivate = VoipPhoneRow("RelayActivate")
                    Rec.RelayDeactivate = VoipPhoneRow("RelayDeactivate")
                    Rec.SwitchKey = VoipPhoneRow("SwitchKey")
                    Rec.SwitchActivate = VoipPhoneRow("SwitchActivate")
                    Rec.SwitchDeactivate = VoipPhoneRow("SwitchDeactivate")
                    Rec.FirstKeyTimeout = VoipPhoneRow("FirstKeyTimeout")
                    Rec.InterKeyTimeout = VoipPhoneRow("InterKeyTimeout")
                    RetVal = True
                End If

            End Using

        Catch ex As Exception
            ' If a column conversion throws, for example on a null value, Rec already points at
            ' the new, partly filled object even though the result is False.
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal

    End Function

#End Region
#Region "OptionsVolume-Related Routines"

    ' VolumeOffsets table is intended to eventually support other PageStation types
    Public Function VolumeOffsets_AddEdit(OffRec As dbVolumeOffsets, ByRef ModifiedBoxes As List(Of String)) As Boolean

        ' VolumeOffsets_AddEdit applies one set of five offsets from OffRec to every box selected
        ' by the VolumeOffsets device condition and the state condition. It adds or updates each
        ' box's VOLUMEOFFSETS row, marks changed boxes in BOXES, and returns their MacNums in
        ' ModifiedBoxes.
        Dim SelStr As String

        Dim BoxRow As DataRow
        Dim VolOffRow As DataRow
        Dim BoxSelStr As String
        Dim StateStr As String
        Dim MacNum As String
        Dim RecChanged As Boolean
        Dim NeedUpdateInBoxesTable As Boolean = False
        Dim NeedUpdateInVolOffTable As Boolean = False

        Dim VolOffLow As Integer
        Dim VolOffMed As Integer
        Dim VolOffHigh As Integer
        Dim VolOffEmerg As Integer
        Dim VolOffAbs As Integer

        Dim RetVal As Boolean = False

        Try

            ' ModifiedBoxes is always replaced, so the caller gets an empty list on the early
            ' exits rather than its old contents.
            ModifiedBoxes = New List(Of String)

            VolOffLow = OffRec.VolOffLow
            VolOffMed = OffRec.VolOffMed
            VolOffHigh = OffRec.VolOffHigh
            VolOffEmerg = OffRec.VolOffEmerg
            VolOffAbs = OffRec.VolOffAbs

            ' select all enabled Documus boxes in the Boxes table that need update
            ' for this row set, read in MacNum and UpdateRequired

            BoxSelStr = DevConds_Build(New DevConditionParams(DeviceEnums.DevConditionTypes.VolumeOffsets))
            ' If either condition builder returns an empty string, the If below is skipped and the
            ' method returns False without reading or writing anything.
            StateStr = StateConds_Build(DeviceEnums.StateConditionTypes.AllStatesButNotInitialized)

            If (Len(BoxSelStr) > 0) And (Len(StateStr) > 0) Then

                ' Only MacNum and UpdateRequired are loaded, because those are the only BOXES
                ' columns this method reads or changes.
                SelStr = "SELECT MacNum, UpdateRequired " &
                    "FROM BOXES " &
                    "WHERE " & BoxSelStr & " AND " & StateStr &
                    " ORDER BY MacNum"

                Using BoxesTable As New DataTable("BOXES")
                    Using BoxesAdapt As Common.DbDataAdapter = GetDbDataAdapter(SelStr)
                        BoxesAdapt.FillSchema(BoxesTable, SchemaType.Source)
                        BoxesAdapt.Fill(BoxesTable)

                        ' Having no matching boxes counts as success with an empty ModifiedBoxes
                        ' list.
                        If (BoxesTable.Rows.Count = 0) Then
                            ' since no selected boxes, still need to exit with OK return value
                            RetVal = True
                        Else
                            ' got some boxes, update or add entry to Volume Offsets table
                            ' only update boxes whose volumes really changed; if box not changed, don't set its UpdateRequired

                            ' now open and fill the VolumeOffsets table
                            ' update options/volume entry in database for open table row
                            ' look for entry for current box (adapter from VolOffTable)

                            SelStr = "SELECT * " &
                                     "FROM VOLUMEOFFSETS " &
                                     "ORDER BY MacNum"

                            Using VolOffTable As New DataTable("VOLUMEOFFSETS")
                                Using VolOffAdapt As Common.DbDataAdapter = GetDbDataAdapter(SelStr)
                                    ' The whole VOLUMEOFFSETS table is loaded once, and FillSchema
                                    ' gives it a primary key. That key is what Rows.Find(MacNum)
                                    ' below relies on; without it, Find throws.
                                    VolOffAdapt.FillSchema(VolOffTable, SchemaType.Source)
                                    VolOffAdapt.Fill(VolOffTable)

                                    ' VolOffTable is filled in at this point: do the data update if we actually have any boxes selected

                                    For Each BoxRow In BoxesTable.Rows
                                        ' process a row from the BoxesTable, focusing in on Opt file and update status
                                        ' read in MacNum for use as key for reading record from VolOffTable

                                        ' initialize things
                                        RecChanged = False

                                        ' VolOffRow is reset on each pass so that no row from an
                                        ' earlier box carries over.
                                        VolOffRow = Nothing

                                        MacNum = BoxRow.Item("MacNum")

                                        ' try to find a record that matches MacNum
                                        VolOffRow = VolOffTable.Rows.Find(MacNum)

                                        ' A box with no offsets row gets a new one with all five
                                        ' values. Rows in VOLUMEOFFSETS for boxes outside the
                                        ' current selection are never touched.
                                        If VolOffRow Is Nothing Then

                                            ' initialize if no record yet created for this box
                                            VolOffRow = VolOffTable.NewRow
                                            VolOffRow("MacNum") = MacNum
                                            VolOffRow("VolOffLow") = VolOffLow
                                            VolOffRow("VolOffMed") = VolOffMed
                                            VolOffRow("VolOffHigh") = VolOffHigh
                                            VolOffRow("VolOffEmerg") = VolOffEmerg
                                            VolOffRow("VolOffAbs") = VolOffAbs

                                            VolOffTable.Rows.Add(VolOffRow)

                                            NeedUpdateInVolOffTable = True
                                            RecChanged = True

                                        ElseIf ((VolOffRow("VolOffLow") <> VolOffLow) _
                                                    Or (VolOffRow("VolOffMed") <> VolOffMed) _
                                                    Or (VolOffRow("VolOffHigh") <> VolOffHigh) _
                                                    Or (VolOffRow("VolOffEmerg") <> VolOffEmerg) _
                                                    Or (VolOffRow("VolOffAbs") <> VolOffAbs)) Then
                                            ' value has changed: update The volume offsets
                                            VolOffRow("VolOffLow") = VolOffLow
                                            VolOffRow("VolOffMed") = VolOffMed
                                            VolOffRow("VolOffHigh") = VolOffHigh
                                            VolOffRow("VolOffEmerg") = VolOffEmerg
                                            VolOffRow("VolOffAbs") = VolOffAbs

                                            ' An existing row is rewritten only if at least one of
                                            ' the five values differs. For example, stored values
                                            ' (0,0,0,0,0) with a request of (2,0,0,0,0) trigger
                                            ' the update, while a stored (2,0,0,0,0) is left alone
                                            ' and that box is not reported.
                                            NeedUpdateInVolOffTable = True
                                            RecChanged = True

                                        End If

                                        ' Only boxes that got a new or changed offsets row go into
                                        ' ModifiedBoxes. A box whose UpdateRequired was already
                                        ' True is still listed, but its BOXES row is not edited.
                                        If RecChanged Then

                                            ' data was changed: if option not already set, set update flags and add this box to list of boxes
                                            ' which need communication updates to memory

                                            ' set the update flags - only set the table's update flag if it's currently clear

                                            If (Not BoxRow.Item("UpdateRequired")) Then
                                                ' Only flags that change from False to True mark
                                                ' BoxesTable dirty, so BOXES is written only when at
                                                ' least one flag actually flips.
                                                BoxRow.Item("UpdateRequired") = True
                                                NeedUpdateInBoxesTable = True
                                            End If

                                            ' add box to list of modified boxes
                                            ModifiedBoxes.Add(MacNum)

                                        End If
                                    Next

                                    ' if changes present, process updates from tables to database if tables marked
                                    If NeedUpdateInVolOffTable Then

                                        ' process changes to VolOffTable
                                        Using VolOffBuilder = GetDbCommandBuilder(VolOffAdapt)
                                            ' Both commands are built because this single pass can
                                            ' contain a mix of newly added rows and modified rows.
                                            VolOffAdapt.InsertCommand = VolOffBuilder.GetInsertCommand()
                                            VolOffAdapt.UpdateCommand = VolOffBuilder.GetUpdateCommand()
                                            PerformUpdate(VolOffAdapt, VolOffTable)
                                        End Using

                                    End If

                                    ' The offsets are written before the BOXES flags. If the BOXES
                                    ' write throws, the new offsets stay stored and the result is
                                    ' False.
                                    If NeedUpdateInBoxesTable Then

                                        ' process changes to BoxesTable
                                        Using BoxesBuilder = GetDbCommandBuilder(BoxesAdapt)
                                            BoxesAdapt.UpdateCommand = BoxesBuilder.GetUpdateCommand()
                                            PerformUpdate(BoxesAdapt, BoxesTable)
                                        End Using

                                    End If

                                    ' True is set only after both optional writes have completed
                                    ' without an exception.
                                    RetVal = True

                                End Using
                            End Using
                        End If

                    End Using
                End Using

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' After an exception RetVal is False, but ModifiedBoxes may already list boxes and the
            ' VOLUMEOFFSETS changes may already be stored.
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Inserts one VOLUMEOFFSETS row directly, with no existence check. It returns True only when
    ''' PerformCommand reports exactly one affected row.
    ''' </summary>
    Public Function VolumeOffsets_Add(OffRec As dbVolumeOffsets) As Boolean

        Dim CmdStr As String
        Dim RetVal As Boolean = False

        Try

            ' Insert the actual values.
            ' Don't send in ID at all: it should be an integer primary key which will take care of itself.

            CmdStr = "INSERT INTO VOLUMEOFFSETS " &
                     "([MacNum], [VolOffLow], [VolOffMed], [VolOffHigh], [VolOffEmerg], [VolOffAbs]) " &
                     "VALUES (" &
                     "'" & FixString(OffRec.MacNum) & "', " &
                     OffRec.VolOffLow & ", " &
                     OffRec.VolOffMed & ", " &
                     OffRec.VolOffHigh & ", " &
                     OffRec.VolOffEmerg & ", " &
                     OffRec.VolOffAbs & ")"

            ' The integer offsets are concatenated as plain numbers. MacNum "X" with offsets 1 to
            ' 5 gives VALUES ('X', 1, 2, 3, 4, 5).
            If PerformCommand(CmdStr) = 1 Then
                RetVal = True
            End If
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try


    End Function

    ''' <summary>
    ''' Reports whether the stored boxes disagree, meaning more than one distinct combination of the
    ''' five offsets exists across all VOLUMEOFFSETS rows.
    ''' </summary>
    Public Function VolumeOffsets_ConflictsExist() As Boolean

        Dim SelStr As String

        Dim RetVal As Boolean = False

        Try

            SelStr = "SELECT COUNT(*) " &
                     "FROM (SELECT DISTINCT VolOffLow, VolOffMed, VolOffHigh, VolOffEmerg, VolOffAbs " &
                     "FROM VOLUMEOFFSETS)"


            ' For example, rows (1,2,3,4,5), (1,2,3,4,5) and (1,2,3,4,6) give two distinct sets,
            ' so the result is True. An empty table gives 0 and a uniform table gives 1, and both
            ' return False, as does a failed query.
            If ExecuteIntQuery(SelStr) > 1 Then
                ' yes: there are multiple sets of volume values for Doc boxes already in the table
                RetVal = True
            End If
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Deletes every VOLUMEOFFSETS row for this MacNum. It returns True whether or not a row
    ''' existed, and RecsChanged is True only when something was deleted.
    ''' </summary>
    Public Function VolumeOffsets_DeleteFromDevice(MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr As String

        Try

            RecsChanged = False

            CmdStr = "DELETE FROM VOLUMEOFFSETS " &
                "WHERE (MacNum='" & FixString(MacNum) & "')"

            If (PerformCommand(CmdStr) > 0) Then
                RecsChanged = True
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reports whether a VOLUMEOFFSETS row exists for MacNum. A failed query also returns False.
    ''' </summary>
    Public Function VolumeOffsets_Exists(MacNum As String) As Boolean

        Dim RetVal As Boolean
        Dim SelStr As String

        Try

            RetVal = False

            SelStr = "SELECT COUNT(*) FROM VOLUMEOFFSETS " &
                "WHERE (MacNum='" & FixString(MacNum) & "')"

            If ExecuteIntQuery(SelStr) > 0 Then
                ' yes: an entry is present for the passed MacNum
                RetVal = True
            End If
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' The output record comes first here, unlike VoipPhone_GetItem, so calls must pass the
    ''' arguments in that order.
    ''' </summary>
    Public Function VolumeOffsets_GetItem(ByRef OffRec As dbVolumeOffsets, MacNum As String) As Boolean

        Dim SelStr As String
        Dim OffRow As DataRow
        Dim RetVal As Boolean = False

        Try

            ' look for a matching entry in the volume values table

            SelStr = "SELECT * " &
                     "FROM VOLUMEOFFSETS " &
                     "WHERE (MacNum='" & FixString(MacNum) & "')"

            Using Table = FillDataTable("VOLUMEOFFSETS", SelStr)
                If Table.Rows.Count > 0 Then
                    ' have the data: read it out and return
                    OffRow = Table.Rows(0)
                    ' OffRec is replaced only when a row is found. Otherwise the caller's value
                    ' stays unchanged.
                    OffRec = New dbVolumeOffsets()
                    OffRec.MacNum = OffRow("MacNum")
                    OffRec.VolOffLow = OffRow("VolOffLow")
                    OffRec.VolOffMed = OffRow("VolOffMed")
                    OffRec.VolOffHigh = OffRow("VolOffHigh")
                    OffRec.VolOffEmerg = OffRow("VolOffEmerg")
                    OffRec.VolOffAbs = OffRow("VolOffAbs")

                    RetVal = True
                End If
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try

    End Function

    ' Given a priority level type, return:
    '- A two-dimensional integer array in which each row contains a collection of:
    '   - An actual volume offset value
    '   - The number of table entries having this volume offset value, with the most commonly used values being in the array preferentially
    '- The number of records in the array.
    Public Function VolumeOffsets_GetInfo(PriorityType As Integer, ByRef OffArray(,) As Integer, ByRef NumRecs As Integer) As Boolean

        ' VolumeOffsets_GetInfo returns a histogram of one offset column across all VOLUMEOFFSETS
        ' rows. It can report success with NumRecs of 0 and OffArray of Nothing.
        Dim SelStr As String
        Dim Row As DataRow
        Dim Ndx As Integer
        Dim OffType As String
        Dim RetVal As Boolean = False

        Try

            ' first make sure we're selecting a correct type of volume offset to read in
            Select Case PriorityType
                ' Each Priorities member maps to one fixed column name. Because of this, only
                ' these five names can ever be placed into the SQL text below.
                Case Priorities.Low
                    OffType = "VolOffLow"
                Case Priorities.Medium
                    OffType = "VolOffMed"
                Case Priorities.High
                    OffType = "VolOffHigh"
                Case Priorities.Emergency
                    OffType = "VolOffEmerg"
                Case Priorities.Absolute
                    OffType = "VolOffAbs"
                Case Else
                    OffType = ""
            End Select

            ' An unrecognised priority is treated as success with an empty result, not as an
            ' error.
            If (Len(OffType) = 0) Then
                ' no matching priority type: return an empty result
                NumRecs = 0
                OffArray = Nothing
                RetVal = True
            Else
                ' got a valid priority level
                ' grab the actual array entries, sorted by usage frequency
                SelStr = "SELECT " & OffType & ", " &
                                "COUNT(*) AS NumEntries " &
                         "FROM VOLUMEOFFSETS " &
                         "GROUP BY " & OffType & " " &
                         "ORDER BY COUNT(*) DESC, " & OffType & " DESC"

                ' The rows are grouped by the chosen column and sorted by count, then by value,
                ' both descending. For example, VolOffLow values 3, 3, 5, 5, 1 give the rows
                ' (5,2), (3,2), (1,1), so ties go to the higher value.
                Using Table = FillDataTable("VOLUMEOFFSETS", SelStr)
                    NumRecs = Table.Rows.Count
                    If NumRecs = 0 Then
                        OffArray = Nothing
                        RetVal = True
                    Else
                        ' allocate new array of the correct/needed size
                        ReDim OffArray(NumRecs - 1, 1)

                        ' OffArray has NumRecs rows and two columns: column 0 holds the offset
                        ' value and column 1 holds how many boxes use it.
                        For Ndx = 0 To NumRecs - 1
                            Row = Table.Rows(Ndx)
                            OffArray(Ndx, 0) = Row.Item(OffType)
                            OffArray(Ndx, 1) = Row.Item("NumEntries")
                        Next

                        RetVal = True

                    End If
                End Using
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        Finally
            ' Finally clears the outputs after any failure, so a caller never gets a partly filled
            ' array together with a stale count.
            If Not RetVal Then
                OffArray = Nothing
                NumRecs = 0
            End If
        End Try

    End Function

#End Region
#Region "IgnoreList-Related Routines"

    ''' <summary>
    ''' Inserts an IGNORELIST row for IgnoreRec.MacNum, or updates the BoxName of the first matching
    ''' row. It returns True once the write completes. Unlike VoipPhone_AddEdit, it does not reject
    ''' a blank MacNum.
    ''' </summary>
    Public Function IgnoreList_AddEdit(IgnoreRec As dbIgnoreList) As Boolean

        Dim SelStr As String
        Dim IgnoreRow As DataRow
        Dim RetVal As Boolean = False

        Try

            SelStr = "SELECT * " &
                     "FROM IGNORELIST " &
                     "WHERE MacNum='" & FixString(IgnoreRec.MacNum) & "'"

            Using IgnoreTable As New DataTable("IGNORELIST")
                Using IgnoreAdapt As Common.DbDataAdapter = GetDbDataAdapter(SelStr)
                    IgnoreAdapt.FillSchema(IgnoreTable, SchemaType.Source)
                    IgnoreAdapt.Fill(IgnoreTable)

                    ' add the ignorelist record if it's not in the table already
                    If (IgnoreTable.Rows.Count = 0) Then
                        ' MacNum is written only on insert. An existing row keeps its key, and
                        ' only BoxName changes.
                        IgnoreRow = IgnoreTable.NewRow()
                        IgnoreRow.Item("MacNum") = IgnoreRec.MacNum
                        IgnoreRow.Item("BoxName") = IgnoreRec.BoxName
                        IgnoreTable.Rows.Add(IgnoreRow)
                    Else
                        ' set this row to the value in the IgnoreEntry
                        IgnoreRow = IgnoreTable.Rows(0)
                        IgnoreRow.Item("BoxName") = IgnoreRec.BoxName
                    End If

                    ' Both commands are set so that the same update call can handle either the
                    ' inserted row or the modified row.
                    Using IgnoreBuilder = GetDbCommandBuilder(IgnoreAdapt)

                        ' write changes back to database
                        IgnoreAdapt.InsertCommand = IgnoreBuilder.GetInsertCommand()
                        IgnoreAdapt.UpdateCommand = IgnoreBuilder.GetUpdateCommand()
                        PerformUpdate(IgnoreAdapt, IgnoreTable)

                        ' Only reached when PerformUpdate returns without throwing. Any exception
                        ' leaves the result False.
                        RetVal = True

                    End Using
                End Using
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try


    End Function

#End Region


End Class
