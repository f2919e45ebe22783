' Reads and writes the per-device settings rows of the PROPERTIES table, keyed by MacNum, and
' switches the PolyEnabled flag of POLYCOM rows. Every method builds its SQL as concatenated text,
' with strings passed through FixString and booleans through FixBool, then runs it through helpers
' such as PerformCommand, ExecuteIntQuery, FillDataTable and GetDbDataAdapter. Every method
' catches all exceptions, writes them to Trace and returns a default (False, "" or Unknown)
' instead of throwing. The bulk methods take their device filter from DevConds_Build and do
' nothing when it returns an empty condition. Properties_CopySettings loads one destination row,
' overwrites only the fields that are both selected and supported, and saves only when something
' differed.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Private Data"
#End Region

    '********************************************************************************
    ' POLYCOM related Functions
    '********************************************************************************

#Region "POLYCOM related Functions"

    ''' <summary>
    ''' Sets PolyEnabled to NewState on POLYCOM rows whose box is loaded and matches the Polycom
    ''' device condition, first marking those boxes UpdateRequired. Returns True when the condition
    ''' is non-empty and both commands ran, even if no rows changed; AnyChanged reports whether
    ''' either command touched a row.
    ''' </summary>
    Public Function Polycom_SetEnabled(NewState As Boolean, ByRef AnyChanged As Boolean) As Boolean
        Dim Result As Boolean = False
        Dim theSql As String
        Try
            ' Reset before anything runs, so an empty condition or an early exception leaves it
            ' False.
            AnyChanged = False
            Dim CondText As String = DevConds_Build(New DevConditionParams(DevConditionTypes.Polycom))
            ' An empty condition means no device selection could be built; neither command runs
            ' and the result stays False.
            If CondText.Length > 0 Then
                ' Flag affected boxes for update...
                theSql = "UPDATE BOXES SET UpdateRequired=" & CStr(FixBool(True)) & " WHERE " & BoolCond("UpdateRequired", False) &
                         " AND (ScanState=" & CStr(ScanStates.StateLoaded) & ") AND " & CondText &
                         " AND (MacNum IN (SELECT DISTINCT MacNum FROM POLYCOM WHERE " & BoolCond("PolyEnabled", Not NewState) & "))"
                ' This must run before the flip below, because its subquery picks POLYCOM rows
                ' still in the old state (Not NewState); after the flip it would find none. Boxes
                ' already flagged are skipped, so this can affect 0 rows while the second command
                ' still changes some.
                If PerformCommand(theSql) > 0 Then AnyChanged = True
                ' Change the enabled state...
                theSql = "UPDATE POLYCOM SET PolyEnabled=" & CStr(FixBool(NewState)) & " WHERE " & BoolCond("PolyEnabled", Not NewState) &
                         " AND (MacNum IN (SELECT MacNum FROM BOXES WHERE (ScanState=" & CStr(ScanStates.StateLoaded) & ") AND " & CondText & "))"
                ' Only rows still in the opposite state match, so calling again with the same
                ' NewState affects 0 rows and leaves AnyChanged False.
                If PerformCommand(theSql) > 0 Then AnyChanged = True
                Result = True
            End If
        Catch ex As Exception
            ' Result stays False here, but AnyChanged may already be True if the first command
            ' succeeded before the failure.
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

#End Region

    '********************************************************************************
    ' PROPERTIES related Functions
    '********************************************************************************

#Region "PROPERTIES related Functions"

    ''' <summary>
    ''' Inserts one complete PROPERTIES row from PropsRec without checking for an existing row for
    ''' the same MacNum. Returns True only when exactly one row was inserted.
    ''' </summary>
    Public Function Properties_Add(PropsRec As dbProperties) As Boolean
        Dim Result As Boolean = False
        Try
            ' The column list and the value list are matched by position, so a column added,
            ' removed or reordered must be changed in both lists and in Properties_GetItem. Text
            ' columns are quoted and passed through FixString; boolean columns go through FixBool;
            ' every other value is written with CStr.
            Dim theSql As String = "INSERT INTO PROPERTIES ([MacNum], [LogLevel], [BoxTimeZone], [TimeOffset], [UseDST], [PreDelay], [PostDelay], [DoorTime], " &
                "[HoldTime], [Threshold], [XmtDelay], [SIPTrunk], [Fmt24Hour], [RelayCtl], [SIPActive], [GMCastActive], [HoursOffset], [MinsOffset], " &
                "[PosixString], [InputConfig], [SIPTransport], [GfSupervision], [GfSupLogMsg], [GfSupRptInterval], [GfSupExtDialCode], [SpeakerType], " &
                "[DisablePageOverride], [OutputFilter], [SIPDevCert], [ExtStatusEnabled], [ExtStatusBankID], [GlobalPageVol], [MCLoopBlocking]) VALUES (" &
                "'" & FixString(PropsRec.MacNum) & "', " &
                CStr(PropsRec.LogLevel) & ", " &
                CStr(PropsRec.BoxTimeZone) & ", " &
                CStr(PropsRec.TimeOffset) & ", " &
                CStr(FixBool(PropsRec.UseDST)) & ", " &
                CStr(PropsRec.PreDelay) & ", " &
                CStr(PropsRec.PostDelay) & ", " &
                CStr(PropsRec.DoorTime) & ", " &
                CStr(PropsRec.HoldTime) & ", " &
                CStr(PropsRec.Threshold) & ", " &
                CStr(PropsRec.XmtDelay) & ", " &
                CStr(FixBool(PropsRec.SIPTrunk)) & ", " &
                CStr(FixBool(PropsRec.Fmt24Hour)) & ", " &
                CStr(PropsRec.RelayCtl) & ", " &
                CStr(FixBool(PropsRec.SIPActive)) & ", " &
                CStr(FixBool(PropsRec.GMCastActive)) & ", " &
                CStr(PropsRec.HoursOffset) & ", " &
                CStr(PropsRec.MinsOffset) & ", '" &
                FixString(PropsRec.PosixString) & "', " &
                CStr(PropsRec.InputConfig) & ", " &
                CStr(PropsRec.SIPTransport) & ", " &
                CStr(FixBool(PropsRec.GfSupervision)) & ", '" &
                FixString(PropsRec.GfSupLogMsg) & "', " &
                CStr(PropsRec.GfSupRptInterval) & ", '" &
                FixString(PropsRec.GfSupExtDialCode) & "', " &
                CStr(PropsRec.SpeakerType) & ", " &
                CStr(FixBool(PropsRec.DisablePageOverride)) & ", " &
                CStr(PropsRec.OutputFilter) & ",'" &
                FixString(PropsRec.SIPDevCert) & "', " &
                CStr(FixBool(PropsRec.ExtStatusEnabled)) & ", " &
                CStr(PropsRec.ExtStatusBankID) & ", " &
                CStr(PropsRec.GlobalPageVol) & ", " &
                CStr(FixBool(PropsRec.MCLoopBlocking)) & ")"
            ' Any affected count other than 1, including 0, is reported as failure.
            If PerformCommand(theSql) = 1 Then Result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Copies selected settings from PropsRec onto the existing PROPERTIES row of DestItem.MacNum.
    ''' A field is written only when its ItemsToCopy entry is in CopyItems, DEVINFO for the
    ''' destination device type (and where asked, FeatSet and the destination version) allows it,
    ''' and the stored value differs. Returns False for a missing PropsRec, a missing or empty
    ''' CopyItems, no destination row, or an exception; otherwise True, even when nothing changed.
    ''' RecsChanged tells whether a save was attempted; DidCopyTimeProps tells whether time settings
    ''' were applied.
    ''' </summary>
    Public Function Properties_CopySettings(ByVal PropsRec As VoipDataAccess.DataItems.dbProperties,
                                            ByVal DestItem As VoipDataAccess.DataSupport.CopyDestItem,
                                            ByVal FeatSet As FeatureSet,
                                            ByVal CopyItems As HashSet(Of ItemsToCopy),
                                            ByRef RecsChanged As Boolean,
                                            ByRef DidCopyTimeProps As Boolean) As Boolean
        Dim Result As Boolean
        Try
            ' Acts as a gate: once False, every later stage is skipped and its value becomes the
            ' result.
            Dim DevCopyOK As Boolean = True
            Dim theSql As String
            Dim CopyTimeRev As Boolean
            RecsChanged = False
            DidCopyTimeProps = False
            Dim DestMacNum As String = DestItem.MacNum
            Dim DestDevType As Integer = DestItem.DevType
            Dim DestVersObj As Version = DestItem.VersObj
            Dim DestTimeRev As String = DestItem.TimeRev
            ' Setup to copy source settings to specificed destination...
            If (DevCopyOK = True) Then
                ' Any of these three checks fails the copy before the database is touched.
                If (PropsRec Is Nothing) Then
                    DevCopyOK = False
                ElseIf (CopyItems Is Nothing) Then
                    DevCopyOK = False
                ElseIf ((CopyItems.Count = 0) = True) Then
                    DevCopyOK = False
                End If
            End If
            If (DevCopyOK = True) Then
                ' Retrieve exising record for the current mac num...
                theSql = "SELECT * FROM PROPERTIES WHERE (MacNum='" & FixString(DestMacNum) & "')"
                Using RecsTbl As New DataTable("PROPERTIES")
                    Using RecsTA As DbDataAdapter = GetDbDataAdapter(theSql)
                        ' Fill the dataset and check for single record...
                        RecsTA.FillSchema(RecsTbl, SchemaType.Source)
                        ' FillSchema runs first so the table carries the source's key and column
                        ' information, which the command builder needs later to generate an UPDATE
                        ' for this row.
                        RecsTA.Fill(RecsTbl)
                        ' A missing destination row is a failure; this method never inserts one.
                        If (RecsTbl.Rows.Count = 0) Then
                            DevCopyOK = False
                        Else
                            ' Only the first row is used. Each field below is assigned only when
                            ' it differs, so RecsChanged becomes True only for a real change.
                            With RecsTbl.Rows(0)
                                ' Compare and update changed fields...
                                ' NOTE:  Clearing loglevel on destination in the event destination does not support loglevel (such as
                                '        for an AXIS speaker) is done outside the scope of this function.
                                If CopyItems.Contains(ItemsToCopy.PropLogLevel) AndAlso DEVINFO(DestDevType).HasLogLevel AndAlso
                                        (.Item("LogLevel") <> PropsRec.LogLevel) Then
                                    .Item("LogLevel") = PropsRec.LogLevel
                                    RecsChanged = True
                                End If
                                ' How time settings copy depends on the destination's TimeLevel.
                                ' NamedZones copies only BoxTimeZone. Offsets copies the posix
                                ' string, both offsets, TimeOffset and UseDST. Any other level
                                ' copies nothing.
                                If CopyItems.Contains(ItemsToCopy.PropTimeSettings) Then
                                    ' Copy Time Properties...
                                    If DEVINFO(DestDevType).TimeLevel = TimeLevels.NamedZones Then
                                        ' Update changed TimeZone...
                                        If (.Item("BoxTimeZone") <> PropsRec.BoxTimeZone) Then
                                            .Item("BoxTimeZone") = PropsRec.BoxTimeZone
                                            RecsChanged = True
                                            ' For named zones, DidCopyTimeProps is set only when
                                            ' the zone actually differs, unlike the Offsets branch
                                            ' below.
                                            DidCopyTimeProps = True
                                        End If
                                    ElseIf DEVINFO(DestDevType).TimeLevel = TimeLevels.Offsets Then
                                        ' Determine if destination time settings should be changed...
                                        ' Account for differences in sw revisions for members of GDEV...
                                        CopyTimeRev = False
                                        ' Offsets destinations take time settings in three
                                        ' cases: the source posix string is blank, the destination
                                        ' revision supports posix, or posix is possible and the
                                        ' destination already holds a non-blank posix string. In
                                        ' every other case all time fields are left alone and
                                        ' DidCopyTimeProps stays False.
                                        Dim NewPosix As String = PropsRec.PosixString
                                        ' The destination's current posix string feeds both the
                                        ' "already holds posix" test and the change comparison.
                                        Dim OldPosix As String = .Item("PosixString")
                                        ' Whitespace-only source strings become "" so the
                                        ' destination is cleared rather than given spaces. For
                                        ' example, a blank source over a destination holding a
                                        ' posix string clears it and copies the offsets, whatever
                                        ' the destination revision.
                                        If String.IsNullOrWhiteSpace(NewPosix) Then
                                            ' Always copy when blank posixstring in source record...
                                            NewPosix = ""
                                            CopyTimeRev = True
                                        ElseIf DEVINFO(DestDevType).TimePosixSupported(FeatSet, DestTimeRev) Then
                                            CopyTimeRev = True
                                        ElseIf DEVINFO(DestDevType).TimePosixPossible(FeatSet) AndAlso Not String.IsNullOrWhiteSpace(OldPosix) Then
                                            CopyTimeRev = True
                                        End If
                                        If (CopyTimeRev = True) Then
                                            ' Set before any comparison, so it is True even when
                                            ' all five time fields already match and nothing is
                                            ' saved.
                                            DidCopyTimeProps = True
                                            If (StrComp(OldPosix, NewPosix) <> 0) Then
                                                .Item("PosixString") = NewPosix
                                                RecsChanged = True
                                            End If
                                            If (.Item("TimeOffset") <> PropsRec.TimeOffset) Then
                                                .Item("TimeOffset") = PropsRec.TimeOffset
                                                RecsChanged = True
                                            End If
                                            If (.Item("HoursOffset") <> PropsRec.HoursOffset) Then
                                                .Item("HoursOffset") = PropsRec.HoursOffset
                                                RecsChanged = True
                                            End If
                                            If (.Item("MinsOffset") <> PropsRec.MinsOffset) Then
                                                .Item("MinsOffset") = PropsRec.MinsOffset
                                                RecsChanged = True
                                            End If
                                            If (.Item("UseDST") <> PropsRec.UseDST) Then
                                                .Item("UseDST") = PropsRec.UseDST
                                                RecsChanged = True
                                            End If
                                        End If
                                    End If
                                End If
                                ' Page delays go only to device types whose DEVINFO entry has
                                ' UseSchedInfo, and PreDelay and PostDelay always travel together.
                                If CopyItems.Contains(ItemsToCopy.PropPageDelays) AndAlso DEVINFO(DestDevType).UseSchedInfo Then
                                    If (.Item("PreDelay") <> PropsRec.PreDelay) Then
                                        .Item("PreDelay") = PropsRec.PreDelay
                                        RecsChanged = True
                                    End If
                                    If (.Item("PostDelay") <> PropsRec.PostDelay) Then
                                        .Item("PostDelay") = PropsRec.PostDelay
                                        RecsChanged = True
                                    End If
                                End If
                                ' Some features are gated by the destination version alone
                                ' (HasFeature(DestVersObj)), others also by FeatSet. The right
                                ' overload must be kept when adding a field.
                                If CopyItems.Contains(ItemsToCopy.PropFmt24Hour) AndAlso DEVINFO(DestDevType).Fmt24Hour.HasFeature(DestVersObj) Then
                                    If (.Item("Fmt24Hour") <> PropsRec.Fmt24Hour) Then
                                        .Item("Fmt24Hour") = PropsRec.Fmt24Hour
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(ItemsToCopy.PropRelayCtl) AndAlso DEVINFO(DestDevType).RelayCtl.HasFeature(DestVersObj) Then
                                    If (.Item("RelayCtl") <> PropsRec.RelayCtl) Then
                                        .Item("RelayCtl") = PropsRec.RelayCtl
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(ItemsToCopy.PropSpeakerType) AndAlso DEVINFO(DestDevType).SpeakerType.HasFeature(FeatSet, DestVersObj) Then
                                    If (.Item("SpeakerType") <> PropsRec.SpeakerType) Then
                                        .Item("SpeakerType") = PropsRec.SpeakerType
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(ItemsToCopy.MCLoopBlocking) AndAlso DEVINFO(DestDevType).AllowMCLoopBlocking(FeatSet, DestVersObj) Then
                                    If (.Item("MCLoopBlocking") <> PropsRec.MCLoopBlocking) Then
                                        .Item("MCLoopBlocking") = PropsRec.MCLoopBlocking
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(ItemsToCopy.GlobalPageVol) AndAlso DEVINFO(DestDevType).GlobalPageVol.HasFeature(FeatSet, DestVersObj) Then
                                    If (.Item("GlobalPageVol") <> PropsRec.GlobalPageVol) Then
                                        .Item("GlobalPageVol") = PropsRec.GlobalPageVol
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(ItemsToCopy.PropPageOverride) AndAlso DEVINFO(DestDevType).OverrideOrigPage.HasFeature(FeatSet, DestVersObj) Then
                                    If (.Item("DisablePageOverride") <> PropsRec.DisablePageOverride) Then
                                        .Item("DisablePageOverride") = PropsRec.DisablePageOverride
                                        RecsChanged = True
                                    End If
                                End If
                                ' One selection governs both ExtStatus columns, so the enabled
                                ' flag and the bank id are copied together.
                                If CopyItems.Contains(ItemsToCopy.CallStatus_Display) AndAlso DEVINFO(DestDevType).AllowCallStatusDisplay(FeatSet, DestVersObj) Then
                                    If (.Item("ExtStatusEnabled") <> PropsRec.ExtStatusEnabled) Then
                                        .Item("ExtStatusEnabled") = PropsRec.ExtStatusEnabled
                                        RecsChanged = True
                                    End If
                                    If (.Item("ExtStatusBankID") <> PropsRec.ExtStatusBankID) Then
                                        .Item("ExtStatusBankID") = PropsRec.ExtStatusBankID
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(ItemsToCopy.PropSIPActive) AndAlso DEVINFO(DestDevType).SIPActive.HasFeature(DestVersObj) Then
                                    If (.Item("SIPActive") <> PropsRec.SIPActive) Then
                                        .Item("SIPActive") = PropsRec.SIPActive
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(ItemsToCopy.PropGMCastActive) AndAlso DEVINFO(DestDevType).GMCastActive.HasFeature(DestVersObj) Then
                                    If (.Item("GMCastActive") <> PropsRec.GMCastActive) Then
                                        .Item("GMCastActive") = PropsRec.GMCastActive
                                        RecsChanged = True
                                    End If
                                End If
                                ' The four ground supervision fields are considered only when the
                                ' destination supports the main ground supervision feature;
                                ' otherwise every Ground selection in CopyItems is ignored.
                                If (DEVINFO(DestDevType).GroundSuper_Main.HasFeature(FeatSet, DestVersObj) = True) Then
                                    If CopyItems.Contains(ItemsToCopy.GroundSupervise) AndAlso (.Item("GfSupervision") <> PropsRec.GfSupervision) Then
                                        .Item("GfSupervision") = PropsRec.GfSupervision
                                        RecsChanged = True
                                    End If
                                    ' Read after the possible GfSupervision copy, so it reflects
                                    ' the value about to be saved. For example, with the
                                    ' destination off and GroundSupervise not selected, a
                                    ' non-blank source message is skipped, while a blank one still
                                    ' clears the destination.
                                    Dim GroundEnabled As Boolean = CBool(.Item("GfSupervision"))
                                    If CopyItems.Contains(ItemsToCopy.GroundSupMsg) AndAlso
                                        (GroundEnabled Or String.IsNullOrWhiteSpace(PropsRec.GfSupLogMsg)) AndAlso
                                        (StrComp(.Item("GfSupLogMsg"), PropsRec.GfSupLogMsg) <> 0) Then
                                        .Item("GfSupLogMsg") = PropsRec.GfSupLogMsg
                                        RecsChanged = True
                                    End If
                                    ' As with the message, a zero interval is copied even when
                                    ' supervision is off, while a non-zero one needs supervision
                                    ' enabled.
                                    If CopyItems.Contains(ItemsToCopy.GroundSupInterval) AndAlso
                                        (GroundEnabled Or (PropsRec.GfSupRptInterval = 0)) AndAlso
                                        (.Item("GfSupRptInterval") <> PropsRec.GfSupRptInterval) Then
                                        .Item("GfSupRptInterval") = PropsRec.GfSupRptInterval
                                        RecsChanged = True
                                    End If
                                    ' A blank dial code always copies; a non-blank one copies only
                                    ' when supervision is enabled.
                                    If CopyItems.Contains(ItemsToCopy.GroundSupCode) AndAlso
                                        (GroundEnabled Or String.IsNullOrWhiteSpace(PropsRec.GfSupExtDialCode)) AndAlso
                                        (.Item("GfSupExtDialCode") <> PropsRec.GfSupExtDialCode) Then
                                        .Item("GfSupExtDialCode") = PropsRec.GfSupExtDialCode
                                        RecsChanged = True
                                    End If
                                End If
                            End With
                            ' If changes were made then save the changes here...
                            If (RecsChanged = True) Then
                                ' The command builder generates the UPDATE from the adapter's
                                ' SELECT and the key loaded by FillSchema. It is disposed once the
                                ' update has been performed.
                                Using DbBuilder As DbCommandBuilder = GetDbCommandBuilder(RecsTA)
                                    RecsTA.UpdateCommand = DbBuilder.GetUpdateCommand
                                    ' Writes the modified row back through the adapter; it runs
                                    ' only when at least one field changed.
                                    PerformUpdate(RecsTA, RecsTbl)
                                End Using
                            End If
                        End If
                    End Using
                End Using
            End If
            ' Reaching here with DevCopyOK True means success, whether or not any field changed.
            Result = DevCopyOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' RecsChanged and DidCopyTimeProps keep whatever values they held when the exception
            ' occurred, so they can be True alongside a False result.
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns True when at least one PROPERTIES row has this MacNum. An exception also gives
    ''' False, which looks the same as a missing row.
    ''' </summary>
    Public Function Properties_Exists(MacNum As String) As Boolean
        Dim Result As Boolean = False
        Try
            Dim theSql As String = "SELECT COUNT(*) FROM PROPERTIES WHERE (MacNum='" & FixString(MacNum) & "')"
            If ExecuteIntQuery(theSql) > 0 Then Result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Fills PropsRec from the first PROPERTIES row for MacNum and returns True. When no row is
    ''' found PropsRec is left as the caller passed it and the result is False.
    ''' </summary>
    Public Function Properties_GetItem(ByRef PropsRec As dbProperties, MacNum As String) As Boolean
        Dim Result As Boolean = False
        Try
            Dim theSql As String = "SELECT * FROM PROPERTIES WHERE MacNum='" & FixString(MacNum) & "'"
            Using theTbl As DataTable = FillDataTable("PROPERTIES", theSql)
                If (theTbl.Rows.Count > 0) Then
                    With theTbl.Rows(0)
                        ' PropsRec is replaced before the columns are read, so if a conversion
                        ' throws, the caller gets a partly filled record together with a False
                        ' result.
                        PropsRec = New dbProperties
                        PropsRec.MacNum = .Item("MacNum")
                        PropsRec.LogLevel = .Item("LogLevel")
                        PropsRec.BoxTimeZone = .Item("BoxTimeZone")
                        PropsRec.TimeOffset = .Item("TimeOffset")
                        PropsRec.UseDST = .Item("UseDST")
                        PropsRec.PreDelay = .Item("PreDelay")
                        PropsRec.PostDelay = .Item("PostDelay")
                        PropsRec.DoorTime = .Item("DoorTime")
                        PropsRec.HoldTime = .Item("HoldTime")
                        PropsRec.Threshold = .Item("Threshold")
                        PropsRec.XmtDelay = .Item("XmtDelay")
                        PropsRec.SIPTrunk = .Item("SIPTrunk")
                        PropsRec.Fmt24Hour = .Item("Fmt24Hour")
                        PropsRec.RelayCtl = .Item("RelayCtl")
                        PropsRec.SIPActive = .Item("SIPActive")
                        PropsRec.GMCastActive = .Item("GMCastActive")
                        PropsRec.HoursOffset = .Item("HoursOffset")
                        PropsRec.MinsOffset = .Item("MinsOffset")
                        PropsRec.PosixString = .Item("PosixString")
                        PropsRec.InputConfig = .Item("InputConfig")
                        PropsRec.SIPTransport = .Item("SIPTransport")
                        PropsRec.GfSupervision = .Item("GfSupervision")
                        PropsRec.GfSupLogMsg = .Item("GfSupLogMsg")
                        PropsRec.GfSupRptInterval = .Item("GfSupRptInterval")
                        PropsRec.GfSupExtDialCode = .Item("GfSupExtDialCode")
                        PropsRec.SpeakerType = .Item("SpeakerType")
                        PropsRec.DisablePageOverride = .Item("DisablePageOverride")
                        PropsRec.OutputFilter = .Item("OutputFilter")
                        PropsRec.SIPDevCert = .Item("SIPDevCert")
                        PropsRec.ExtStatusEnabled = .Item("ExtStatusEnabled")
                        PropsRec.ExtStatusBankID = .Item("ExtStatusBankID")
                        PropsRec.GlobalPageVol = .Item("GlobalPageVol")
                        PropsRec.MCLoopBlocking = .Item("MCLoopBlocking")
                        Result = True
                    End With
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns the SIPDevCert column for MacNum as ExecuteStrQuery gives it, or "" when the query
    ''' throws.
    ''' </summary>
    Public Function Properties_GetSIPDevCert(MacNum As String) As String
        Dim Result As String
        Try
            Dim theSql As String = "SELECT SIPDevCert FROM PROPERTIES WHERE (MacNum='" & FixString(MacNum) & "')"
            Result = ExecuteStrQuery(theSql)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = ""
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Collects the MacNums of loaded boxes that match the SIPTrunk device condition and have
    ''' SIPTrunk set in PROPERTIES. Returns True when the query ran; True with an empty set means no
    ''' such boxes.
    ''' </summary>
    Public Function Properties_GetSIPModeTrunkBoxes(ByRef BoxMacs As HashSet(Of String)) As Boolean
        Dim Result As Boolean = False
        Dim theSql As String
        Dim CondText As String = ""
        Try
            Dim TrunkMacNum As String
            ' Assigned first, so the caller always gets a fresh set, empty on failure or when the
            ' condition is empty.
            BoxMacs = New HashSet(Of String)
            ' Search for local boxes marked for SIP enabled trunk operation...
            CondText = DevConds_Build(New DevConditionParams("B", DevConditionTypes.SIPTrunk))
            ' An empty condition returns False with an empty set, and no query is made.
            If Len(CondText) > 0 Then
                ' The "B" alias given to DevConditionParams lets the condition refer to the BOXES
                ' columns in this join. The inner join also drops boxes that have no PROPERTIES
                ' row.
                theSql = "SELECT B.MacNum FROM BOXES AS B " &
                         "INNER JOIN PROPERTIES AS P ON B.MacNum=P.MacNum " &
                         "WHERE " & CondText & " AND (B.ScanState=" & CStr(ScanStates.StateLoaded) & ") AND " & BoolCond("P.SIPTrunk", True) & " " &
                         "ORDER BY B.MacNum"
                Using FndTbl As DataTable = FillDataTable("PROPERTIES", theSql)
                    If FndTbl.Rows.Count > 0 Then
                        For Each FndRow As DataRow In FndTbl.Rows
                            TrunkMacNum = FndRow("MacNum")
                            ' HashSet.Add ignores duplicates, so a box matched by more than one
                            ' joined row appears once.
                            BoxMacs.Add(TrunkMacNum)
                        Next
                    End If
                    Result = True
                End Using
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns the SIPTransport value for MacNum. Unknown is both the starting value and the
    ''' fallback passed to ExecuteIntQuery, so an exception also yields Unknown.
    ''' </summary>
    Public Function Properties_GetSIPTransport(MacNum As String) As Integer
        Dim Result As Integer = SIPTransports.Unknown
        Try
            Dim theSql As String = "SELECT SIPTransport FROM PROPERTIES WHERE MacNum='" & FixString(MacNum) & "'"
            Result = ExecuteIntQuery(theSql, SIPTransports.Unknown)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Returns the SIPTrunk flag for MacNum as ExecuteBoolQuery gives it; an exception yields
    ''' False.
    ''' </summary>
    Public Function Properties_GetSIPTrunkState(MacNum As String) As Boolean
        Dim Result As Boolean = False
        Try
            Dim theSql As String = "SELECT SIPTrunk FROM PROPERTIES WHERE (MacNum='" & FixString(MacNum) & "')"
            Result = ExecuteBoolQuery(theSql)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

#End Region

End Class
