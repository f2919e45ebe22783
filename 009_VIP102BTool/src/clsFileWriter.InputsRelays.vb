' These methods turn the input, relay and flasher records stored for one box (identified by
' MacNum) into text configuration files under FilePath. Standard inputs and standard relays get
' one numbered file per item, named by formatting a DataFiles name template with a running number.
' Hybrid inputs, aux inputs, hybrid relays, virtual relays and flashers each go into a single
' file, with a bracketed section per zero-based index. DEVINFO(DevType) feature checks against
' FeatSet and VersObj decide which optional lines appear, and the UsedGroups set limits which
' group IDs are written. Each method returns False if a database read fails or an exception is
' caught, and closes its writer in Finally.
Option Strict On
Option Explicit On
Option Infer On
Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileWriter

    ''' <summary>
    ''' Writes one file per (channel, input) pair, numbered from 1 across all channels. A failed
    ''' read skips only that pair, so later files are still written, but the method then returns
    ''' False. If NumInputs is zero or less, nothing is written and the method returns True.
    ''' </summary>
    Private Function WriteStndInputs(MacNum As String, FilePath As String,
                                 DevType As Integer, FeatSet As FeatureSet,
                                 VersObj As Version,
                                 NumInputChannels As Integer,
                                 NumInputs As Integer,
                                 UsedGroups As HashSet(Of String)) As Boolean

        ' Declared outside the Try so that Finally can close a file that was left open when an
        ' exception stopped a write part way through.
        Dim FSWriter As StreamWriter = Nothing

        Try

            ' This flag is inverted: True means at least one read failed. The return value is
            ' computed as Result = False.
            Dim Result As Boolean = False

            If NumInputs > 0 Then

                Dim InputNum As Integer
                Dim Channel As Integer
                ' The counter runs on over both loops and is never reset per channel. With 2
                ' channels and 4 inputs, channel 1 input 0 is file 5.
                Dim FileNum As Integer = 1

                ' The style is fetched once and used for every input. FixedInputs skips the common
                ' option lines and also narrows the sipfwdrequest check below.
                Dim InputStyle As InputConfigStyles = DEVINFO(DevType).GetInputConfigStyle(FeatSet, VersObj)

                ' Only devices with the alternate input config feature use the caller's channel
                ' count, raised to at least 1. All other devices are forced to a single channel,
                ' so a count of 3 is treated as 1.
                If DEVINFO(DevType).AltInputConfig.HasFeature(FeatSet, VersObj) Then
                    NumInputChannels = Math.Max(NumInputChannels, 1)
                Else
                    NumInputChannels = 1
                End If

                ' These three feature flags depend only on the device and version, not on the
                ' input, so they are worked out once before the loops.
                Dim HasSIPFwdRequest As Boolean = DEVINFO(DevType).Inputs_SIPFwdRequest.HasFeature(FeatSet, VersObj)
                Dim HasIgnoreBoot As Boolean = DEVINFO(DevType).Inputs_IgnoreBoot.HasFeature(FeatSet, VersObj)
                Dim HasValidityDelay As Boolean = DEVINFO(DevType).Inputs_ValidityDelay.HasFeature(FeatSet, VersObj)

                ' The channel is the outer loop and the input the inner one. This order sets which
                ' file number each pair receives.
                For Channel = 0 To NumInputChannels - 1
                    For InputNum = 0 To NumInputs - 1

                        Dim WriteData As Boolean = True
                        Dim dbInput As dbInput = Nothing
                        Dim lstGroups As List(Of String) = Nothing
                        Dim lstUsedGroups As List(Of String) = Nothing

                        ' The name template is formatted with FileNum and put after FilePath, so
                        ' FilePath must already end with a path separator.
                        Dim FS As String = DataFiles.GetFileName(VoipFiles.Input)
                        FS = FilePath & String.Format(FS, FileNum)

                        If WriteData = True Then
                            ' On failure this pair is skipped, but FileNum still moves on below,
                            ' so the numbering of later files does not shift.
                            If dbAccess.Inputs_GetItem(dbInput, MacNum, Channel, InputNum) = False Then
                                Result = True
                                WriteData = False
                            End If
                        End If

                        If WriteData = True Then
                            If dbInput.InputFunction = InputFuncsStnd.GroupSelect Then
                                ' The group list is read only for GroupSelect inputs. If this read
                                ' fails, no file is written for that input at all, not even one
                                ' without its page lines.
                                If dbAccess.GroupSelect_GetGroups(MacNum, Channel, InputNum, lstGroups) = False Then
                                    Result = True
                                    WriteData = False
                                End If
                            End If
                        End If

                        If WriteData = True Then
                            ' A writer is opened for each pair and closed at the end of this
                            ' block, so at most one file is open at a time.
                            FSWriter = CreateTextFile(FS)

                            FSWriter.WriteLine("channel=" & dbInput.Channel)
                            FSWriter.WriteLine("type=" & dbInput.InputType)
                            FSWriter.WriteLine("function=" & dbInput.InputFunction)

                            ' The FixedInputs style writes only the channel, type and function lines
                            ' here. The function-specific lines below still apply to it.
                            If InputStyle <> InputConfigStyles.FixedInputs Then
                                FSWriter.WriteLine("vauto=" & dbInput.ValAuto)
                                FSWriter.WriteLine("vsec=" & dbInput.ValSec)
                                FSWriter.WriteLine("sauto=" & dbInput.SIPAuto)
                                FSWriter.WriteLine("ssec=" & dbInput.SIPSec)
                                FSWriter.WriteLine("led=" & dbInput.Led)
                                FSWriter.WriteLine("toolflag=" & dbInput.ToolFlag)
                            End If

                            ' The function-specific blocks below are separate If tests, not
                            ' ElseIf. This lets a line such as strobegroup be added on top of any
                            ' function's own lines.
                            If dbInput.InputFunction = InputFuncsStnd.ExtSupervision Then
                                FSWriter.WriteLine("destcode=" & dbInput.DestCode)
                                FSWriter.WriteLine("syslogmsg=" & dbInput.SyslogMsg)
                            End If

                            ' The lock message line is written for Lockdown, and for any other
                            ' function whenever a non-blank message is stored.
                            If dbInput.InputFunction = InputFuncsStnd.Lockdown Or String.IsNullOrWhiteSpace(dbInput.LockMsg) = False Then
                                FSWriter.WriteLine("ldMsg=" & dbInput.LockMsg)
                            End If

                            ' Whether strobegroup applies is decided by a DeviceInfo rule on the
                            ' function alone, not by a device feature.
                            If DeviceInfo.InputFuncAllowsStrobeGroup(dbInput.InputFunction) Then
                                FSWriter.WriteLine("strobegroup=" & dbInput.StrobeGroup)
                            End If

                            If dbInput.InputFunction = InputFuncsStnd.StrobeTimer Then
                                FSWriter.WriteLine("strobeduration=" & dbInput.StrobeDuration)
                                FSWriter.WriteLine("allowcancel=" & modUtility.BoolToString(dbInput.AllowCancel))
                            End If

                            If dbInput.InputFunction = InputFuncsStnd.DoNotDisturb Then
                                FSWriter.WriteLine("dndPriorityThreshold=" & dbInput.DNDPriority)
                                FSWriter.WriteLine("dndTimedDuration=" & dbInput.DNDDuration)
                                FSWriter.WriteLine("dndActiveNotification=" & dbInput.DNDNotify)
                            End If

                            If dbInput.InputFunction = InputFuncsStnd.SiteManager Then
                                FSWriter.WriteLine("smAddress=" & dbInput.SMAddress)
                                FSWriter.WriteLine("smApiToken=" & dbInput.SMToken)
                                FSWriter.WriteLine("smPlaylistName=" & dbInput.SMPlaylist)
                                FSWriter.WriteLine("smProtocol=" & dbInput.SMProtocol)
                                FSWriter.WriteLine("smValidate=" & modUtility.BoolToString(dbInput.SMValidate))
                            End If

                            ' Each of these three optional lines needs two things: the device or
                            ' version must have the feature, and the input function must allow the
                            ' setting.
                            If HasSIPFwdRequest Then
                                If DeviceInfo.InputFuncAllowsSIPFwdRequest(InputStyle, dbInput.InputFunction) Then
                                    FSWriter.WriteLine("sipfwdrequest=" & dbInput.SIPFwdRequest)
                                End If
                            End If

                            If HasValidityDelay Then
                                If DeviceInfo.InputFuncAllowsValidityDelay(dbInput.InputFunction) Then
                                    FSWriter.WriteLine("swValidityDelay=" & dbInput.ValidityDelay)
                                End If
                            End If

                            If HasIgnoreBoot Then
                                If DeviceInfo.InputFuncAllowsIgnoreBoot(dbInput.InputFunction) Then
                                    FSWriter.WriteLine("ignorebootinput=" & modUtility.BoolToString(dbInput.IgnoreBoot))
                                End If
                            End If

                            ' Only groups that are both assigned to this input and present in
                            ' UsedGroups become pages. The order of lstGroups is kept.
                            If dbInput.InputFunction = InputFuncsStnd.GroupSelect Then

                                lstUsedGroups = New List(Of String)

                                ' If lstGroups is Nothing, or UsedGroups is Nothing or empty, the
                                ' list stays empty and the file gets numpage=0 with no page lines.
                                If lstGroups IsNot Nothing AndAlso UsedGroups IsNot Nothing AndAlso UsedGroups.Count > 0 Then
                                    For Each GrpID In lstGroups
                                        If UsedGroups.Contains(GrpID) Then
                                            lstUsedGroups.Add(GrpID)
                                        End If
                                    Next
                                End If

                                ' Pages are numbered from 1. With lstGroups {A,B,C} and UsedGroups
                                ' {C,A}, the output is numpage=2, page1=A and page2=C.
                                Dim NumPages As Integer = lstUsedGroups.Count

                                FSWriter.WriteLine("numpage=" & NumPages)

                                If NumPages > 0 Then
                                    Dim GrpNum As Integer
                                    For GrpNum = 1 To NumPages
                                        FSWriter.WriteLine("page" & GrpNum & "=" & lstUsedGroups(GrpNum - 1))
                                    Next
                                End If
                            End If

                            ' Setting the writer to Nothing after closing it stops the Finally
                            ' block from closing it a second time.
                            FSWriter.Flush()
                            FSWriter.Close()
                            FSWriter = Nothing

                        End If

                        ' This runs whether or not the file was written, so file N always matches
                        ' the N-th pair in loop order.
                        FileNum += 1

                    Next
                Next

            End If

            ' Returns True only when every read succeeded. Any single read failure makes the whole
            ' call return False.
            WriteStndInputs = (Result = False)

        Catch ex As Exception
            ' An exception stops every file that follows it. The trace holds the only record of
            ' what failed.
            Trace.WriteLine(ex.ToString)
            WriteStndInputs = False
        Finally
            ' This is reached only when an exception happened between opening and closing a file.
            If FSWriter IsNot Nothing Then
                FSWriter.Close()
                FSWriter = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes all hybrid inputs into one file with an [INPUT] section for each zero-based index.
    ''' The section count comes from the box's input count, not from how many records are stored.
    ''' The optional parm line depends on the input style and the function.
    ''' </summary>
    Private Function WriteHybridInputs(MacNum As String, FilePath As String,
                                       DevType As Integer, FeatSet As FeatureSet,
                                       VersObj As Version, InputStyle As InputStyles, UsedGroups As HashSet(Of String)) As Boolean

        Dim FSWriter As StreamWriter = Nothing

        Try

            Dim WriteData As Boolean = True
            Dim InputNum As Integer
            Dim IndexInput As Integer

            Dim dbInput As dbHybridInput = Nothing
            Dim DictIN As Dictionary(Of Integer, dbHybridInput) = Nothing

            ' The count is read from the box record, so inputs with no stored row still get a
            ' section.
            Dim NumInputs As Integer = dbAccess.Boxes_GetNumInputs(MacNum)

            If NumInputs > 0 Then

                ' If this bulk read fails, no file is created and the method returns False.
                If dbAccess.HybridInputs_GetAll(DictIN, MacNum) = False Then
                    WriteData = False
                End If

                If WriteData = True Then
                    Dim FN As String = DataFiles.GetFileName(VoipFiles.HybridInputs)
                    Dim FS As String = FilePath & FN
                    ' A single writer serves the whole loop and is closed only after every section
                    ' has been written.
                    FSWriter = CreateTextFile(FS)

                    For InputNum = 1 To NumInputs

                        IndexInput = InputNum - 1

                        Dim HasRelayParm As Boolean = False
                        Dim HasGroupParm As Boolean = False
                        Dim HasTimeParm As Boolean = False

                        ' Indexes with no stored record get a fresh object filled with the
                        ' defaults for this input style. This keeps the file at exactly NumInputs
                        ' sections.
                        If DictIN.ContainsKey(IndexInput) = True Then
                            dbInput = DictIN(IndexInput)
                        Else
                            dbInput = New dbHybridInput
                            modDefaultVIP.InitDefaults(dbInput, InputStyle)
                            dbInput.MacNum = MacNum
                            dbInput.InputNum = IndexInput
                        End If

                        ' Every section has at least the header, index and function lines. The
                        ' parm line follows only if one of the flags below is set.
                        FSWriter.WriteLine("[INPUT]")
                        FSWriter.WriteLine("index=" & IndexInput)
                        FSWriter.WriteLine("function=" & dbInput.InputFunction)

                        'Define the parm based on input style and function
                        'Note this logic came from the 1015!
                        Select Case InputStyle
                            Case InputStyles.HybridCPU
                                Select Case dbInput.InputFunction
                                    Case InputFuncsHybridCPU.SystemTime
                                        HasTimeParm = DEVINFO(DevType).SetSysTimeVal.HasFeature(VersObj)
                                    Case InputFuncsHybridCPU.CrisisMode
                                        HasGroupParm = True
                                End Select
                            ' In this style the two aux play functions take a group parameter, not a time.
                            Case InputStyles.HybridAdmin
                                Select Case dbInput.InputFunction
                                    Case InputFuncsHybridAdmin.PlayAux1, InputFuncsHybridAdmin.PlayAux2
                                        HasGroupParm = True
                                    Case InputFuncsHybridAdmin.CtrlRelay
                                        HasRelayParm = True
                                End Select
                            Case InputStyles.ClockGW
                                Select Case dbInput.InputFunction
                                    Case InputFuncsClockGW.CtrlRelay
                                        HasRelayParm = True
                                    Case InputFuncsClockGW.SystemTime
                                        HasTimeParm = DEVINFO(DevType).SetSysTimeVal.HasFeature(VersObj)
                                End Select
                        End Select

                        ' In each style a function sets at most one of the three flags, so the
                        ' order of this ElseIf chain picks no winner in practice.
                        If HasRelayParm = True Then
                            FSWriter.WriteLine("parm=" & dbInput.RelayNum)
                        ElseIf HasGroupParm Then
                            Dim GroupID As String = String.Empty
                            ' A group that is blank or not in UsedGroups still produces a parm
                            ' line, but with an empty value, giving "parm=".
                            If String.IsNullOrWhiteSpace(dbInput.GroupID) = False AndAlso UsedGroups IsNot Nothing AndAlso UsedGroups.Contains(dbInput.GroupID) = True Then
                                GroupID = dbInput.GroupID
                            End If
                            FSWriter.WriteLine("parm=" & GroupID)
                        ElseIf HasTimeParm Then
                            ' A stored time is used only if it is exactly four characters and all
                            ' digits. For example "0730" is kept, while "730" or "07:30" fall back
                            ' to "0200".
                            Dim SysTime As String = "0200"
                            If String.IsNullOrWhiteSpace(dbInput.SetSysTime) = False AndAlso dbInput.SetSysTime.Length = 4 AndAlso modUtility.IsDigitString(dbInput.SetSysTime) = True Then
                                SysTime = dbInput.SetSysTime
                            End If
                            FSWriter.WriteLine("parm=" & SysTime)
                        End If

                    Next

                    ' This is reached only if every section was written without an exception.
                    FSWriter.Flush()
                    FSWriter.Close()
                    FSWriter = Nothing

                End If

            End If

            ' True when there are no inputs or the file was written. False only if the bulk read
            ' failed.
            WriteHybridInputs = WriteData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            WriteHybridInputs = False
        Finally
            If FSWriter IsNot Nothing Then
                FSWriter.Close()
                FSWriter = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one file listing each aux input's dial code and description, with a section per
    ''' zero-based index up to the box's aux input count.
    ''' </summary>
    Private Function WriteAuxInputs(MacNum As String, FilePath As String) As Boolean

        Dim FSWriter As StreamWriter = Nothing

        Try

            Dim WriteData As Boolean = True

            Dim dbAuxIn As dbCodeMisc = Nothing
            Dim DictAuxIn As Dictionary(Of Integer, dbCodeMisc) = Nothing

            ' If the box has no aux inputs, no file is written and the method returns True.
            Dim NumAuxIn As Integer = dbAccess.Boxes_GetNumAuxInputs(MacNum)

            If NumAuxIn > 0 Then

                ' The aux input records are the CodeMisc rows of type AuxInput, returned as a
                ' dictionary keyed by index.
                If dbAccess.CodeMisc_GetAll(MacNum, CodeListItemTypes.AuxInput, DictAuxIn) = False Then
                    WriteData = False
                End If

                If WriteData = True Then

                    Dim FN As String = DataFiles.GetFileName(VoipFiles.AuxInputs)
                    Dim FS As String = FilePath & FN

                    FSWriter = CreateTextFile(FS)

                    For InputNum = 1 To NumAuxIn

                        Dim IndexAuxInput As Integer = InputNum - 1

                        ' Indexes with no stored row fall back to a new record built from the box,
                        ' index and type. Its dial code and description are whatever that
                        ' constructor leaves.
                        If DictAuxIn.ContainsKey(IndexAuxInput) = True Then
                            dbAuxIn = DictAuxIn(IndexAuxInput)
                        Else
                            dbAuxIn = New dbCodeMisc(MacNum, IndexAuxInput, CodeListItemTypes.AuxInput)
                        End If

                        ' Each section repeats the same four lines, so the index line is what ties
                        ' a dial code to its input.
                        FSWriter.WriteLine("[INPUT]")
                        FSWriter.WriteLine("index=" & IndexAuxInput)
                        FSWriter.WriteLine("dialcode=" & dbAuxIn.DialCode)
                        FSWriter.WriteLine("desc=" & dbAuxIn.Description)

                    Next

                    FSWriter.Flush()
                    FSWriter.Close()
                    FSWriter = Nothing

                End If

            End If

            WriteAuxInputs = WriteData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            WriteAuxInputs = False
        Finally
            If FSWriter IsNot Nothing Then
                FSWriter.Close()
                FSWriter = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one numbered file per relay. File N holds relay index N-1. Which optional lines
    ''' appear depends on the relay function, device features and the stored values.
    ''' </summary>
    Private Function WriteStndRelays(MacNum As String, FilePath As String,
                                     DevType As Integer, FeatSet As FeatureSet, VersObj As Version) As Boolean

        Dim FSWriter As StreamWriter = Nothing

        Try

            Dim WriteData As Boolean = True

            Dim dbR As dbRelay = Nothing
            Dim SupervisePair As String
            Dim SuperviseIP As String
            Dim SuperviseNum As String
            Dim FileNum As Integer
            Dim FS As String
            Dim ToneStr As String
            Dim DoorTime As Integer
            Dim WriteFlag As Boolean
            Dim WriteItem As Boolean
            Dim Thresh As Integer
            Dim Delay As Integer
            Dim RelayNum As Integer
            Dim SuperArray(,) As String

            ' The relay count comes from the box record. A relay index with no stored row counts
            ' as a failed read in the loop.
            Dim NumRelays As Integer = dbAccess.Boxes_GetNumRelays(MacNum)

            If NumRelays > 0 Then

                ' The file number starts at 1 and the relay index at 0, so relay 0 goes to file 1.
                For FileNum = 1 To NumRelays

                    RelayNum = FileNum - 1
                    FS = DataFiles.GetFileName(VoipFiles.Relay)
                    FS = FilePath & String.Format(FS, FileNum)

                    Dim NumSupervise As Integer = 0

                    ' A failed read skips this relay's file but the loop goes on. WriteData stays
                    ' False, so the method reports failure at the end.
                    If dbAccess.Relays_GetItem(dbR, MacNum, RelayNum) = False Then
                        WriteData = False
                        Continue For
                    End If

                    WriteItem = True
                    SuperArray = Nothing
                    ' The supervise list is read only for Supervise relays. If that read fails, no
                    ' file is written for the relay.
                    If dbR.RelayFunction = RelayFuncsStnd.Supervise Then
                        If dbAccess.RelaySupervise_GetWithNames(MacNum, RelayNum, SuperArray, NumSupervise) = False Then
                            WriteData = False
                            WriteItem = False
                        End If
                    End If

                    ' WriteItem blocks only this relay, while WriteData records the failure for
                    ' the return value.
                    If WriteItem Then

                        FSWriter = CreateTextFile(FS)

                        FSWriter.WriteLine("channel=" & dbR.Channel)
                        FSWriter.WriteLine("function=" & dbR.RelayFunction)

                        If dbR.RelayFunction = RelayFuncsStnd.OnDTMF Then
                            ' The tone is trimmed before the tests, so a stored " # " is treated
                            ' as "#".
                            ToneStr = Trim(dbR.RelayTone)

                            ' With local relay tone support, a blank tone becomes "#". Without it,
                            ' "#" is cleared. In both cases the line is written only when a
                            ' non-blank tone remains.
                            If DEVINFO(DevType).UseLocalRelayTone(FeatSet, VersObj) Then
                                If String.IsNullOrWhiteSpace(ToneStr) = True Then
                                    ToneStr = "#"
                                End If
                            Else
                                If ToneStr = "#" Then
                                    ToneStr = String.Empty
                                End If
                            End If

                            If String.IsNullOrWhiteSpace(ToneStr) = False Then
                                FSWriter.WriteLine("dtmfrelaytone=" & ToneStr)
                            End If

                            ' The door time is adjusted in a copy, so dbR is left unchanged.
                            DoorTime = dbR.DoorTime

                            ' With local door time support, zero or a negative value becomes 5 and
                            ' is written. Without it, a stored 5 becomes 0 and is left out, while
                            ' other positive values such as 7 are still written.
                            If DEVINFO(DevType).UseLocalDoorTime(FeatSet, VersObj) Then
                                If DoorTime <= 0 Then
                                    DoorTime = 5
                                End If
                            Else
                                If DoorTime = 5 Then
                                    DoorTime = 0
                                End If
                            End If

                            If DoorTime > 0 Then
                                FSWriter.WriteLine("doortime=" & DoorTime)
                            End If
                        End If

                        If dbR.RelayFunction = RelayFuncsStnd.OnCall Then
                            WriteFlag = False

                            'May 2018, Nortavio One support added in 8.12.5 build 3, that breaks existing settings
                            'if the priorites are wrong. I determined that values of 0 and 99 respectively are
                            'allowed prior to this version.  Added a fix to auto-correct the values.
                            If dbR.LowerPriority > dbR.UpperPriority Then
                                dbR.LowerPriority = 0
                                dbR.UpperPriority = 99
                            End If

                            ' The values 0 and 99 are the defaults here. After the reset above
                            ' they are written only when they differ from those, or when the
                            ' device has the relay priority feature.
                            If dbR.LowerPriority <> 0 Or dbR.UpperPriority <> 99 Then
                                WriteFlag = True
                            ElseIf DEVINFO(DevType).RelayPriority.HasFeature(FeatSet, VersObj) Then
                                WriteFlag = True
                            End If

                            If WriteFlag = True Then
                                FSWriter.WriteLine("lowerpriority=" & dbR.LowerPriority)
                                FSWriter.WriteLine("upperpriority=" & dbR.UpperPriority)
                            End If
                        End If

                        If dbR.RelayFunction = RelayFuncsStnd.Supervise Then

                            WriteFlag = False
                            ' The threshold is written if it is positive or the feature exists,
                            ' and a written value is never below 2. A stored 1 is written as 2,
                            ' and a stored 0 on a device with the feature is also written as 2.
                            Thresh = dbR.FailThreshold
                            If Thresh > 0 Then
                                WriteFlag = True
                            ElseIf DEVINFO(DevType).RelayFailThreshold.HasFeature(VersObj) Then
                                WriteFlag = True
                            End If

                            If WriteFlag Then
                                If Thresh < 2 Then
                                    Thresh = 2
                                End If
                                FSWriter.WriteLine("failthreshold=" & Thresh)
                            End If

                            WriteFlag = False
                            ' Unlike the threshold, the delay is written unchanged, even as 0,
                            ' once the feature check lets it through.
                            Delay = dbR.NotifyDelay
                            If Delay > 0 Then
                                WriteFlag = True
                            ElseIf DEVINFO(DevType).SuperRelayDelay.HasFeature(FeatSet, VersObj) Then
                                WriteFlag = True
                            End If

                            If WriteFlag Then
                                FSWriter.WriteLine("notifydelay=" & Delay)
                            End If

                            ' numip is always written for Supervise relays, even when it is 0. For
                            ' functions other than Supervise, NumSupervise stays 0 and this block
                            ' does not run.
                            FSWriter.WriteLine("numip=" & NumSupervise)

                            ' Each row of SuperArray has the IP in column 0 and a name in column
                            ' 1. Row 0 becomes a line such as ip1=<ip>,<name>.
                            If NumSupervise > 0 Then
                                For SuperNum = 1 To NumSupervise
                                    SuperviseIP = SuperArray(SuperNum - 1, 0)
                                    SuperviseNum = SuperArray(SuperNum - 1, 1)
                                    SupervisePair = "ip" & SuperNum & "=" & SuperviseIP & "," & SuperviseNum
                                    FSWriter.WriteLine(SupervisePair)
                                Next
                            End If

                        End If

                        FSWriter.Flush()
                        FSWriter.Close()
                        FSWriter = Nothing

                    End If

                Next
            End If

            ' False if any relay or supervise read failed, even though the other relay files were
            ' still written.
            WriteStndRelays = WriteData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            WriteStndRelays = False
        Finally
            If FSWriter IsNot Nothing Then
                FSWriter.Close()
                FSWriter = Nothing
            End If
        End Try

    End Function


    ''' <summary>
    ''' Writes all relays into one file. A [RELAY] section per index comes first, then a
    ''' [DESCRIPTIONS] section with one desc line per index. Which clock and schedule lines appear
    ''' depends on the device's relay style and on each relay's function.
    ''' </summary>
    Private Function WriteHybridRelays(MacNum As String, FilePath As String, DevType As Integer, VersObj As Version) As Boolean

        Dim FSWriter As StreamWriter = Nothing

        Try

            Dim WriteData As Boolean = True

            Dim dbR As dbRelay = Nothing
            Dim Sout As String
            Dim DescLine As String
            Dim RN As Integer
            Dim IndexRelay As Integer
            Dim ClockTypes As List(Of RelayClockTypes)
            Dim DictR As Dictionary(Of Integer, dbRelay) = Nothing

            Dim NumRelays As Integer = dbAccess.Boxes_GetNumRelays(MacNum)

            If NumRelays > 0 Then

                If dbAccess.Relays_GetAll(DictR, MacNum) = False Then
                    WriteData = False
                End If

                If WriteData = True Then

                    ' The style and default function are used to fill in relays that have no
                    ' stored row, and to decide which lines each function gets.
                    Dim RelayStyle As RelayStyles = DEVINFO(DevType).RelayStyle
                    Dim DefRelayFunc As Integer = DEVINFO(DevType).RelayFuncDefault

                    ' These are the clock types that DEVINFO lists for this device and version.
                    ' Only the pulse lines below check this list.
                    ClockTypes = DEVINFO.GetRelayClockTypes(DevType, VersObj)

                    Dim FN As String = DataFiles.GetFileName(VoipFiles.HybridRelays)
                    Dim FS As String = FilePath & FN
                    ' A single writer holds both sections, so relay sections and descriptions
                    ' always share one file.
                    FSWriter = CreateTextFile(FS)

                    For RN = 1 To NumRelays

                        IndexRelay = RN - 1

                        ' Missing indexes get a relay built from the style defaults, so every
                        ' index from 0 to NumRelays-1 has a section.
                        If DictR.ContainsKey(IndexRelay) = True Then
                            dbR = DictR(IndexRelay)
                        Else
                            dbR = New dbRelay
                            modDefaultVIP.InitDefaults(dbR, RelayStyle, DefRelayFunc)
                            dbR.MacNum = MacNum
                            dbR.RelayNum = IndexRelay
                        End If

                        FSWriter.WriteLine("[RELAY]")
                        FSWriter.WriteLine("index=" & IndexRelay)
                        FSWriter.WriteLine("function=" & dbR.RelayFunction)

                        ' The clocktype line is written only for relays whose function DeviceInfo
                        ' treats as clock control under this relay style.
                        If DeviceInfo.IsClockCtrlRelay(RelayStyle, dbR.RelayFunction) Then
                            FSWriter.WriteLine("clocktype=" & dbR.ClockType)
                            ' Pulse start time and duration are written only for ClockOADP, and
                            ' only when the firmware version lists that clock type. The clocktype
                            ' line itself is written for every clock control relay.
                            If dbR.ClockType = RelayClockTypes.ClockOADP AndAlso ClockTypes.Contains(CType(dbR.ClockType, RelayClockTypes)) Then
                                FSWriter.WriteLine("start_hour=" & dbR.PulseHour)
                                FSWriter.WriteLine("start_mins=" & dbR.PulseMins)
                                FSWriter.WriteLine("start_secs=" & dbR.PulseSecs)
                                FSWriter.WriteLine("duration=" & dbR.PulseDuration)
                            End If
                        End If

                        ' The schedule flag is written as text via BoolToString, and only for
                        ' functions that DeviceInfo counts as schedule relays.
                        If DeviceInfo.IsScheduleRelay(RelayStyle, dbR.RelayFunction) Then
                            FSWriter.WriteLine("scheduleEnable=" & modUtility.BoolToString(dbR.ScheduleEnable))
                        End If

                    Next

                    'Write out the descriptions
                    FSWriter.WriteLine("[DESCRIPTIONS]")

                    ' The loop variables swap roles here: IndexRelay counts from 1 and RN holds
                    ' the zero-based index.
                    For IndexRelay = 1 To NumRelays
                        RN = IndexRelay - 1
                        Sout = String.Empty
                        ' Only stored rows give a description. A relay that was filled with
                        ' defaults above gets an empty one here.
                        If DictR.ContainsKey(RN) = True Then
                            Sout = DictR(RN).Description
                        End If
                        ' Description keys use the zero-based index, so the first relay is written
                        ' as desc0=.
                        DescLine = String.Format("desc{0}={1}", RN, Sout)
                        FSWriter.WriteLine(DescLine)
                    Next

                    FSWriter.Flush()
                    FSWriter.Close()
                    FSWriter = Nothing

                End If

            End If

            ' True when there are no relays or the file was written. False only if the bulk read
            ' failed.
            WriteHybridRelays = WriteData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            WriteHybridRelays = False
        Finally
            If FSWriter IsNot Nothing Then
                FSWriter.Close()
                FSWriter = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes the virtual relay file. A [SYSTEM] section holds the box's shared dial code, followed
    ''' by a [RELAY] section per zero-based index that carries its description and password flag.
    ''' </summary>
    Private Function WriteVirtRelays(MacNum As String, FilePath As String) As Boolean

        Dim FSWriter As StreamWriter = Nothing

        Try

            Dim WriteData As Boolean = True

            Dim dbVC As dbVirtCode = Nothing
            Dim dbVR As dbVirtRelay = Nothing
            Dim IndexRelay As Integer
            Dim RelayNum As Integer
            Dim DictVR As Dictionary(Of Integer, dbVirtRelay) = Nothing

            Dim NumVRelays As Integer = dbAccess.Boxes_GetNumVirtRelays(MacNum)

            If NumVRelays > 0 Then

                ' Both reads must succeed before the file is created. If either fails, nothing is
                ' written and the method returns False.
                If dbAccess.VirtCodes_GetItem(MacNum, dbVC) = False Then
                    WriteData = False

                ElseIf dbAccess.VirtRelays_GetAll(MacNum, DictVR) = False Then
                    WriteData = False

                Else

                    Dim FN As String = DataFiles.GetFileName(VoipFiles.VirtRelays)
                    Dim FS As String = FilePath & FN

                    FSWriter = CreateTextFile(FS)

                    ' The shared dial code comes before any relay section, so the file holds
                    ' exactly one [SYSTEM] section.
                    FSWriter.WriteLine("[SYSTEM]")
                    FSWriter.WriteLine("dialcode=" & dbVC.DialCode)

                    For RelayNum = 1 To NumVRelays

                        IndexRelay = RelayNum - 1

                        ' Missing indexes get an empty virtual relay with only its box and index
                        ' set. Its description and password flag come from that object's initial
                        ' values.
                        If DictVR.ContainsKey(IndexRelay) = True Then
                            dbVR = DictVR(IndexRelay)
                        Else
                            dbVR = New dbVirtRelay
                            dbVR.MacNum = MacNum
                            dbVR.RelayNum = IndexRelay
                        End If

                        FSWriter.WriteLine("[RELAY]")
                        FSWriter.WriteLine("index=" & IndexRelay)
                        FSWriter.WriteLine("desc=" & dbVR.Description)
                        ' The password flag is written through BoolToString, like the other
                        ' boolean lines in these files.
                        FSWriter.WriteLine("pswd=" & modUtility.BoolToString(dbVR.NeedsPasswd))

                    Next

                    FSWriter.Flush()
                    FSWriter.Close()
                    FSWriter = Nothing

                End If

            End If

            ' True when there are no virtual relays or the file was written.
            WriteVirtRelays = WriteData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            WriteVirtRelays = False
        Finally
            If FSWriter IsNot Nothing Then
                FSWriter.Close()
                FSWriter = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one flasher file with a [FLASHER] section per index. If any flasher uses groups, a
    ''' trailing [GROUPS] list follows, made of the box's flash groups that are switched on and
    ''' present in UsedGroups.
    ''' </summary>
    Private Function WriteFlashers(MacNum As String, FilePath As String, DevType As Integer, FeatSet As FeatureSet, VersObj As Version, UsedGroups As HashSet(Of String)) As Boolean

        Dim FSWriter As StreamWriter = Nothing
        ' Declared outside the Try, but it is only read and set inside the group loop, where it
        ' makes sure the header is written at most once.
        Dim WroteFlashGroupHeader As Boolean = False

        Try

            Dim WriteData As Boolean = True

            Dim dbF As dbFlasher = Nothing
            Dim dbFG As dbFlashGroup = Nothing
            Dim FlashIndex As Integer
            Dim FlashNum As Integer
            Dim GroupID As String
            Dim WriteGroupsLine As Boolean = False
            Dim lstFlashGroups As List(Of dbFlashGroup) = Nothing
            Dim DictFL As Dictionary(Of Integer, dbFlasher) = Nothing

            Dim NumFlashers As Integer = dbAccess.Boxes_GetNumFlashers(MacNum)

            ' With no flashers, no file is written and neither the flasher nor the group records
            ' are read.
            If NumFlashers > 0 Then

                If dbAccess.Flashers_GetAll(MacNum, DictFL) = False Then
                    WriteData = False
                Else

                    Dim FlashStyle As FlashStyles = DEVINFO(DevType).FlashStyle
                    ' This feature flag only widens when flashoncalls is written. It does not
                    ' change the value written.
                    Dim HasFlashOnCalls As Boolean = DEVINFO(DevType).FlashOnCalls.HasFeature(FeatSet, VersObj)

                    Dim FN As String = DataFiles.GetFileName(VoipFiles.Flashers)
                    Dim FS As String = FilePath & FN
                    FSWriter = CreateTextFile(FS)

                    For FlashNum = 1 To NumFlashers

                        FlashIndex = FlashNum - 1

                        If DictFL.ContainsKey(FlashIndex) = True Then
                            dbF = DictFL(FlashIndex)
                        Else
                            dbF = New dbFlasher
                            modDefaultVIP.InitDefaults(dbF, FlashStyle)
                            dbF.MacNum = MacNum
                            dbF.FlashNum = FlashIndex
                        End If

                        FSWriter.WriteLine("[FLASHER]")
                        FSWriter.WriteLine("index=" & FlashIndex)
                        FSWriter.WriteLine("textpage=" & modUtility.BoolToString(dbF.TextPage))
                        FSWriter.WriteLine("audiopage=" & modUtility.BoolToString(dbF.AudioPage))
                        FSWriter.WriteLine("textpriority=" & dbF.TextPriority)
                        FSWriter.WriteLine("audiopriority=" & dbF.AudioPriority)
                        FSWriter.WriteLine("usegroups=" & modUtility.BoolToString(dbF.UseGroups))
                        ' The line is written when the device has the feature, or when the stored
                        ' value is True even without it. A False value on a device without the
                        ' feature is left out.
                        If HasFlashOnCalls Or dbF.FlashOnCalls Then
                            FSWriter.WriteLine("flashoncalls=" & modUtility.BoolToString(dbF.FlashOnCalls))
                        End If

                        ' One flasher using groups is enough to trigger the group list. The list
                        ' is box-wide, not per flasher.
                        If dbF.UseGroups Then
                            WriteGroupsLine = True
                        End If

                    Next

                    ' The group query runs only after all flasher sections are written, so
                    ' [GROUPS] is always the last section in the file.
                    If WriteGroupsLine = True Then

                        ' If this read fails, the flasher sections already written are kept, the
                        ' file is still closed normally, and the method returns False.
                        If dbAccess.FlashGroups_GetByBox(MacNum, lstFlashGroups) = False Then
                            WriteData = False
                        Else

                            For Each dbFG In lstFlashGroups
                                ' If UsedGroups is Nothing, every group is skipped and no [GROUPS]
                                ' header appears.
                                If dbFG.FlashState = True AndAlso UsedGroups IsNot Nothing Then
                                    GroupID = dbFG.GroupID
                                    If String.IsNullOrWhiteSpace(GroupID) = False AndAlso UsedGroups.Contains(GroupID) = True Then
                                        ' The header is written only just before the first group
                                        ' that qualifies. If no group passes the tests, the file
                                        ' has no [GROUPS] section at all.
                                        If WroteFlashGroupHeader = False Then
                                            FSWriter.WriteLine("[GROUPS]")
                                            WroteFlashGroupHeader = True
                                        End If
                                        FSWriter.WriteLine(GroupID)
                                    End If
                                End If
                            Next

                        End If

                    End If

                    ' This is reached whether or not the group read succeeded, so the flasher
                    ' sections are still saved.
                    FSWriter.Flush()
                    FSWriter.Close()
                    FSWriter = Nothing

                End If

            End If

            ' True when there are no flashers, or when both the flasher read and any needed group
            ' read succeeded.
            WriteFlashers = WriteData

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            WriteFlashers = False
        Finally
            If FSWriter IsNot Nothing Then
                FSWriter.Close()
                FSWriter = Nothing
            End If
        End Try

    End Function

End Class
