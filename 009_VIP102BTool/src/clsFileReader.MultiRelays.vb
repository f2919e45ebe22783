' Reads a device's per-item configuration files from disk into database record objects: hybrid
' relays, virtual relays with a dial code, flashers with their groups, LED fault settings and
' scope definitions. The relay and flasher readers share one line-by-line scan of an INI-style
' text file. A bracketed header starts a section, key=value lines fill a pending record, and that
' record is committed only when the next header or end of file arrives and its index proved valid.
' After the scan each of these readers adds a default record for every requested number the file
' did not supply. The scope reader parses comma-separated lines and the LED reader pulls two keys
' from the whole file text; every reader finds its file through DataFiles.GetFileName and
' GetFullPath with the passed ReadVals, traces any exception and returns False.
Option Explicit On
Option Infer Off

Imports System.IO
Imports VoipDeviceInfo.DeviceEnums

Imports VoipDeviceInfo
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

Imports Nortavio.Common

Partial Friend Class clsFileReader

#Region "Multi-Rec file reading"

    ''' <summary>
    ''' Builds one dbRelay per number in RelayNums from the hybrid relay file, stamped with
    ''' ReadVals.MacNum and given defaults that use the device type's RelayFuncDefault. It returns
    ''' False when the file is missing, leaving RelayRecs empty, or on any exception. An empty
    ''' RelayNums returns True with an empty list, and the file is never opened. Records appear in
    ''' file order first, then as defaults for absent numbers in RelayNums order.
    ''' </summary>
    Private Function ReadMultiHybridRelays(ByRef ReadVals As clsReadVals, _
                                           ByRef RelayRecs As List(Of dbRelay), _
                                           RelayNums As List(Of Integer), _
                                           RelayStyle As RelayStyles _
                                           ) As Boolean

        Dim Success As Boolean
        Dim RelayNum As Integer
        Dim Loc As String
        Dim FilePath As String, Line As String
        Dim Token As String
        Dim TokVal As String, ItemVal As String
        Dim CurPos As Integer

        Dim DescLen As Integer

        Dim IsDescSect As Boolean, IsRelaySect As Boolean
        Dim MacNum As String
        Dim DevType As Integer

        ' Declared outside the Try so the Finally block can close it on every exit path.
        Dim cFile As StreamReader = Nothing
        Dim RelayRec As dbRelay = Nothing
        Dim DefFunc As Integer

        Try
            Success = True
            MacNum = ReadVals.MacNum

            DevType = ReadVals.DevType

            ' RelayRecs is replaced rather than appended to, so any list the caller passed in is
            ' discarded even when the read fails.
            RelayRecs = New List(Of dbRelay)

            ' DEVINFO is indexed by DevType. The default relay function found here is applied to
            ' every record this method creates, both those parsed from the file and the fillers.
            DefFunc = DEVINFO(DevType).RelayFuncDefault

            If (RelayNums.Count > 0) Then
                ' Token is both the key prefix for the [DESCRIPTIONS] section and, through
                ' DescLen, the offset where the relay number starts, so 'desc12' yields '12'.
                Token = "desc"
                DescLen = Token.Length

                FilePath = DataFiles.GetFileName(VoipFiles.HybridRelays)
                FilePath = GetFullPath(ReadVals, FilePath)
                If Not System.IO.File.Exists(FilePath) Then
                    ' A missing file is reported as a failure here, and no filler records are
                    ' added in that case.
                    Success = False
                Else
                    IsDescSect = False
                    IsRelaySect = False
                    ' FoundRelays holds the numbers already committed, so a later [RELAY] section
                    ' that repeats an index is dropped and the first one in the file wins.
                    ' DescList likewise keeps the first text seen for each number.
                    Dim FoundRelays As New HashSet(Of Integer)
                    Dim DescList As New Dictionary(Of Integer, String)

                    cFile = File.OpenText(FilePath)

                    ' Peek returns -1 only at the end of the stream, so each pass reads exactly
                    ' one line.
                    While cFile.Peek <> -1
                        TokVal = ""
                        ItemVal = ""

                        ' Read the next line
                        Line = cFile.ReadLine()

                        ' If the line is empty, skip to the next
                        If (Line.Length > 0) Then

                            ' Get the LOC designator
                            If (Line.StartsWith("[")) Then
                                ' This is a header line - if we were processing a
                                '  relay then add it to the list
                                If IsRelaySect And RelayRec IsNot Nothing Then
                                    ' A record whose section never held an accepted index line
                                    ' still has RelayNum -1 and is dropped here without notice.
                                    If (RelayRec.RelayNum >= 0) Then
                                        RelayRecs.Add(RelayRec)
                                        FoundRelays.Add(RelayRec.RelayNum)
                                    End If
                                End If
                                RelayRec = Nothing
                                IsDescSect = False
                                IsRelaySect = False

                                ' The whole line is upper-cased and compared, so headers match in
                                ' any letter case. A header with trailing spaces or extra text
                                ' matches neither name and simply closes the current section.
                                Loc = UCase(Line)
                                If Loc = "[RELAY]" Then
                                    ' New item
                                    IsRelaySect = True

                                    RelayRec = New dbRelay
                                    ' Defaults go in before any key is read, so keys missing from
                                    ' the section keep their default values. RelayNum -1 marks the
                                    ' index as not yet seen.
                                    InitDefaults(RelayRec, RelayStyle, DefFunc)
                                    RelayRec.MacNum = MacNum
                                    RelayRec.RelayNum = -1

                                ElseIf Loc = "[DESCRIPTIONS]" Then
                                    IsDescSect = True
                                End If
                            Else
                                If (IsDescSect Or IsRelaySect) Then
                                    ' This is only processed if we have seen 
                                    '  [DESCRIPTIONS] or [RELAY] prior
                                    CurPos = InStr(Line, "=")
                                    ' InStr is 1-based and returns 0 when there is no '=', so this
                                    ' test skips lines without one and lines that start with '='.
                                    ' The key is lower-cased but not trimmed, so 'index = 5' gives
                                    ' the key 'index ', which matches no case.
                                    If CurPos > 1 Then
                                        TokVal = LCase(Mid(Line, 1, CurPos - 1))
                                        ' When '=' is the last character, ItemVal stays empty
                                        ' instead of reading past the end; for example 'desc='
                                        ' gives an empty description.
                                        If CurPos < Len(Line) Then
                                            ItemVal = Trim(Mid(Line, CurPos + 1))
                                        End If
                                        If IsDescSect Then
                                            ' This is a description section,
                                            '  Get the desc num
                                            Dim Num As Integer
                                            Dim NumStr As String
                                            ' Both the prefix test and CheckForBaseNameTag must
                                            ' pass before the trailing digits are parsed. For
                                            ' example, 'Desc3=Front door' gives the key 'desc3',
                                            ' NumStr '3' and DescList(3) = 'Front door'.
                                            If TokVal.StartsWith(Token) AndAlso _
                                                CheckForBaseNameTag(TokVal, Token) Then

                                                NumStr = Mid(TokVal, DescLen + 1)
                                                If IsDigitString(NumStr) Then
                                                    Num = CInt(NumStr)
                                                    ' A repeated number keeps its first text, and the
                                                    ' check also stops Dictionary.Add from throwing on a
                                                    ' duplicate key.
                                                    If Not DescList.ContainsKey(Num) Then
                                                        DescList.Add(Num, ItemVal)
                                                    End If
                                                End If
                                            End If
                                        ElseIf IsRelaySect And (RelayRec IsNot Nothing) Then
                                            ' We must have a RelayRec to process the data
                                            Select Case TokVal
                                                ' Only the first index line in a section counts,
                                                ' because RelayNum is no longer negative once it has
                                                ' been set.
                                                Case "index"
                                                    ' Look for a relay with this specific 
                                                    '  index - if no match then assume this is
                                                    '  an invalid index (old file) and throw
                                                    '  it away
                                                    If (RelayRec.RelayNum < 0) Then
                                                        If (ItemVal.Length > 0) Then
                                                            If AllDigits(ItemVal) Then
                                                                ' A digit string too large for Integer makes CInt
                                                                ' throw, which ends the whole read through the Catch
                                                                ' with a False result.
                                                                RelayNum = CInt(ItemVal)
                                                                If RelayNums.Contains(RelayNum) Then
                                                                    If Not FoundRelays.Contains(RelayNum) Then
                                                                        RelayRec.RelayNum = RelayNum
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        ' The index must be non-empty, all digits, listed in
                                                        ' RelayNums and not already committed. Clearing both
                                                        ' RelayRec and IsRelaySect then makes every line up
                                                        ' to the next header ignored, and keys read before
                                                        ' the index line are lost with the record.
                                                        If (RelayRec.RelayNum < 0) Then
                                                            ' We don't have a valid index number
                                                            '  for the relay
                                                            RelayRec = Nothing
                                                            IsRelaySect = False
                                                        End If
                                                    End If
                                                Case "desc"
                                                    ' This value is overwritten later if [DESCRIPTIONS]
                                                    ' holds an entry for the same relay number.
                                                    RelayRec.Description = ItemVal
                                                Case "function"
                                                    ' Val reads only the leading numeric part and yields
                                                    ' 0 when there is none, so 'abc' sets function 0 and
                                                    ' '3x' sets 3; none of these numeric keys is
                                                    ' range-checked.
                                                    RelayRec.RelayFunction = Val(ItemVal)
                                                Case "clocktype"
                                                    RelayRec.ClockType = Val(ItemVal)
                                                Case "start_hour"
                                                    RelayRec.PulseHour = Val(ItemVal)
                                                Case "start_mins"
                                                    RelayRec.PulseMins = Val(ItemVal)
                                                Case "start_secs"
                                                    RelayRec.PulseSecs = Val(ItemVal)
                                                Case "duration"
                                                    RelayRec.PulseDuration = Val(ItemVal)
                                                Case "scheduleenable"
                                                    RelayRec.ScheduleEnable = StringToBool(ItemVal)
                                                Case Else
                                                    ' Ignore this line
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End While

                    ' Add the last item
                    If IsRelaySect And (RelayRec IsNot Nothing) Then
                        ' A file that ends inside a [RELAY] section has no following header, so
                        ' the pending record is committed here by the same rule.
                        If (RelayRec.RelayNum >= 0) Then
                            RelayRecs.Add(RelayRec)
                            FoundRelays.Add(RelayRec.RelayNum)
                        End If
                    End If

                    ' Make sure every relay requested is added if needed
                    For Each RelayNum In RelayNums
                        ' Filler records get the same defaults and MAC as parsed ones, so a
                        ' requested relay that is absent from the file still appears in the
                        ' output. A number repeated in RelayNums adds only one filler because
                        ' FoundRelays is updated as the loop goes.
                        If Not FoundRelays.Contains(RelayNum) Then
                            RelayRec = New dbRelay
                            InitDefaults(RelayRec, RelayStyle, DefFunc)
                            RelayRec.MacNum = MacNum
                            RelayRec.RelayNum = RelayNum
                            RelayRecs.Add(RelayRec)
                            FoundRelays.Add(RelayNum)
                        End If
                    Next
                    ' Add any descriptions found
                    For Each RelayRec In RelayRecs
                        ' Descriptions are applied after the fillers are added, so a relay named
                        ' only in [DESCRIPTIONS] still gets its text, and this text replaces any
                        ' desc key from the relay's own section. The order of the two sections in
                        ' the file therefore does not matter.
                        RelayNum = RelayRec.RelayNum
                        If DescList.ContainsKey(RelayNum) Then
                            RelayRec.Description = DescList(RelayNum)
                        End If
                    Next
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' After an exception RelayRecs may hold a partial list, so only the False result tells
            ' the caller that the read failed.
            Return False

        Finally
            ' Runs after the Return inside the Try as well, so the reader is closed on success, on
            ' a missing file and on an exception.
            If cFile IsNot Nothing Then
                cFile.Close()
                cFile = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads the dial code from the [SYSTEM] section into a new dbVirtCode, and builds one
    ''' dbVirtRelay per number in RelayNums from the virtual relay file. Unlike the hybrid reader, a
    ''' missing file is not a failure: it returns True with only MacNum set on CodeRec and a filler
    ''' for each requested number. These records carry only MacNum, RelayNum and whatever the file
    ''' sets, because InitDefaults is never called here.
    ''' </summary>
    Private Function ReadMultiVirtRelays(ByRef ReadVals As clsReadVals, _
                                         ByRef CodeRec As dbVirtCode, _
                                         ByRef RelayRecs As List(Of dbVirtRelay), _
                                         RelayNums As HashSet(Of Integer) _
                                         ) As Boolean

        Dim Success As Boolean
        Dim RelayNum As Integer
        Dim Loc As String
        Dim FilePath As String, Line As String
        Dim TokVal As String, ItemVal As String
        Dim CurPos As Integer
        Dim IsSysSect As Boolean, IsRelaySect As Boolean
        Dim MacNum As String

        Dim cFile As StreamReader = Nothing
        Dim RelayRec As dbVirtRelay = Nothing

        Try
            Success = True
            MacNum = ReadVals.MacNum

            Dim FoundRelays As New HashSet(Of Integer)

            ' CodeRec and RelayRecs are always replaced, even when the file does not exist.
            CodeRec = New dbVirtCode
            CodeRec.MacNum = MacNum
            RelayRecs = New List(Of dbVirtRelay)

            FilePath = DataFiles.GetFileName(VoipFiles.VirtRelays)
            FilePath = GetFullPath(ReadVals, FilePath)
            If System.IO.File.Exists(FilePath) Then
                cFile = File.OpenText(FilePath)

                ' With an empty RelayNums the scan stops at the first header after [SYSTEM], so
                ' only the dial code is read. No relay can be pending then, because relay records
                ' are only created when numbers were requested; if [SYSTEM] is the last section,
                ' the scan runs to the end of the file.
                While cFile.Peek <> -1
                    TokVal = ""
                    ItemVal = ""

                    ' Read the next line
                    Line = cFile.ReadLine()

                    ' If the line is empty, skip to the next
                    If (Line.Length > 0) Then

                        ' Get the LOC designator
                        If (Line.StartsWith("[")) Then
                            ' This is a header line - if we were processing a
                            '  relay then add it to the list
                            If IsSysSect And RelayNums.Count = 0 Then
                                ' We found the system section, but are 
                                '  only asking for hybrids....
                                Exit While
                            End If
                            If IsRelaySect And RelayRec IsNot Nothing Then
                                If (RelayRec.RelayNum >= 0) Then
                                    RelayRecs.Add(RelayRec)
                                    FoundRelays.Add(RelayRec.RelayNum)
                                End If
                            End If
                            RelayRec = Nothing
                            IsSysSect = False
                            IsRelaySect = False

                            Loc = UCase(Line)
                            If Loc = "[SYSTEM]" Then
                                IsSysSect = True
                            ElseIf (Loc = "[RELAY]") Then
                                ' With no relays requested, a [RELAY] header only closes the
                                ' previous section and leaves both flags False, so its lines are
                                ' skipped.
                                If (RelayNums.Count > 0) Then
                                    ' New item
                                    IsRelaySect = True
                                    RelayRec = New dbVirtRelay
                                    RelayRec.MacNum = MacNum
                                    RelayRec.RelayNum = -1
                                End If
                            End If
                        Else
                            ' Both flags are False outside a recognised section, so lines before
                            ' the first header or under an unknown header are ignored.
                            If (IsSysSect Or IsRelaySect) Then
                                ' This is only processed if we have seen 
                                '  [SYSTEM] or [RELAY] prior
                                CurPos = InStr(Line, "=")
                                If CurPos > 1 Then
                                    TokVal = LCase(Mid(Line, 1, CurPos - 1))
                                    If CurPos < Len(Line) Then
                                        ItemVal = Trim(Mid(Line, CurPos + 1))
                                    End If
                                    If IsSysSect Then
                                        ' This is a system section,
                                        '  see if it has the dialcode
                                        Select Case TokVal
                                            Case "dialcode"
                                                ' A repeated dialcode key overwrites the earlier
                                                ' one, so the last value in [SYSTEM] wins; unlike
                                                ' relay indexes, there is no first-wins guard.
                                                CodeRec.DialCode = ItemVal
                                            Case Else
                                                ' Ignore all other definitions
                                        End Select
                                    ElseIf IsRelaySect And (RelayRec IsNot Nothing) Then
                                        ' We must have a RelayRec to process the relay section......
                                        Select Case TokVal
                                            Case "index"
                                                ' Look for a relay with this specific index
                                                '  - if no match then assume this is an invalid
                                                '  index (old file) and throw it away
                                                If (RelayRec.RelayNum < 0) Then
                                                    If (ItemVal.Length > 0) Then
                                                        If AllDigits(ItemVal) Then
                                                            RelayNum = CInt(ItemVal)
                                                            ' RelayNums is a HashSet here, so the filler loop
                                                            ' below runs in the set's enumeration order and not
                                                            ' in a caller-given list order.
                                                            If RelayNums.Contains(RelayNum) Then
                                                                If Not FoundRelays.Contains(RelayNum) Then
                                                                    RelayRec.RelayNum = RelayNum
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    ' As in the hybrid reader, a rejected index clears
                                                    ' the record and closes the section, so its
                                                    ' remaining keys are skipped.
                                                    If (RelayRec.RelayNum < 0) Then
                                                        ' We don't have a valid index number for the relay
                                                        RelayRec = Nothing
                                                        IsRelaySect = False
                                                    End If
                                                End If
                                            Case "desc"
                                                RelayRec.Description = ItemVal
                                            Case "pswd"
                                                RelayRec.NeedsPasswd = StringToBool(ItemVal)
                                            Case Else
                                                ' Ignore this line
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    End If
                End While

                ' Add the last item
                If IsRelaySect And (RelayRec IsNot Nothing) Then
                    ' Commits a record left pending when the file ends inside a [RELAY] section,
                    ' using the same index rule as at a header.
                    If (RelayRec.RelayNum >= 0) Then
                        RelayRecs.Add(RelayRec)
                        FoundRelays.Add(RelayRec.RelayNum)
                    End If
                End If
            End If

            ' Fillers are added whether or not the file existed, so each requested number gets
            ' exactly one record.
            If (RelayNums.Count > 0) Then
                ' Make sure every relay requested is added if needed
                For Each RelayNum In RelayNums
                    If Not FoundRelays.Contains(RelayNum) Then
                        RelayRec = New dbVirtRelay
                        RelayRec.MacNum = MacNum
                        RelayRec.RelayNum = RelayNum
                        RelayRecs.Add(RelayRec)
                        FoundRelays.Add(RelayNum)
                    End If
                Next
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            If cFile IsNot Nothing Then
                cFile.Close()
                cFile = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds one dbFlasher per number in FlashNums from the flasher file and, when flash groups
    ''' apply, one dbFlashGroup per entry of UsedGroups. Flags that the device's FlashStyle or
    ''' firmware version cannot support are forced to False and ReadVals.NeedsUpdate is set, so the
    ''' returned records can differ from the file. A missing file is not a failure. With an empty
    ''' FlashNums nothing is read and both lists come back empty.
    ''' </summary>
    Private Function ReadMultiFlashers(ByRef ReadVals As clsReadVals, _
                                       ByRef FlashRecs As List(Of dbFlasher), _
                                       ByRef GroupRecs As List(Of dbFlashGroup), _
                                       FlashNums As HashSet(Of Integer), _
                                       UsedGroups As List(Of String) _
                                       ) As Boolean

        Dim Success As Boolean
        Dim FlashNum As Integer
        Dim Loc As String
        Dim FilePath As String, Line As String
        Dim TokVal As String, ItemVal As String
        Dim CurPos As Integer

        Dim IsFlashSect As Boolean, IsGroupSect As Boolean
        Dim MacNum As String, ItemNum As Integer
        Dim Ver As Version
        Dim FlashStyle As FlashStyles

        Dim cFile As StreamReader = Nothing
        Dim GroupRec As dbFlashGroup
        Dim FlashRec As dbFlasher = Nothing

        Dim TextFlash As Boolean, AudioFlash As Boolean
        Dim UseFlashGroups As Boolean
        Dim GroupName As String
        Dim FlagVal As Boolean
        Dim UsingGroups As Boolean

        Try
            Success = True
            MacNum = ReadVals.MacNum
            ItemNum = ReadVals.DevType
            Ver = ReadVals.VersObj


            FlashRecs = New List(Of dbFlasher)
            GroupRecs = New List(Of dbFlashGroup)

            Dim FoundFlashers As New HashSet(Of Integer)
            Dim FoundGroups As New HashSet(Of String)

            If (FlashNums.Count > 0) Then
                IsFlashSect = False
                IsGroupSect = False

                ' Capabilities are worked out once, before the scan: FlashStyle comes from DEVINFO
                ' for the device type, and UseFlashGroups depends on whether the FlashGroups
                ' feature is present for the version in ReadVals.VersObj.
                FlashStyle = DEVINFO(ItemNum).FlashStyle
                TextFlash = DeviceInfo.CanFlashText(FlashStyle)
                AudioFlash = DeviceInfo.CanFlashAudio(FlashStyle)
                UseFlashGroups = DEVINFO(ItemNum).FlashGroups.HasFeature(Ver)

                FilePath = DataFiles.GetFileName(VoipFiles.Flashers)
                FilePath = GetFullPath(ReadVals, FilePath)
                If System.IO.File.Exists(FilePath) Then
                    cFile = File.OpenText(FilePath)

                    While cFile.Peek <> -1
                        TokVal = ""
                        ItemVal = ""

                        ' Read the next line
                        Line = cFile.ReadLine()

                        ' If the line is empty, skip to the next
                        If (Line.Length > 0) Then

                            ' Get the LOC designator
                            If (Line.StartsWith("[")) Then
                                ' This is a header line - if we were processing a
                                '  flash then add it to the list
                                If FlashRec IsNot Nothing Then
                                    ' Unlike the relay readers, this test checks no section flag;
                                    ' that is enough because FlashRec is only non-null while
                                    ' inside a [FLASHER] section.
                                    If (FlashRec.FlashNum >= 0) Then
                                        FlashRecs.Add(FlashRec)
                                        FoundFlashers.Add(FlashRec.FlashNum)
                                    End If
                                End If
                                FlashRec = Nothing
                                IsFlashSect = False
                                IsGroupSect = False

                                Loc = UCase(Line)
                                If Loc = "[FLASHER]" Then
                                    ' New item
                                    IsFlashSect = True
                                    FlashRec = New dbFlasher
                                    InitDefaults(FlashRec, FlashStyle)
                                    FlashRec.MacNum = MacNum
                                    FlashRec.FlashNum = -1

                                ElseIf Loc = "[GROUPS]" Then
                                    IsGroupSect = True
                                End If
                            Else
                                ' Group lines are not key=value pairs: each trimmed line that
                                ' passes IsDigitString is taken as a group name. Names are kept as
                                ' text, so '7' and '07' count as different groups.
                                If IsGroupSect Then
                                    ' This is a group - read in the value, if it's here
                                    If UseFlashGroups Then
                                        ItemVal = Trim(Line)
                                        If Not String.IsNullOrWhiteSpace(ItemVal) AndAlso IsDigitString(ItemVal) Then
                                            FoundGroups.Add(ItemVal)
                                        End If
                                    End If
                                ElseIf IsFlashSect And (FlashRec IsNot Nothing) Then
                                    ' This is only processed if we have seen [FLASHER] prior
                                    CurPos = InStr(Line, "=")
                                    ' Same key parsing as the relay readers: there must be an '='
                                    ' after at least one key character, and the key is lower-cased
                                    ' but not trimmed.
                                    If CurPos > 1 Then
                                        TokVal = LCase(Mid(Line, 1, CurPos - 1))
                                        If CurPos < Len(Line) Then
                                            ItemVal = Trim(Mid(Line, CurPos + 1))
                                        End If
                                        Select Case TokVal
                                            Case "index"
                                                If (FlashRec.FlashNum < 0) Then
                                                    If (ItemVal.Length > 0) Then
                                                        If AllDigits(ItemVal) Then
                                                            FlashNum = CInt(ItemVal)
                                                            If FlashNums.Contains(FlashNum) Then
                                                                If Not FoundFlashers.Contains(FlashNum) Then
                                                                    FlashRec.FlashNum = FlashNum
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    ' A rejected index nulls FlashRec but leaves
                                                    ' IsFlashSect set. The FlashRec IsNot Nothing test
                                                    ' above is what skips the rest of that section.
                                                    If (FlashRec.FlashNum < 0) Then
                                                        ' We don't have a valid index number for the flasher
                                                        FlashRec = Nothing
                                                    End If
                                                End If
                                            Case "textpage"
                                                FlagVal = StringToBool(ItemVal)
                                                ' For example, a textpage value that StringToBool
                                                ' reads as True, on a device whose FlashStyle cannot
                                                ' flash text, stores False and marks ReadVals as
                                                ' needing an update. A False value from the file is
                                                ' kept as it is.
                                                If (FlagVal And Not TextFlash) Then
                                                    FlagVal = False
                                                    ReadVals.NeedsUpdate = True
                                                End If
                                                FlashRec.TextPage = FlagVal
                                            Case "audiopage"
                                                FlagVal = StringToBool(ItemVal)
                                                If (FlagVal And Not AudioFlash) Then
                                                    FlagVal = False
                                                    ReadVals.NeedsUpdate = True
                                                End If
                                                FlashRec.AudioPage = FlagVal
                                            Case "textpriority"
                                                FlashRec.TextPriority = Val(ItemVal)
                                            Case "audiopriority"
                                                FlashRec.AudioPriority = Val(ItemVal)
                                            Case "usegroups"
                                                FlagVal = StringToBool(ItemVal)
                                                ' UseGroups is forced off when this firmware version
                                                ' lacks the flash group feature, and that also keeps
                                                ' the group records below from being built for this
                                                ' flasher.
                                                If (FlagVal And Not UseFlashGroups) Then
                                                    FlagVal = False
                                                    ReadVals.NeedsUpdate = True
                                                End If
                                                FlashRec.UseGroups = FlagVal
                                            Case "flashoncalls"
                                                ' VIP-1000
                                                FlagVal = StringToBool(ItemVal)
                                                ' flashoncalls is gated by the audio capability, the
                                                ' same check as audiopage.
                                                If (FlagVal And Not AudioFlash) Then
                                                    FlagVal = False
                                                    ReadVals.NeedsUpdate = True
                                                End If
                                                FlashRec.FlashOnCalls = FlagVal
                                            Case Else
                                                ' Ignore this line
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    End While

                    ' Add the last item
                    If (FlashRec IsNot Nothing) Then
                        ' Commits the flasher left pending at the end of the file, with the same
                        ' index rule as at a header.
                        If (FlashRec.FlashNum >= 0) Then
                            FlashRecs.Add(FlashRec)
                            FoundFlashers.Add(FlashRec.FlashNum)
                        End If
                    End If
                End If

                ' Make sure every flasher requested is added if needed
                For Each FlashNum In FlashNums
                    ' Fillers use the FlashStyle defaults; when the file is missing, every
                    ' requested number ends up here.
                    If Not FoundFlashers.Contains(FlashNum) Then
                        FlashRec = New dbFlasher
                        InitDefaults(FlashRec, FlashStyle)
                        FlashRec.MacNum = MacNum
                        FlashRec.FlashNum = FlashNum
                        FlashRecs.Add(FlashRec)
                        FoundFlashers.Add(FlashNum)
                    End If
                Next

                ' If we have groups and a passed in list of groups, 
                '  make the definitions for group values - Don't do this
                '  if we are reading in a Backup of the device (need to 
                '  save old values)
                If UseFlashGroups And (UsedGroups IsNot Nothing) Then

                    ' With MissingOnly set, no group records are built and GroupRecs is returned
                    ' empty.
                    If Not ReadVals.MissingOnly Then

                        ' See if we have any flashers with usegroups enabled
                        UsingGroups = False
                        ' A single flasher with UseGroups True, whether read from the file or
                        ' filled with defaults, is enough to build the full group list.
                        For Each FlashRec In FlashRecs
                            If FlashRec.UseGroups Then
                                UsingGroups = True
                                Exit For
                            End If
                        Next

                        If UsingGroups Then
                            For Each GroupName In UsedGroups
                                GroupRec = New dbFlashGroup
                                GroupRec.MacNum = MacNum
                                GroupRec.GroupID = GroupName
                                ' FlashState is True only for names that appear in the file's
                                ' [GROUPS] section, matched as exact strings. A name repeated in
                                ' UsedGroups produces a repeated record.
                                GroupRec.FlashState = FoundGroups.Contains(GroupName)
                                GroupRecs.Add(GroupRec)
                            Next
                        End If
                    End If
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            If cFile IsNot Nothing Then
                cFile.Close()
                cFile = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Fills a new dbLedCtrl with defaults, then overrides SpeakerFault and LineFault from the LED
    ''' control file when those keys are present. If ReadCompleteFile reports failure, it returns
    ''' False with Rec holding only defaults and no MacNum. No stream is held open here, so there is
    ''' no Finally block.
    ''' </summary>
    Private Function ReadMultiLedCtrl(ByRef ReadVals As clsReadVals, ByRef Rec As dbLedCtrl) As Boolean

        Dim Success As Boolean
        Dim FileName As String, FilePath As String
        Dim StrData As String = ""
        Dim ReadVal As String

        Try
            Success = True

            Rec = New dbLedCtrl
            InitDefaults(Rec)

            FileName = DataFiles.GetFileName(VoipFiles.LedCtrl)
            FilePath = GetFullPath(ReadVals, FileName)

            ' See if we got the file read
            If ReadCompleteFile(FilePath, StrData) = False Then
                Success = False
            Else
                ' Add the mac
                Rec.MacNum = ReadVals.MacNum

                ' An empty result leaves the default in place; a non-empty but non-numeric value
                ' becomes 0 through Val.
                ReadVal = GetItemValue(StrData, "speaker_fault")
                If (ReadVal.Length > 0) Then
                    Rec.SpeakerFault = Val(ReadVal)
                End If

                ReadVal = GetItemValue(StrData, "line_fault")
                If (ReadVal.Length > 0) Then
                    Rec.LineFault = Val(ReadVal)
                End If

            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Parses the scope definition file as comma-separated lines and builds one dbScopeItem per
    ''' line that has at least seven fields: ID, type, description, and two address and port pairs.
    ''' A missing file returns True with an empty list.
    ''' </summary>
    Private Function ReadMultiScopeDefs(ByRef ReadVals As clsReadVals, _
                                        ByRef ItemRecs As List(Of dbScopeItem) _
                                        ) As Boolean

        Dim Success As Boolean
        Dim FilePath As String, Line As String
        Dim MacNum As String

        Dim cFile As StreamReader = Nothing
        Dim ItemRec As dbScopeItem = Nothing
        Dim FieldList As String()
        Dim ScopeID As Integer

        Try
            Success = True

            ItemRecs = New List(Of dbScopeItem)
            MacNum = ReadVals.MacNum

            FilePath = DataFiles.GetFileName(VoipFiles.ScopeDefs)
            FilePath = GetFullPath(ReadVals, FilePath)
            If System.IO.File.Exists(FilePath) Then
                cFile = File.OpenText(FilePath)

                Dim FoundIDs As New HashSet(Of Integer)

                While cFile.Peek <> -1
                    ' Read the next line
                    Line = cFile.ReadLine()

                    ' If the line is empty, skip to the next
                    If (Line.Length > 0) Then

                        FieldList = Nothing
                        ' Split breaks on every comma with no quoting, so a description that
                        ' contains a comma shifts the later fields. For example,
                        ' '3,1,Lobby,hostA,5004,hostB,5006' gives ID 3, type 1, description Lobby
                        ' and ports 5004 and 5006.
                        FieldList = Split(Line, ",")

                        ' Lines with fewer than seven fields are skipped, and any fields beyond
                        ' the seventh are ignored.
                        If FieldList.Length >= 7 Then
                            ' Read in the values
                            ScopeID = Val(Trim(FieldList(0)))
                            ' Val gives 0 for a non-numeric ID, so such lines are dropped along
                            ' with zero and negative IDs. A repeated ID keeps only its first line.
                            If (ScopeID > 0) AndAlso Not FoundIDs.Contains(ScopeID) Then
                                ItemRec = New dbScopeItem
                                ItemRec.MacNum = MacNum

                                ItemRec.ScopeID = ScopeID
                                ItemRec.ScopeType = Val(FieldList(1))
                                ItemRec.Description = Trim(FieldList(2))
                                ItemRec.Address1 = Trim(FieldList(3))
                                ItemRec.Port1 = Val(FieldList(4))
                                ItemRec.Address2 = Trim(FieldList(5))
                                ItemRec.Port2 = Val(FieldList(6))

                                ItemRecs.Add(ItemRec)
                                FoundIDs.Add(ScopeID)
                            End If
                        End If
                    End If
                End While

                ' Closing here and setting cFile to Nothing leaves the Finally block nothing to do
                ' on the normal path; it still closes the reader if an exception occurs mid-read.
                cFile.Close()
                cFile = Nothing
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' ItemRecs may hold a partial list after an exception, so only the False result
            ' signals the failure.
            Return False

        Finally
            If cFile IsNot Nothing Then
                cFile.Close()
                cFile = Nothing
            End If
        End Try

    End Function

#End Region

End Class
