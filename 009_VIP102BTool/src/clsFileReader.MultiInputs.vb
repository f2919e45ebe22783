' Reads a device's input and relay settings from its stored configuration files into lists of
' database records. The standard input reader opens one numbered file for each box and page cell
' of LoadedInputs, and the relay reader opens one numbered file for each requested relay. Both
' parse each whole file through ReadCompleteFile and GetItemValue. The hybrid and auxiliary
' readers instead stream one file of [Input] sections line by line, and when they reach the end
' they add a default record for each requested number the file did not supply. Each method
' replaces its ByRef output lists first, keys every record by ReadVals.MacNum, and some
' corrections set ReadVals.NeedsUpdate.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileReader

    ''' <summary>
    ''' Builds one dbInput for each cell of LoadedInputs that is False, plus dbGroupSelect rows for
    ''' group-select inputs. Cells that are already True are skipped but still use up a file number.
    ''' Returns False if any file could not be read or an exception occurs. After a failed file it
    ''' keeps reading the remaining cells, so the lists can be partly filled when False comes back.
    ''' </summary>
    Private Function ReadMultiStndInputs(ByRef ReadVals As clsReadVals, ByRef InputRecs As List(Of dbInput), ByRef GroupRecs As List(Of dbGroupSelect), LoadedInputs As Boolean(,)) As Boolean

        Try

            Dim InputFuncIndex As Integer
            Dim FileServer As String
            Dim FileName As String
            Dim LabelVal As String
            Dim EndIndex As Integer
            Dim BaseName As String
            Dim ItemVal As String
            Dim DevType As Integer
            Dim VersObj As Version
            Dim FeatSet As FeatureSet
            Dim StndChans As Integer
            Dim RecBox As dbBox = Nothing
            Dim BoxLoaded As Boolean
            Dim KeyCode As String = ""
            Dim NumPages As Integer
            Dim PageNum As Integer
            Dim BoxNum As Integer
            Dim I As Integer
            Dim Ndx As Integer
            Dim FileInputNum As Integer
            Dim ChanValue As Integer
            Dim RetVal As Boolean
            Dim IsDefault As Boolean
            Dim InputGroups As HashSet(Of String)
            Dim RecInput As dbInput
            Dim RecOblig As dbGroupSelect
            Dim RecChan As dbChannel = Nothing
            Dim WithFlag As Boolean
            Dim InpConfig As InputConfigStyles
            Dim DefFuncVal As Integer

            ' RetVal is only ever lowered inside the loop, so one unreadable file makes the whole
            ' call report False.
            RetVal = True
            InputRecs = New List(Of dbInput)
            GroupRecs = New List(Of dbGroupSelect)
            ' InputGroups is reused for every input and cleared before each group list is read.
            InputGroups = New HashSet(Of String)
            FileServer = ReadVals.MacNum
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet
            StndChans = ReadVals.Channels

            'define simple items default values
            DefFuncVal = DEVINFO(DevType).InputFuncDefault

            'define enumerated item settings
            InpConfig = DEVINFO(DevType).GetInputConfigStyle(FeatSet, VersObj)

            ' File numbers run row-major over the array, one per cell whether or not the cell is
            ' loaded. With upper bounds 1 and 3 (two boxes of four pages), cell (1,2) comes after
            ' six increments and reads file 7.
            FileInputNum = 1
            ' GetUpperBound returns -1 for an empty dimension. An array with no boxes or no pages
            ' therefore skips the whole read and returns True with empty lists.
            EndIndex = LoadedInputs.GetUpperBound(0)
            NumPages = LoadedInputs.GetUpperBound(1)

            If (EndIndex >= 0) And (NumPages >= 0) Then

                ' WithFlag is worked out once per call. It is set only when the box record exists
                ' and was never updated, and then only if the box has no channels or channel 0
                ' reports a default dial code. It gates the ValAuto clearing further down.
                If dbAccess.Boxes_GetItem(RecBox, FileServer) Then
                    If Not RecBox.WasEverUpdated Then
                        If RecBox.Channels = 0 Then
                            WithFlag = True
                        ElseIf dbAccess.Channels_GetItem(RecChan, FileServer, 0) Then
                            'determine if default dial code is present
                            If RecChan.HasDefaultDialCode() Then
                                WithFlag = True
                            End If
                        End If
                    End If
                End If

                For BoxNum = 0 To EndIndex
                    For PageNum = 0 To NumPages

                        If Not LoadedInputs(BoxNum, PageNum) Then

                            KeyCode = ""
                            BoxLoaded = False
                            ' BaseName is a format pattern that String.Format fills with the file
                            ' number.
                            BaseName = DataFiles.GetFileName(VoipFiles.Input)

                            ' Lookup order is the primary path, then the alternate path (third
                            ' argument True) for the same number. If both are missing, the
                            ' alternate path of file 1 serves as a template and BoxLoaded is set
                            ' so the channel comes from BoxNum instead of the file.
                            FileName = GetFullPath(ReadVals, String.Format(BaseName, FileInputNum))
                            If Not File.Exists(FileName) Then 'try alternate specification
                                FileName = GetFullPath(ReadVals, String.Format(BaseName, FileInputNum), True)
                                If Not File.Exists(FileName) Then
                                    BoxLoaded = True 'use default values
                                    FileName = GetFullPath(ReadVals, String.Format(BaseName, 1), True)
                                End If
                            End If

                            ' KeyCode receives the whole file text for the GetItemValue lookups
                            ' below. On failure no record is made, but FileInputNum still advances
                            ' at the end of the cell.
                            If Not ReadCompleteFile(FileName, KeyCode) Then
                                RetVal = False
                            Else

                                RecInput = New dbInput
                                ' InitDefaults seeds the record with the device's default
                                ' function. Fields that are only set conditionally below keep
                                ' these defaults when their key is absent or rejected.
                                InitDefaults(RecInput, DefFuncVal)
                                RecInput.MacNum = FileServer
                                RecInput.BaseIndex = BoxNum
                                RecInput.InputNum = PageNum

                                ' Template reads and IgnoreMain devices take BoxNum as the
                                ' channel, so each box maps to its own channel. Otherwise the
                                ' "channel" key is parsed with Val, which gives 0 when the key is
                                ' missing or not numeric.
                                If BoxLoaded Or (DEVINFO(DevType).InputState = InputStates.IgnoreMain) Then
                                    ChanValue = BoxNum
                                Else
                                    ChanValue = CInt(Val(GetItemValue(KeyCode, "channel")))
                                End If

                                ' Only channels beyond the device's count are reset. With
                                ' StndChans 2, a stored 2 gives 3 > 2 and becomes 0, while 1 is
                                ' kept. A count of 0 disables the check. NeedsUpdate is raised
                                ' only outside MissingOnly and SynchData modes.
                                If (StndChans > 0) AndAlso ((ChanValue + 1) > StndChans) AndAlso (ChanValue <> 0) Then
                                    'channel out of range, reset to zero and flag update if necessary
                                    ChanValue = 0
                                    If (Not ReadVals.MissingOnly) And (Not ReadVals.SynchData) Then ReadVals.NeedsUpdate = True
                                End If

                                RecInput.Channel = ChanValue
                                ' Val yields 0 for a missing or non-numeric key, so such inputs
                                ' get type 0 and function 0.
                                RecInput.InputType = CInt(Val(GetItemValue(KeyCode, "type")))

                                InputFuncIndex = CInt(Val(GetItemValue(KeyCode, "function")))

                                ' On IgnoreMain devices any non-default function is forced back to
                                ' the default. NeedsUpdate is set here regardless of MissingOnly
                                ' or SynchData, unlike the channel reset above.
                                If (DEVINFO(DevType).InputState = InputStates.IgnoreMain) AndAlso (InputFuncIndex <> DefFuncVal) Then
                                    InputFuncIndex = DefFuncVal
                                    ReadVals.NeedsUpdate = True
                                End If
                                RecInput.InputFunction = InputFuncIndex

                                ' These six keys are read only when the device has an input config
                                ' style; otherwise the fields keep their InitDefaults values.
                                If InpConfig <> InputConfigStyles.None Then
                                    RecInput.ValAuto = GetItemValue(KeyCode, "vauto")
                                    RecInput.ValSec = GetItemValue(KeyCode, "vsec")
                                    RecInput.SIPAuto = GetItemValue(KeyCode, "sauto")
                                    RecInput.SIPSec = GetItemValue(KeyCode, "ssec")
                                    RecInput.Led = CInt(Val(GetItemValue(KeyCode, "led")))
                                    ItemVal = GetItemValue(KeyCode, "toolflag")
                                    ' The tool flag changes only for a non-empty all-digit value;
                                    ' anything else leaves the default.
                                    If Len(ItemVal) > 0 Then
                                        If AllDigits(ItemVal) Then RecInput.ToolFlag = CInt(Val(ItemVal))
                                    End If

                                    If WithFlag AndAlso (RecInput.ValAuto = "987") Then
                                        'The code was added to fix the absence of a data disconnect interpreted
                                        'as a specific input value.  The false code was inserted by this very
                                        'process.  Eventually, this can be removed altogether, but for now when
                                        'communicating with the restored VIP in "default" mode of operation, this
                                        'needs to remain.
                                        RecInput.ValAuto = ""
                                    End If

                                End If

                                ' Destination code and syslog message are read only for external
                                ' supervision inputs and stay at their defaults otherwise.
                                If InputFuncIndex = InputFuncsStnd.ExtSupervision Then
                                    RecInput.DestCode = GetItemValue(KeyCode, "destcode")
                                    RecInput.SyslogMsg = GetItemValue(KeyCode, "syslogmsg")
                                End If

                                RecInput.LockMsg = GetItemValue(KeyCode, "ldmsg")

                                ' Whether the strobe group is read depends on
                                ' DeviceInfo.InputFuncAllowsStrobeGroup for the function.
                                If DeviceInfo.InputFuncAllowsStrobeGroup(InputFuncIndex) Then
                                    RecInput.StrobeGroup = GetItemValue(KeyCode, "strobegroup")
                                End If

                                ' The duration is taken only from a non-blank digit string.
                                ' AllowCancel is always assigned through StringToBool, even when
                                ' the key is missing.
                                If InputFuncIndex = InputFuncsStnd.StrobeTimer Then

                                    ItemVal = GetItemValue(KeyCode, "strobeduration")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                                        RecInput.StrobeDuration = CInt(Val(ItemVal))
                                    End If

                                    ItemVal = GetItemValue(KeyCode, "allowcancel")
                                    RecInput.AllowCancel = StringToBool(ItemVal)

                                End If

                                If InputFuncIndex = InputFuncsStnd.DoNotDisturb Then

                                    ' These fixed values are set before reading, so a missing or
                                    ' non-digit key yields priority 5, duration 30 and notify 0,
                                    ' not the InitDefaults values.
                                    RecInput.DNDPriority = 5
                                    RecInput.DNDDuration = 30
                                    RecInput.DNDNotify = 0

                                    ItemVal = GetItemValue(KeyCode, "dndprioritythreshold")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                                        RecInput.DNDPriority = CInt(Val(ItemVal))
                                    End If

                                    ItemVal = GetItemValue(KeyCode, "dndtimedduration")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                                        RecInput.DNDDuration = CInt(Val(ItemVal))
                                    End If

                                    ItemVal = GetItemValue(KeyCode, "dndactivenotification")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                                        RecInput.DNDNotify = CInt(Val(ItemVal))
                                    End If

                                End If

                                If InputFuncIndex = InputFuncsStnd.SiteManager Then

                                    ' Protocol and validate are reset first. The three text fields
                                    ' are overwritten only by non-blank values, and the protocol
                                    ' only by a digit string.
                                    RecInput.SMProtocol = 0
                                    RecInput.SMValidate = False

                                    ItemVal = GetItemValue(KeyCode, "smaddress")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) Then
                                        RecInput.SMAddress = ItemVal
                                    End If

                                    ItemVal = GetItemValue(KeyCode, "smapitoken")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) Then
                                        RecInput.SMToken = ItemVal
                                    End If

                                    ItemVal = GetItemValue(KeyCode, "smplaylistname")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) Then
                                        RecInput.SMPlaylist = ItemVal
                                    End If

                                    ItemVal = GetItemValue(KeyCode, "smprotocol")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                                        RecInput.SMProtocol = CInt(Val(ItemVal))
                                    End If

                                    ItemVal = GetItemValue(KeyCode, "smvalidate")
                                    If Not String.IsNullOrWhiteSpace(ItemVal) Then
                                        RecInput.SMValidate = StringToBool(ItemVal)
                                    End If

                                End If

                                ' The SIP forward request is read for every function, so an absent
                                ' key still replaces the default with whatever GetItemValue
                                ' returns.
                                RecInput.SIPFwdRequest = GetItemValue(KeyCode, "sipfwdrequest")

                                ' Validity delay and ignore-boot are applied only when
                                ' GetItemValue sets IsDefault to True through its third argument.
                                ' Otherwise they keep their InitDefaults values.
                                ItemVal = GetItemValue(KeyCode, "swvaliditydelay", IsDefault)
                                If IsDefault Then
                                    If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                                        RecInput.ValidityDelay = CInt(Val(ItemVal))
                                    End If
                                End If

                                ItemVal = GetItemValue(KeyCode, "ignorebootinput", IsDefault)
                                If IsDefault Then
                                    If Not String.IsNullOrWhiteSpace(ItemVal) Then
                                        RecInput.IgnoreBoot = StringToBool(ItemVal)
                                    End If
                                End If


                                ' Group rows come from "numpage" and keys page1 to pageN, and none
                                ' are made in MissingOnly mode. Example: numpage=3, page1="4",
                                ' page2="4", page3="x" gives a single row with GroupID "4",
                                ' because the duplicate and the non-digit entry are dropped.
                                If InputFuncIndex = InputFuncsStnd.GroupSelect Then

                                    If Not ReadVals.MissingOnly Then

                                        Ndx = 0

                                        Ndx = CInt(Val(GetItemValue(KeyCode, "numpage")))

                                        ' Clearing per input makes the duplicate check local, so
                                        ' two inputs may list the same group.
                                        InputGroups.Clear()

                                        If Ndx > 0 Then
                                            For I = 1 To Ndx

                                                LabelVal = ""
                                                LabelVal = GetItemValue(KeyCode, "page" & I)
                                                If Len(LabelVal) > 0 Then
                                                    If IsDigitString(LabelVal) AndAlso (Not InputGroups.Contains(LabelVal)) Then
                                                        InputGroups.Add(LabelVal)
                                                        RecOblig = New dbGroupSelect
                                                        RecOblig.MacNum = FileServer
                                                        RecOblig.BaseIndex = BoxNum
                                                        RecOblig.InputNum = PageNum
                                                        RecOblig.GroupID = LabelVal
                                                        GroupRecs.Add(RecOblig)
                                                    End If
                                                End If

                                            Next
                                        End If
                                    End If
                                End If

                                ' Records are added in box-then-page order, one per unloaded cell
                                ' whose file was read.
                                InputRecs.Add(RecInput)

                            End If

                        End If

                        ' The counter advances for skipped cells and failed reads too, keeping
                        ' each file number tied to its cell position.
                        FileInputNum += 1

                    Next
                Next

            End If

            Return RetVal

        Catch ex As Exception
            ' The exception text goes to Trace, and the caller sees only False.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads one file of [Input] sections and returns a dbHybridInput for each number in InputNums.
    ''' A section counts only if its first index line names a requested number not yet taken, so
    ''' when two sections share an index the earlier one wins. Numbers with no section get
    ''' InitDefaults records at the end. An empty InputNums returns True with an empty list, and a
    ''' missing file returns False with an empty list and no defaults.
    ''' </summary>
    Private Function ReadMultiHybridInputs(ByRef ReadVals As clsReadVals, ByRef InputRecs As List(Of dbHybridInput), InputNums As List(Of Integer), InputStyle As InputStyles) As Boolean
        Dim NumVal, Ndx As Integer
        Dim CurLine As String
        Dim ItemName As String
        Dim ItemValue As String
        Dim FileServer As String
        Dim KeyReader As StreamReader = Nothing
        Dim FileName, ItemVal As String
        Dim InputsLoaded As HashSet(Of Integer)
        Dim RecInput As dbHybridInput = Nothing
        Dim CheckParm As Boolean

        Try

            FileServer = ReadVals.MacNum

            InputRecs = New List(Of dbHybridInput)
            If InputNums.Count <= 0 Then Return True

            FileName = DataFiles.GetFileName(VoipFiles.HybridInputs)
            FileName = GetFullPath(ReadVals, FileName)
            If Not File.Exists(FileName) Then Return False

            InputsLoaded = New HashSet(Of Integer)
            ' The reader is closed in the Finally block, also when parsing throws.
            KeyReader = File.OpenText(FileName)

            ' ItemVal holds a pending parm value across lines so that parm and function may appear
            ' in either order. It is cleared at every section header and after each use.
            ItemVal = ""
            CheckParm = False

            Do While KeyReader.Peek <> -1
                ItemName = ""
                ItemValue = ""
                CheckParm = False
                CurLine = KeyReader.ReadLine
                If CurLine.Length > 0 Then
                    ' A header first flushes the previous record, but only if its index was
                    ' accepted. Any header other than [INPUT] (compared in upper case) leaves
                    ' RecInput as Nothing, so the keys after it are ignored until the next
                    ' [Input].
                    If CurLine.StartsWith("[") Then
                        If (RecInput IsNot Nothing) AndAlso (RecInput.InputNum >= 0) Then
                            InputRecs.Add(RecInput)
                            InputsLoaded.Add(RecInput.InputNum)
                        End If
                        ItemVal = ""
                        RecInput = Nothing

                        If UCase(CurLine) = "[INPUT]" Then
                            'concatenate new one into array
                            RecInput = New dbHybridInput
                            InitDefaults(RecInput, InputStyle)
                            RecInput.MacNum = FileServer
                            RecInput.InputNum = -1
                        End If

                    ElseIf (RecInput IsNot Nothing) Then

                        ' NumVal > 1 requires a non-empty name before "=". The name is lower-cased
                        ' and the value trimmed, so "Index= 3" gives name "index" and value "3". A
                        ' line ending in "=" leaves the value empty.
                        NumVal = InStr(CurLine, "=")
                        If NumVal > 1 Then
                            ItemName = LCase(Mid$(CurLine, 1, NumVal - 1))
                            If NumVal < Len(CurLine) Then
                                ItemValue = Trim$(Mid$(CurLine, (NumVal + 1)))
                            End If

                            Select Case ItemName
                                Case "index"
                                    ' Only the first index line of a section is used. A non-digit,
                                    ' unrequested or already loaded number discards the whole
                                    ' section.
                                    If RecInput.InputNum < 0 Then
                                        If (ItemValue.Length > 0) AndAlso AllDigits(ItemValue) Then
                                            Ndx = CInt(ItemValue)
                                            If InputNums.Contains(Ndx) AndAlso Not InputsLoaded.Contains(Ndx) Then
                                                RecInput.InputNum = Ndx
                                            End If
                                        End If

                                        If RecInput.InputNum < 0 Then
                                            RecInput = Nothing
                                        End If

                                    End If

                                ' Val turns a non-numeric function into 0. If a parm is already
                                ' pending, CheckParm makes it apply now that the function is
                                ' known.
                                Case "function"
                                    RecInput.InputFunction = CInt(Val(ItemValue))
                                    CheckParm = ItemVal.Length > 0

                                ' A parm is stored and applied at once only when a function is
                                ' already set and the style is one of the three listed. For other
                                ' styles no parm is ever applied. Example: "parm=2" before
                                ' "function=5" waits, and the function line then applies it.
                                Case "parm"
                                    ItemVal = ItemValue
                                    Select Case InputStyle
                                        Case InputStyles.HybridCPU : CheckParm = (RecInput.InputFunction <> 0)
                                        Case InputStyles.HybridAdmin : CheckParm = (RecInput.InputFunction <> 0)
                                        Case InputStyles.ClockGW : CheckParm = (RecInput.InputFunction <> 0)
                                        Case Else : CheckParm = False
                                    End Select

                            End Select

                            ' Parm values are accepted only as all-digit strings. A digit string
                            ' too long for Integer makes CInt throw, and the whole read returns
                            ' False. A function with no case here ignores the parm, but it is
                            ' still cleared.
                            If CheckParm AndAlso ItemVal.Length > 0 Then
                                Select Case InputStyle
                                    Case InputStyles.HybridCPU
                                        Select Case RecInput.InputFunction
                                            Case InputFuncsHybridCPU.CrisisMode
                                                If AllDigits(ItemVal) Then RecInput.GroupID = ItemVal

                                            Case InputFuncsHybridCPU.SystemTime
                                                If AllDigits(ItemVal) Then RecInput.SetSysTime = ItemVal

                                        End Select
                                    Case InputStyles.HybridAdmin
                                        Select Case RecInput.InputFunction
                                            Case InputFuncsHybridAdmin.PlayAux1, InputFuncsHybridAdmin.PlayAux2
                                                If AllDigits(ItemVal) Then RecInput.GroupID = ItemVal

                                            ' In the HybridAdmin style the parm of a remote clock source is
                                            ' kept in RelayNum.
                                            Case InputFuncsHybridAdmin.CtrlRelay
                                                If AllDigits(ItemVal) Then RecInput.RelayNum = CInt(ItemVal)

                                        End Select
                                    Case InputStyles.ClockGW
                                        Select Case RecInput.InputFunction
                                            Case InputFuncsClockGW.CtrlRelay
                                                If AllDigits(ItemVal) Then RecInput.RelayNum = CInt(ItemVal)

                                            Case InputFuncsClockGW.SystemTime
                                                If AllDigits(ItemVal) Then RecInput.SetSysTime = ItemVal

                                        End Select
                                End Select
                                ItemVal = ""
                            End If

                        End If 'item name exists
                    End If 'been entered [Input] section

                End If

            Loop


            ' The last section has no header after it, so it is flushed here.
            If (RecInput IsNot Nothing) AndAlso (RecInput.InputNum >= 0) Then
                InputRecs.Add(RecInput)
                InputsLoaded.Add(RecInput.InputNum)
            End If

            'here all inputs present must be either "verified" or added
            For Each Ndx In InputNums
                ' Defaults are appended after the file's records, in the order of InputNums, so
                ' each requested number appears exactly once.
                If Not InputsLoaded.Contains(Ndx) Then
                    RecInput = New dbHybridInput
                    InitDefaults(RecInput, InputStyle)
                    RecInput.MacNum = FileServer
                    RecInput.InputNum = Ndx
                    InputRecs.Add(RecInput)
                    InputsLoaded.Add(Ndx)
                End If
            Next

            Return True

        Catch ex As Exception
            ' Any exception, including a CInt overflow, is logged to Trace and reported as False.
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            ' Closing here covers the normal return and the exception path alike.
            If KeyReader IsNot Nothing Then
                KeyReader.Close()
                KeyReader = Nothing
            End If

        End Try


    End Function

    ''' <summary>
    ''' Reads auxiliary input dial codes and descriptions into dbCodeMisc records of type AuxInput,
    ''' using the same [Input] section rules as the hybrid reader. Only the index, dialcode and desc
    ''' keys are read. Unlike the hybrid reader, a missing file is not a failure: every requested
    ''' number then gets a default record from the constructor.
    ''' </summary>
    Private Function ReadMultiAuxInputs(ByRef ReadVals As clsReadVals, ByRef Recs As List(Of dbCodeMisc), InputNums As List(Of Integer)) As Boolean
        Dim StartPos As Integer
        Dim Parm As String
        Dim Value As String
        Dim DataRec As dbCodeMisc = Nothing
        Dim NumVal As Integer
        Dim FileServer As String
        Dim FileName As String
        Dim KeyReader As StreamReader = Nothing
        Dim InputVals As HashSet(Of Integer)
        Dim CurLine As String


        Try

            FileServer = ReadVals.MacNum

            Recs = New List(Of dbCodeMisc)
            ' With nothing requested, the call succeeds at once and the file is never opened.
            If InputNums.Count = 0 Then Return True

            FileName = DataFiles.GetFileName(VoipFiles.AuxInputs)
            FileName = GetFullPath(ReadVals, FileName)

            InputVals = New HashSet(Of Integer)
            ' Without the file, parsing is skipped and the loop at the end creates all records.
            If File.Exists(FileName) Then
                KeyReader = File.OpenText(FileName)

                Do While KeyReader.Peek <> -1
                    Parm = ""
                    Value = ""
                    CurLine = KeyReader.ReadLine
                    If CurLine.Length > 0 Then
                        If CurLine.StartsWith("[") Then
                            If (DataRec IsNot Nothing) AndAlso (DataRec.ItemIndex >= 0) Then
                                Recs.Add(DataRec)
                                InputVals.Add(DataRec.ItemIndex)
                            End If

                            DataRec = Nothing

                            ' Headers are compared in upper case, and any other section name
                            ' leaves DataRec as Nothing so its keys are skipped.
                            If UCase(CurLine) = "[INPUT]" Then
                                'concatenate new one into array
                                DataRec = New dbCodeMisc
                                DataRec.MacNum = FileServer
                                DataRec.ItemIndex = -1
                                DataRec.ItemType = CodeListItemTypes.AuxInput

                            End If
                        ElseIf DataRec IsNot Nothing Then
                            ' Keys are split at the first "="; the name is lower-cased and the
                            ' value trimmed, the same as in the hybrid reader.
                            StartPos = InStr(CurLine, "=")
                            If StartPos > 1 Then
                                Parm = LCase(Mid$(CurLine, 1, StartPos - 1))
                                If StartPos < Len(CurLine) Then
                                    Value = Trim$(Mid$(CurLine, (StartPos + 1)))
                                End If
                                Select Case Parm
                                    Case "index"
                                        ' Only the first valid index line is used. A rejected or
                                        ' duplicate number drops the section, so the earliest
                                        ' section for a number wins.
                                        If DataRec.ItemIndex < 0 Then
                                            If (Value.Length > 0) AndAlso AllDigits(Value) Then
                                                NumVal = CInt(Value)
                                                If InputNums.Contains(NumVal) AndAlso Not InputVals.Contains(NumVal) Then DataRec.ItemIndex = NumVal
                                            End If

                                            If DataRec.ItemIndex < 0 Then
                                                DataRec = Nothing
                                            End If

                                        End If

                                    ' Repeated dialcode or desc lines overwrite each other, so the
                                    ' last one in a section is kept.
                                    Case "dialcode"
                                        DataRec.DialCode = Value

                                    Case "desc"
                                        DataRec.Description = Value

                                End Select

                            End If 'item name exists
                        End If 'been entered [Input] section
                    End If
                Loop

                ' The final section is flushed here because no header follows it.
                If (DataRec IsNot Nothing) AndAlso (DataRec.ItemIndex >= 0) Then
                    Recs.Add(DataRec)
                    InputVals.Add(DataRec.ItemIndex)

                End If
            End If

            'here all inputs present must be either "verified" or added
            For Each NumVal In InputNums
                ' Requested numbers the file lacked get default records, built through the
                ' three-argument constructor and appended in the order of InputNums.
                If Not InputVals.Contains(NumVal) Then
                    DataRec = New dbCodeMisc(FileServer, NumVal, CodeListItemTypes.AuxInput)
                    Recs.Add(DataRec)
                    InputVals.Add(NumVal)
                End If
            Next

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            If KeyReader IsNot Nothing Then
                KeyReader.Close()
                KeyReader = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Builds one dbRelay for each entry of RelayNums, in that order. For supervise relays it also
    ''' adds one dbRelaySupervise for each distinct address. Returns False when a relay file is
    ''' missing outside defaults mode, cannot be read, or an exception occurs, but it carries on
    ''' with the remaining relays.
    ''' </summary>
    Private Function ReadMultiStndRelays(ByRef ReadVals As clsReadVals, ByRef RelayRecs As List(Of dbRelay), ByRef SuperRecs As List(Of dbRelaySupervise), RelayNums As List(Of Integer)) As Boolean

        Dim I, PageNum, ChanVal As Integer
        Dim MaxNum, FuncVal As Integer
        Dim Temp1 As Integer
        Dim Temp2 As Integer
        Dim FileName, FileServer, TempRead, IPAddr As String
        Dim DevType As Integer
        Dim RetVal, AltFileName As Boolean
        Dim IsDefaults As Boolean
        Dim VersObj As Version
        Dim StndChans As Integer
        Dim RelayNum As Integer
        Dim ItemVal As String
        Dim Relay As dbRelay = Nothing
        Dim Super As dbRelaySupervise = Nothing
        Dim RelayIPs As HashSet(Of String) = Nothing
        Dim DefFuncVal As Integer

        Try
            RetVal = True

            RelayRecs = New List(Of dbRelay)
            SuperRecs = New List(Of dbRelaySupervise)
            FileServer = ReadVals.MacNum
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj
            StndChans = ReadVals.Channels
            MaxNum = RelayNums.Count
            ' An empty RelayNums returns True with both lists empty.
            If MaxNum <= 0 Then Return True

            RelayIPs = New HashSet(Of String)

            DefFuncVal = DEVINFO(DevType).RelayFuncDefault

            ' Defaults mode is on when either UseDefaults or PathIsDefault is set.
            If ReadVals.UseDefaults Then
                IsDefaults = True
            ElseIf ReadVals.PathIsDefault Then
                IsDefaults = True
            End If

            For I = 0 To (MaxNum - 1)
                TempRead = ""
                AltFileName = False
                RelayNum = RelayNums(I)
                FileName = DataFiles.GetFileName(VoipFiles.Relay)
                ' Relay files are numbered from 1: relay 0 reads file 1 and relay 3 reads file 4.
                FileName = GetFullPath(ReadVals, String.Format(FileName, (RelayNum + 1)))
                ' In defaults mode a missing file falls back to file 1 as a template. Otherwise
                ' RetVal is lowered, and the read below is still tried on the missing path.
                If Not File.Exists(FileName) Then 'always try alternate spec as default
                    If IsDefaults Then
                        'if using defaults to generate file, use relay 0
                        AltFileName = True
                        FileName = DataFiles.GetFileName(VoipFiles.Relay)
                        FileName = GetFullPath(ReadVals, String.Format(FileName, 1))
                    Else
                        RetVal = False
                    End If
                End If

                ' TempRead receives the whole file text. A failed read skips this relay's records.
                If Not ReadCompleteFile(FileName, TempRead) Then
                    RetVal = False
                Else

                    Relay = New dbRelay
                    InitDefaults(Relay, 0, DefFuncVal)
                    Relay.MacNum = FileServer
                    Relay.RelayNum = RelayNum

                    ' In defaults mode, or when using the template, the channel equals the relay
                    ' number and the function is the device default. The other keys below are
                    ' still read from the file that was opened.
                    If AltFileName Or IsDefaults Then
                        ChanVal = RelayNum
                    Else
                        ChanVal = CInt(Val(GetItemValue(TempRead, "channel")))
                    End If

                    ' Same range rule as for inputs. With StndChans 4, relay 5 gives 6 > 4 and
                    ' falls back to channel 0.
                    If (StndChans > 0) AndAlso ((ChanVal + 1) > StndChans) AndAlso (ChanVal <> 0) Then
                        'channel out of range, reset to zero and flag update if necessary
                        ChanVal = 0
                        If (Not ReadVals.MissingOnly) And (Not ReadVals.SynchData) Then ReadVals.NeedsUpdate = True
                    End If

                    Relay.Channel = ChanVal

                    FuncVal = 0
                    If AltFileName Or IsDefaults Then
                        FuncVal = DefFuncVal
                    Else
                        ' A blank function key gives the device default. A non-blank, non-numeric
                        ' value goes through Val and becomes 0.
                        ItemVal = GetItemValue(TempRead, "function")
                        If String.IsNullOrWhiteSpace(ItemVal) Then
                            FuncVal = DefFuncVal
                        Else
                            FuncVal = CInt(Val(ItemVal))
                        End If
                    End If

                    Relay.RelayFunction = FuncVal

                    If FuncVal = RelayFuncsStnd.OnDTMF Then

                        ItemVal = GetItemValue(TempRead, "dtmfrelaytone")
                        If Not String.IsNullOrWhiteSpace(ItemVal) Then
                            Relay.RelayTone = ItemVal
                        End If

                        ItemVal = GetItemValue(TempRead, "doortime")
                        If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                            Relay.DoorTime = CInt(ItemVal)
                        End If

                    End If

                    If FuncVal = RelayFuncsStnd.OnCall Then

                        ' Each priority is used only from a digit string and passes through
                        ' EnforceRangeValue with bounds 0 and 99.
                        ItemVal = GetItemValue(TempRead, "lowerpriority")
                        If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                            Temp1 = CInt(ItemVal)
                            Relay.LowerPriority = EnforceRangeValue(Temp1, 0, 99)
                        End If

                        ItemVal = GetItemValue(TempRead, "upperpriority")
                        If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                            Temp1 = CInt(ItemVal)
                            Relay.UpperPriority = EnforceRangeValue(Temp1, 0, 99)
                        End If

                        ' An inverted pair resets to the full span. Lower 60 and upper 20 become 0
                        ' and 99.
                        If Relay.LowerPriority > Relay.UpperPriority Then
                            Relay.LowerPriority = 0
                            Relay.UpperPriority = 99
                        End If

                    End If

                    If FuncVal = RelayFuncsStnd.Supervise Then

                        ItemVal = GetItemValue(TempRead, "failthreshold")
                        If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                            Relay.FailThreshold = CInt(Val(ItemVal))
                        End If

                        ' The minimum of 2 applies when a threshold is set or the device version
                        ' has the RelayFailThreshold feature. Stored 1 becomes 2, and stored 5 is
                        ' kept. Stored 0 stays 0 without the feature but becomes 2 with it.
                        If (Relay.FailThreshold > 0) Or DEVINFO(DevType).RelayFailThreshold.HasFeature(VersObj) Then
                            If Relay.FailThreshold < 2 Then
                                Relay.FailThreshold = 2
                            End If
                        End If

                        ItemVal = GetItemValue(TempRead, "notifydelay")
                        If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                            Relay.NotifyDelay = CInt(Val(ItemVal))
                        End If

                    End If

                    ' The relay is added before its supervise rows, which refer to it by MacNum
                    ' and RelayNum.
                    RelayRecs.Add(Relay)

                    If FuncVal = RelayFuncsStnd.Supervise Then

                        ' Clearing per relay makes the duplicate check local, so two relays may
                        ' supervise the same address.
                        RelayIPs.Clear()

                        Temp2 = 0
                        Temp2 = CInt(Val(GetItemValue(TempRead, "numip")))

                        If Temp2 > 0 Then
                            For PageNum = 1 To Temp2
                                IPAddr = ""
                                ItemVal = ""
                                ItemVal = GetItemValue(TempRead, "ip" & PageNum)
                                If Len(ItemVal) > 0 Then
                                    ' Only the text before the first comma is kept, trimmed. An
                                    ' entry "A , B" yields "A", and an entry with an empty first
                                    ' part is skipped.
                                    IPAddr = Trim(Split(ItemVal, ",", -1)(0))
                                    If Len(IPAddr) > 0 Then
                                        If Not RelayIPs.Contains(IPAddr) Then
                                            RelayIPs.Add(IPAddr)
                                            Super = New dbRelaySupervise
                                            Super.MacNum = FileServer
                                            Super.RelayNum = RelayNum
                                            Super.IPAddr = IPAddr
                                            SuperRecs.Add(Super)
                                        End If

                                    End If 'there must be an address
                                End If 'item exists
                            Next

                        End If

                    End If

                End If

            Next

            Return RetVal

        Catch ex As Exception
            ' Any exception ends the whole relay read with False after logging it to Trace.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
