' Keeps the FLASHERS table (one row per flasher, keyed by MacNum and a zero-based FlashNum) and
' the FLASHGROUPS table in line with box settings, as part of BaseAccess. Most methods build one
' SQL string with FixString, FixBool and BoolCond and run it through PerformCommand or
' FillDataTable, treating a positive PerformCommand result as "rows were affected". Every method
' logs exceptions to Trace and returns False instead of throwing, and the ByRef change flags are
' reset first so a failure reports no change. Flashers_SetOption drives the others in a fixed
' order: resize the box, trim extra rows, fill missing numbers, drop the box's groups, then
' validate. Flashers_ToggleUseGroups edits fetched rows in place through a data adapter and
' command builder rather than a single UPDATE.
Option Explicit On
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Flashers"

    ''' <summary>
    ''' Turns off audio paging and zeroes the audio priority on every flasher of one box. The WHERE
    ''' clause only matches rows where paging is on or the priority is non-zero, so the affected-row
    ''' count reflects real changes. A True return means the command ran, not that anything changed;
    ''' RecsChanged carries that.
    ''' </summary>
    Public Function Flashers_ClearAudio(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            ' Reset before the command so that a caller still sees False when the Catch path is
            ' taken.
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET AudioPage=" & FixBool(False) & ", AudioPriority=0 " _
                        & "WHERE (MacNum='" & FixString(MacNum) & "') AND (" & BoolCond("AudioPage", True) & " OR (AudioPriority <> 0))"
            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Text counterpart of Flashers_ClearAudio: clears TextPage and TextPriority for one box,
    ''' matching only rows that actually differ so RecsChanged is True only when something was
    ''' altered.
    ''' </summary>
    Public Function Flashers_ClearText(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET TextPage=" & FixBool(False) & ", TextPriority=0 " _
                        & "WHERE (MacNum='" & FixString(MacNum) & "') AND (" & BoolCond("TextPage", True) & " OR (TextPriority <> 0))"
            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears FlashOnCalls for all of a box's flashers; rows already False are excluded, so a
    ''' repeat call returns True with RecsChanged False.
    ''' </summary>
    Public Function Flashers_ClearOnCalls(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET FlashOnCalls=" & FixBool(False) _
                        & " WHERE (MacNum='" & FixString(MacNum) & "') AND " & BoolCond("FlashOnCalls", True)
            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears UseGroups for every flasher of one box, again only touching rows where it is set so
    ''' the change flag stays accurate.
    ''' </summary>
    Public Function Flashers_ClearUseGroups(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET UseGroups=" & FixBool(False) _
                        & " WHERE (MacNum='" & FixString(MacNum) & "') AND " & BoolCond("UseGroups", True)
            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every flasher row for the MAC. A MAC with no rows still returns True, just with
    ''' RecsChanged False.
    ''' </summary>
    Public Function Flashers_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "DELETE FROM FLASHERS WHERE (MacNum='" & FixString(MacNum) & "')"

            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps only FlashNum 0 through NumFlashers-1 for the box. For example, NumFlashers 3 deletes
    ''' rows 3, 4 and up; NumFlashers 0 deletes every row whose FlashNum is zero or more.
    ''' </summary>
    Public Function Flashers_DeleteExtra(ByVal MacNum As String, ByVal NumFlashers As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "DELETE FROM FLASHERS WHERE (MacNum='" & FixString(MacNum) & "')" _
                        & " AND (FlashNum >= " & NumFlashers & ")"

            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns flasher records in a list, either for one MAC ordered by FlashNum or, when MacNum is
    ''' empty, for every box ordered by MacNum then FlashNum.
    ''' </summary>
    Public Function Flashers_GetAll(ByVal MacNum As String, ByRef FlashRecs As List(Of dbFlasher)) As Boolean
        Dim Rec As dbFlasher
        Dim DR As DataRow
        Dim Cmd As String
        Dim OK As Boolean

        Try
            OK = True
            ' Created before the query so the caller always gets a list object back, even when the
            ' read fails.
            FlashRecs = New List(Of dbFlasher)

            Cmd = "SELECT * FROM FLASHERS "

            If (MacNum.Length > 0) Then
                Cmd = Cmd & "WHERE MacNum='" & FixString(MacNum) & "' ORDER BY FlashNum"
            Else
                Cmd = Cmd & "ORDER BY MacNum, FlashNum"
            End If

            Using DT = FillDataTable("FLASHERS", Cmd)

                For Each DR In DT.Rows
                    Rec = New dbFlasher

                    ' A row that Flashers_GetRowValues rejects marks the whole call as failed, but
                    ' the loop keeps going over the remaining rows.
                    If Flashers_GetRowValues(DR, Rec) Then
                        FlashRecs.Add(Rec)
                    Else
                        OK = False
                    End If
                Next
            End Using

            Return OK
        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' Finally runs after the Return value is chosen, so a failed call hands back an empty
            ' list rather than a partial one.
            If Not OK AndAlso FlashRecs IsNot Nothing Then
                FlashRecs.Clear()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Dictionary overload keyed by FlashNum for a single MAC; there is no all-boxes branch here.
    ''' Unlike the list overload, the dictionary is not emptied on failure, so rows converted before
    ''' a failure stay in it.
    ''' </summary>
    Public Function Flashers_GetAll(ByVal MacNum As String, ByRef Recs As Dictionary(Of Integer, dbFlasher)) As Boolean
        Dim Cmd As String
        Dim OK As Boolean
        Dim FlashNum As Integer
        Dim Rec As dbFlasher
        Dim DR As DataRow

        Try
            OK = True

            Recs = New Dictionary(Of Integer, dbFlasher)

            Cmd = "SELECT * FROM FLASHERS WHERE (MacNum='" & FixString(MacNum) & "')" _
                        & " ORDER BY FlashNum"

            Using DT = FillDataTable("FLASHERS", Cmd)
                For Each DR In DT.Rows
                    ' The key is read from the FlashNum column directly, before and independently
                    ' of Flashers_GetRowValues. Two rows with the same FlashNum would make
                    ' Dictionary.Add throw, which ends in the Catch and a False return.
                    FlashNum = CInt(DR("FlashNum"))
                    Rec = New dbFlasher

                    If Flashers_GetRowValues(DR, Rec) Then
                        Recs.Add(FlashNum, Rec)
                    Else
                        OK = False
                    End If
                Next
            End Using

            Return OK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads one flasher by MAC and number. Rec is only replaced when a row exists, and the result
    ''' is True only when that row was found and converted; no match returns False with Rec
    ''' untouched.
    ''' </summary>
    Public Function Flashers_GetItem(ByRef Rec As dbFlasher, ByVal MacNum As String, ByVal FlashNum As Integer) As Boolean
        Dim DR As DataRow
        Dim Cmd As String
        Dim OK As Boolean

        Try
            Cmd = "SELECT * FROM FLASHERS WHERE (MacNum='" & FixString(MacNum) & "') AND (FlashNum=" & FlashNum & ")"
            Using DT = FillDataTable("FLASHERS", Cmd)
                If DT.Rows.Count > 0 Then
                    DR = DT.Rows(0)
                    Rec = New dbFlasher

                    If Flashers_GetRowValues(DR, Rec) Then
                        OK = True
                    End If
                End If
            End Using

            Return OK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return OK
        End Try
    End Function

    ''' <summary>
    ''' Collects the FlashNum values already stored for a box. Flashers_SetOption uses it to find
    ''' which numbers still need rows. An empty set with True means the box has no flasher rows.
    ''' </summary>
    Public Function Flashers_GetLoadedNums(ByVal MacNum As String, ByRef FlashNums As HashSet(Of Integer)) As Boolean
        Dim Cmd As String
        Dim FlashNum As Integer

        Try
            FlashNums = New HashSet(Of Integer)

            Cmd = "SELECT FlashNum FROM FLASHERS" _
                        & " WHERE (MacNum='" & FixString(MacNum) & "')" _
                        & " ORDER BY FlashNum"
            Using DT = FillDataTable("FLASHERS", Cmd)
                If DT.Rows.Count > 0 Then
                    For Each DR As DataRow In DT.Rows
                        FlashNum = CInt(DR("FlashNum"))
                        FlashNums.Add(FlashNum)
                    Next
                End If
            End Using

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes a loaded box have exactly NumFlashers flasher rows. New rows take their settings from
    ''' BaseRec. Returns False without touching anything when BaseRec is Nothing, the box is
    ''' unknown, or its ScanState is not StateLoaded.
    ''' </summary>
    Public Function Flashers_SetOption(ByVal BaseRec As dbFlasher, ByVal NumFlashers As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim i As Integer
        Dim MacNum As String
        Dim Rec As dbFlasher = Nothing
        Dim Box As dbBox = Nothing
        Dim Recs As List(Of dbFlasher) = Nothing
        Dim FlashNums As HashSet(Of Integer) = Nothing
        Dim OK As Boolean
        Dim OtherChange As Boolean
        Dim GroupsAdded As Boolean

        Try
            OK = True
            RecsChanged = False

            OtherChange = False
            GroupsAdded = False

            ' MacNum for every step below comes from BaseRec, so BaseRec's FlashNum is ignored.
            If (BaseRec Is Nothing) Then
                OK = False
            Else
                MacNum = BaseRec.MacNum

                If Not Boxes_GetItem(Box, MacNum) Then
                    OK = False
                ElseIf (Box.ScanState <> ScanStates.StateLoaded) Then
                    OK = False
                Else
                    ' Only writes the box's count when it differs. Example: the box has 4 and
                    ' NumFlashers is 2, so the count is stored and OtherChange is set because
                    ' flashers disappear.
                    If OK AndAlso Box.Flashers <> NumFlashers Then
                        If Not Boxes_SetNumFlashers(MacNum, NumFlashers) Then
                            OK = False
                        Else
                            RecsChanged = True
                            ' Growth alone does not set OtherChange; the added rows are reported
                            ' later through GroupsAdded instead.
                            If (Box.Flashers > NumFlashers) Then
                                OtherChange = True
                            End If
                        End If
                    End If

                    If OK Then
                        Dim AnyDeleted As Boolean

                        ' Runs even when the stored count was already right, so stray rows
                        ' numbered at or above NumFlashers are still removed.
                        If Not Flashers_DeleteExtra(MacNum, NumFlashers, AnyDeleted) Then
                            OK = False
                        ElseIf (AnyDeleted) Then
                            RecsChanged = True
                            OtherChange = True
                        End If
                    End If

                    ' With NumFlashers 0 the earlier delete has already emptied the box, so there
                    ' is nothing to fill.
                    If NumFlashers > 0 Then
                        If OK AndAlso Not Flashers_GetLoadedNums(MacNum, FlashNums) Then
                            OK = False
                        End If

                        If OK Then
                            Recs = New List(Of dbFlasher)

                            For i = 0 To (NumFlashers - 1)
                                ' Only missing numbers get new rows; existing rows keep their own
                                ' settings. Example: loaded {0,1} with NumFlashers 4 adds rows 2
                                ' and 3, both copied from BaseRec.
                                If Not FlashNums.Contains(i) Then
                                    Rec = New dbFlasher
                                    Rec.MacNum = MacNum
                                    Rec.FlashNum = i
                                    Rec.TextPage = BaseRec.TextPage
                                    Rec.AudioPage = BaseRec.AudioPage
                                    Rec.TextPriority = BaseRec.TextPriority
                                    Rec.AudioPriority = BaseRec.AudioPriority
                                    Rec.UseGroups = BaseRec.UseGroups
                                    Rec.FlashOnCalls = BaseRec.FlashOnCalls

                                    Recs.Add(Rec)
                                End If
                            Next

                            If Recs.Count > 0 Then
                                If Flashers_Add(Recs) Then
                                    RecsChanged = True
                                    ' New rows inherit UseGroups from BaseRec, so groups need
                                    ' validating only when that flag was True.
                                    GroupsAdded = BaseRec.UseGroups
                                Else
                                    OK = False
                                End If
                            End If
                        End If
                    End If

                    ' The box's flash groups are dropped on every successful pass, even when no
                    ' flasher row changed.
                    If OK AndAlso Not FlashGroups_DeleteBox(MacNum, True) Then
                        OK = False
                    End If

                    ' Validation runs only when rows were added with UseGroups set or when
                    ' flashers were removed; the two flags tell FlashGroups_Validate which kind of
                    ' change happened.
                    If OK AndAlso (GroupsAdded Or OtherChange) AndAlso Not FlashGroups_Validate(GroupsAdded, OtherChange) Then
                        OK = False
                    End If
                End If
            End If

            Return OK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets every flasher's UseGroups to the requested value across all boxes. Rows are only
    ''' switched on when the box's device type supports flash groups at its version. AnyChanged
    ''' reports whether any row or group record changed.
    ''' </summary>
    Public Function Flashers_ToggleUseGroups(ByVal UseGroups As Boolean, ByRef AnyChanged As Boolean) As Boolean
        Dim Cmd As String
        Dim DT As DataTable
        Dim Adapter As DbDataAdapter
        Dim CmdBldr As DbCommandBuilder
        Dim Box As dbBox
        Dim DR As DataRow
        Dim AnyError As Boolean
        Dim UseGroupsChanged As Boolean

        Dim FoundMac As Boolean

        Dim MacNum As String
        Dim DevType As Integer
        Dim BoxVersion As Version
        Dim FlashStyle As VoipDeviceInfo.DeviceEnums.FlashStyles
        Dim MenuItem As Boolean
        Dim BoxCond As DataSupport.BoxConditions
        Dim MacNums As HashSet(Of String)
        Dim FlashMacs As HashSet(Of String)
        Dim Recs As Dictionary(Of String, dbBox) = Nothing

        Try
            AnyError = False
            AnyChanged = False
            UseGroupsChanged = False
            FoundMac = False

            ' First get any flashers whose Use Groups setting differs from the requested one
            Cmd = "SELECT * FROM FLASHERS" _
                            & " WHERE " & BoolCond("UseGroups", Not UseGroups)

            ' Only rows whose UseGroups differs from the request are loaded, so rows already in
            ' the requested state are never rewritten.
            DT = New DataTable("FLASHERS")
            Using DT
                Adapter = GetDbDataAdapter(Cmd)

                Using Adapter
                    ' FillSchema brings in the table's key columns. The command builder below
                    ' needs them to generate an UPDATE that targets each row.
                    Adapter.FillSchema(DT, SchemaType.Source)
                    Adapter.Fill(DT)

                    If DT.Rows.Count > 0 Then
                        MacNums = New HashSet(Of String)
                        FlashMacs = New HashSet(Of String)

                        For Each DR In DT.Rows
                            MacNum = CStr(DR("MacNum"))
                            MacNums.Add(MacNum)
                        Next

                        ' All boxes for the affected MACs are fetched in one call instead of one
                        ' lookup per row.
                        BoxCond = New BoxConditions
                        BoxCond.SelectedMacs = MacNums
                        If Not Boxes_GetAll(Recs, BoxCond) Then
                            AnyError = True
                        Else
                            For Each DR In DT.Rows
                                Box = Nothing
                                MenuItem = False
                                MacNum = CStr(DR("MacNum"))

                                ' A row whose box record is missing is left as it is and sets
                                ' FoundMac. Later, that flag blocks wiping the group table when
                                ' switching groups off.
                                If Not Recs.TryGetValue(MacNum, Box) Then
                                    FoundMac = True
                                Else

                                    ' Switching off needs no device check; the row simply loses
                                    ' UseGroups.
                                    If Not UseGroups Then
                                        MenuItem = True
                                        DR("UseGroups") = False
                                    Else
                                        DevType = Box.DevType
                                        BoxVersion = Box.GetVersion()
                                        FlashStyle = DEVINFO(DevType).FlashStyle

                                        ' When switching on, the device type's FlashGroups feature
                                        ' must exist for this box's version; otherwise the row is
                                        ' left unchanged and does not count as a change.
                                        If DEVINFO(DevType).FlashGroups.HasFeature(BoxVersion) Then
                                            MenuItem = True
                                            DR("UseGroups") = True
                                            ' When groups take over, paging is enabled with
                                            ' priority 0 for each channel the flash style
                                            ' supports. A text-only style, for example, leaves the
                                            ' audio columns as they were.
                                            If DeviceInfo.CanFlashAudio(FlashStyle) Then
                                                DR("AudioPage") = True
                                                DR("AudioPriority") = 0
                                            End If
                                            If DeviceInfo.CanFlashText(FlashStyle) Then
                                                DR("TextPage") = True
                                                DR("TextPriority") = 0
                                            End If
                                        End If
                                    End If

                                    If MenuItem Then
                                        UseGroupsChanged = True
                                        ' Boxes that already carry UpdateRequired are left out, so
                                        ' only newly affected boxes get flagged.
                                        If Not Box.UpdateRequired Then
                                            FlashMacs.Add(MacNum)
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Only the UpdateCommand is built because rows are only modified, never
                        ' inserted or deleted here.
                        If Not AnyError And UseGroupsChanged Then
                            CmdBldr = GetDbCommandBuilder(Adapter)

                            Using CmdBldr
                                Adapter.UpdateCommand = CmdBldr.GetUpdateCommand()
                                Call PerformUpdate(Adapter, DT)
                            End Using
                        End If

                        ' Changed boxes are marked as needing an update only after the row edits
                        ' have been written.
                        If (Not AnyError And FlashMacs.Count > 0) Then
                            If Not Boxes_SetUpdateRequired(True, FlashMacs) Then
                                AnyError = True
                            End If
                        End If
                    End If
                End Using
            End Using

            If Not AnyError Then
                ' Turning groups on always revalidates groups, even when no row changed.
                If UseGroups Then
                    If Not FlashGroups_Validate(True, False) Then
                        AnyError = True
                    End If
                ElseIf Not FoundMac AndAlso Not Flashers_AnyUseGroups(True) Then
                    Cmd = "DELETE FROM FLASHGROUPS"
                    If (PerformCommand(Cmd) > 0) Then
                        ' Removing group records counts as a change even if no flasher row was
                        ' edited.
                        UseGroupsChanged = True
                    End If
                End If
            End If

            Return Not AnyError
        Catch ex As Exception
            AnyError = True
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' This gets done no matter what happens
            If Not AnyError Then
                ' AnyChanged is only set on success; after an error it keeps the False given at
                ' the start.
                AnyChanged = UseGroupsChanged
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes one flasher's AudioPage and AudioPriority. The extra condition matches only when a
    ''' value differs. Example: the record has AudioPage True and priority 2, and the row already
    ''' holds True and 2, so nothing matches and RecsChanged stays False.
    ''' </summary>
    Public Function Flashers_UpdateAudio(ByVal FlashRec As dbFlasher, ByVal SkipUseGroups As Boolean,
                                         ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET AudioPage=" & FixBool(FlashRec.AudioPage) & ", AudioPriority=" & FlashRec.AudioPriority &
                " WHERE (MacNum='" & FixString(FlashRec.MacNum) & "') AND (FlashNum=" & FlashRec.FlashNum & ")" &
                " AND (" & BoolCond("AudioPage", Not FlashRec.AudioPage) & " OR (AudioPriority <> " & FlashRec.AudioPriority & "))"

            ' With SkipUseGroups, flashers in group mode are left alone because the row must also
            ' have UseGroups False.
            If SkipUseGroups Then
                Cmd &= " AND " & BoolCond("UseGroups", False)
            End If

            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Text counterpart of Flashers_UpdateAudio: writes TextPage and TextPriority for one flasher,
    ''' only when either differs, and optionally skips flashers that use groups.
    ''' </summary>
    Public Function Flashers_UpdateText(ByVal FlashRec As dbFlasher, ByVal SkipUseGroups As Boolean,
                                        ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET TextPage=" & FixBool(FlashRec.TextPage) & ", TextPriority=" & FlashRec.TextPriority &
                " WHERE (MacNum='" & FixString(FlashRec.MacNum) & "') AND (FlashNum=" & FlashRec.FlashNum & ")" &
                " AND (" & BoolCond("TextPage", Not FlashRec.TextPage) & " OR (TextPriority <> " & FlashRec.TextPriority & "))"

            If SkipUseGroups Then
                Cmd &= " AND " & BoolCond("UseGroups", False)
            End If

            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets FlashOnCalls for one flasher and matches only when the stored value is the opposite, so
    ''' RecsChanged means a real change.
    ''' </summary>
    Public Function Flashers_UpdateOnCalls(ByVal FlashRec As dbFlasher, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET FlashOnCalls=" & FixBool(FlashRec.FlashOnCalls) &
                " WHERE (MacNum='" & FixString(FlashRec.MacNum) & "') AND (FlashNum=" & FlashRec.FlashNum & ") AND " &
                BoolCond("FlashOnCalls", Not FlashRec.FlashOnCalls)

            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets UseGroups for one flasher, matching only when the stored flag differs, so an unchanged
    ''' flag leaves RecsChanged False.
    ''' </summary>
    Public Function Flashers_UpdateUseGroups(ByVal FlashRec As dbFlasher, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            RecsChanged = False
            Cmd = "UPDATE FLASHERS SET UseGroups=" & FixBool(FlashRec.UseGroups) &
                " WHERE (MacNum='" & FixString(FlashRec.MacNum) & "') AND (FlashNum=" & FlashRec.FlashNum & ") AND " &
                BoolCond("UseGroups", Not FlashRec.UseGroups)

            If PerformCommand(Cmd) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

#End Region

#Region "FlashGroups"
    ''' <summary>
    ''' Inserts flash group records and never updates existing ones. A record is stored under the
    ''' all-zeros MacNum if no row for its GroupID is there yet. Otherwise it is stored under its
    ''' own MAC when its FlashState differs from that row and no MAC row exists.
    ''' </summary>
    Public Function FlashGroups_AddForMac(ByVal MacNum As String, ByVal ClearFirst As Boolean, ByVal Recs As List(Of dbFlashGroup)) As Boolean
        Dim Cmd As String
        Dim OK As Boolean
        Dim DR As DataRow
        Dim DT As DataTable
        Dim Adapter As DbDataAdapter
        Dim RecAdded As Boolean
        Dim RowKey(1) As Object

        Try
            OK = True
            RecAdded = False

            ' With ClearFirst, the all-zeros MacNum empties the whole table, while any other
            ' MacNum removes only its own rows. The delete's result is not checked.
            If ClearFirst Then
                If MacNum = "00-00-00-00-00-00" Then
                    Cmd = "DELETE FROM FLASHGROUPS"
                    PerformCommand(Cmd)
                Else
                    Cmd = "DELETE FROM FLASHGROUPS WHERE (MacNum='" & FixString(MacNum) & "')"
                    PerformCommand(Cmd)
                End If
            End If

            If Recs IsNot Nothing AndAlso Recs.Count > 0 Then
                ' Rows for both the all-zeros key and this MAC are loaded, since the loop checks
                ' both. With a single record the query is narrowed to its GroupID.
                Cmd = "SELECT * FROM FLASHGROUPS WHERE ((MacNum='00-00-00-00-00-00') OR (MacNum='" & FixString(MacNum) & "'))"
                If Recs.Count = 1 Then
                    Cmd = Cmd & " AND (GroupID='" & FixString(Recs(0).GroupID) & "')"
                End If

                DT = New DataTable("FLASHGROUPS")
                Using DT
                    Adapter = GetDbDataAdapter(Cmd)

                    Using Adapter
                        Adapter.FillSchema(DT, SchemaType.Source)
                        Adapter.Fill(DT)

                        For Each Rec As dbFlashGroup In Recs
                            ' Records belonging to another MAC or with a blank GroupID are skipped
                            ' without error.
                            If Rec.MacNum = MacNum AndAlso Not String.IsNullOrWhiteSpace(Rec.GroupID) Then
                                ' Check to see if "local" global record exists
                                RowKey(0) = "00-00-00-00-00-00"
                                ' Rows.Find uses the primary key loaded by FillSchema, so RowKey
                                ' must list MacNum then GroupID in the table's key order.
                                RowKey(1) = Rec.GroupID
                                DR = DT.Rows.Find(RowKey)

                                If DR Is Nothing Then
                                    ' "Local" global record does not exist - add it
                                    DR = DT.NewRow()
                                    DR("MacNum") = "00-00-00-00-00-00"
                                    DR("GroupID") = Rec.GroupID
                                    DR("FlashState") = Rec.FlashState
                                    DT.Rows.Add(DR)
                                    RecAdded = True
                                ElseIf MacNum <> "00-00-00-00-00-00" _
                                       AndAlso DR("FlashState") <> Rec.FlashState Then
                                    ' There was no local record for the MAC address, but the flash state is different
                                    ' This qualifies as an add
                                    RowKey(0) = MacNum
                                    RowKey(1) = Rec.GroupID
                                    DR = DT.Rows.Find(RowKey)

                                    If DR Is Nothing Then
                                        DR = DT.NewRow()
                                        DR("MacNum") = MacNum
                                        DR("GroupID") = Rec.GroupID
                                        DR("FlashState") = Rec.FlashState
                                        DT.Rows.Add(DR)
                                        RecAdded = True
                                    End If
                                End If
                            End If
                        Next

                        ' Only the InsertCommand is generated, because the loop only adds rows.
                        If RecAdded Then
                            Dim CmdBldr As DbCommandBuilder

                            CmdBldr = GetDbCommandBuilder(Adapter)
                            Using CmdBldr
                                Adapter.InsertCommand = CmdBldr.GetInsertCommand()
                                Call PerformUpdate(Adapter, DT)
                            End Using
                        End If
                    End Using
                End Using
            End If

            ' OK only turns False in the Catch, so a normal run returns True even when nothing was
            ' inserted.
            Return OK
        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString())
            Return OK
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any flash group row has FlashState set. A query error is logged and also
    ''' yields False, so False means either none are active or the check failed.
    ''' </summary>
    Public Function FlashGroups_AnyActive() As Boolean
        Dim Cmd As String
        Dim AnyActive As Boolean

        Try
            AnyActive = False
            Cmd = "SELECT COUNT(*) FROM FLASHGROUPS WHERE " + BoolCond("FlashState", True)
            If (ExecuteIntQuery(Cmd) > 0) Then
                AnyActive = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return AnyActive
    End Function
#End Region

End Class
