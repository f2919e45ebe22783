' Reads a device's multi-channel configuration files into database record objects: a
' comma-separated inputs file becomes input and hunt-group records, one key/value file per channel
' becomes channel records, and the scheduler and Dev848 files each become a single channel-0
' record. Each reader takes a clsReadVals carrying the device's MAC, type, version and feature
' set. Each reader replaces its ByRef output collections with new ones and returns False when a
' file is missing or unreadable or when an exception is caught and traced. Capabilities looked up
' through DEVINFO decide which fields are parsed, which defaults apply, and when a missing or
' corrected value sets ReadVals.NeedsUpdate. All four readers share that flag, and the code here
' only ever sets it to True, never clears it.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports eFileID = VoipDeviceInfo.DeviceEnums.VoipFiles

Partial Friend Class clsFileReader

#Region "Private Functions"
    ''' <summary>
    ''' Parses the inputs file into one dbInput per input number and, on hunt-capable devices, a
    ''' list of day and night hunt-group dial codes per input. Each non-empty line needs at least
    ''' eight comma-separated fields: number, auto-link, channel, supervised, function and access
    ''' level. Lines of nine or more fields then hold a night access level and bracketed day and
    ''' night lists; the eight-field layout holds two bare dial codes instead. Numbers already in
    ''' LoadedNums, or seen earlier in the file, are skipped, so the first line for a number wins.
    ''' </summary>
    Private Function ReadMultiSerialInputs(ByRef ReadVals As clsReadVals,
                                           ByRef LoadedNums As HashSet(Of Integer),
                                           ByRef InputRecs As Dictionary(Of Integer, VoipDataAccess.DataItems.dbInput),
                                           ByRef HuntRecs As Dictionary(Of Integer, List(Of VoipDataAccess.DataItems.dbHuntGroup))) As Boolean
        Dim rFile As StreamReader = Nothing
        Dim J As Integer, k As Integer, TempVal As String, FileName As String
        Dim MacNum As String, DevType As Integer, VersObj As System.Version
        ' FileOK starts True and is cleared only when the inputs file does not exist; other
        ' failures return False through the Catch.
        Dim FileOK As Boolean = True, S As String
        Dim NumVal As Integer, NewInput As VoipDataAccess.DataItems.dbInput, Vals() As String, NextInputs() As String
        Dim HuntVal As Integer, HuntMode As DeviceEnums.DayNightModes, NewHunt As VoipDataAccess.DataItems.dbHuntGroup
        Dim ThisHuntList As List(Of VoipDataAccess.DataItems.dbHuntGroup)
        Dim AccessVal As Integer
        Dim SupportsHunt As Boolean
        Dim SupportsAutoLink As Boolean
        Dim DefInpFunc As Integer
        Dim gotDay As Boolean, gotNight As Boolean, gotAccessNight As Boolean

        Try
            ' The outputs are replaced rather than appended to, so any dictionaries the caller
            ' passed in are discarded even when the file turns out to be missing.
            InputRecs = New Dictionary(Of Integer, VoipDataAccess.DataItems.dbInput)
            HuntRecs = New Dictionary(Of Integer, List(Of VoipDataAccess.DataItems.dbHuntGroup))
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj

            ' Hunt support gates all hunt-group parsing. DefInpFunc seeds the input defaults and
            ' is used to restore auto-link. SupportsAutoLink depends on the firmware version in
            ' VersObj as well as on the device type.
            SupportsHunt = DEVINFO(DevType).UseHuntGroups
            DefInpFunc = DEVINFO(DevType).InputFuncDefault
            SupportsAutoLink = DEVINFO(DevType).CanDetachInputs.HasFeature(VersObj)

            FileName = DataFiles.GetFileName(eFileID.SPIInputs)
            FileName = GetFullPath(ReadVals, FileName)
            ' A missing inputs file is reported as failure but leaves both outputs as empty
            ' collections rather than throwing.
            If Not File.Exists(FileName) Then
                FileOK = False
            Else
                rFile = File.OpenText(FileName)
                ' HuntSet is cleared before each hunt list is parsed. Duplicate dial codes are
                ' therefore dropped within one mode's list, while the same code may still appear
                ' in both the day and the night list.
                Dim HuntSet As New HashSet(Of String)
                ' The per-line flags are reset here, so a bracketed list or night access level on
                ' one line never blocks the legacy parsing of a later line.
                Do While rFile.Peek <> -1
                    gotDay = False
                    gotNight = False
                    gotAccessNight = False
                    S = rFile.ReadLine()
                    If S.Length > 0 Then
                        NextInputs = Nothing
                        ' The runtime Split keeps empty fields, so "3,,," yields four elements.
                        ' Lines shorter than eight fields are ignored without any error or update
                        ' flag.
                        NextInputs = Split(S, ",")
                        If NextInputs.Length >= 8 Then
                            ' The first field is converted implicitly to Integer. A non-numeric
                            ' value throws, and the Catch then makes the whole read return False,
                            ' leaving whatever records were already collected.
                            NumVal = NextInputs(0)
                            If Not InputRecs.ContainsKey(NumVal) AndAlso
                                            Not LoadedNums.Contains(NumVal) Then
                                NewInput = New VoipDataAccess.DataItems.dbInput
                                ' Defaults are applied first, so any property not taken from the
                                ' line keeps the device type's initial value.
                                InitDefaults(NewInput, DefInpFunc)
                                NewInput.MacNum = MacNum
                                NewInput.InputNum = NumVal
                                NewInput.AutoLink = StringToBool(NextInputs(1))
                                NewInput.Channel = Val(NextInputs(2))
                                NewInput.Supervised = StringToBool(NextInputs(3))
                                NewInput.InputFunction = Val(NextInputs(4))
                                NewInput.AccessLevel = Val(NextInputs(5))
                                ' The night access level in field 6 is taken only from lines of
                                ' nine or more fields. In the eight-field layout, field 6 holds a
                                ' dial code and is left for the legacy branch below.
                                If NextInputs.Length > 8 Then TempVal = Trim(NextInputs(6)) Else TempVal = ""
                                If Not String.IsNullOrWhiteSpace(TempVal) AndAlso AllDigits(TempVal) Then
                                    AccessVal = Val(TempVal)
                                    ' Only a digit-only value that is a defined AccessLevels
                                    ' member counts. Anything else falls back to the day access
                                    ' level, so a line with access level "2" in field 5 and "x" in
                                    ' field 6 gets AccessNight 2.
                                    If [Enum].IsDefined(GetType(AccessLevels), AccessVal) Then
                                        gotAccessNight = True
                                        NewInput.AccessNight = AccessVal
                                    End If
                                End If
                                If Not gotAccessNight Then
                                    NewInput.AccessNight = NewInput.AccessLevel
                                End If
                                ThisHuntList = New List(Of VoipDataAccess.DataItems.dbHuntGroup)
                                ' J = 1 reads field 7 as the day list and J = 2 reads field 8 as
                                ' the night list; the length test skips the night list on
                                ' eight-field lines. A field "[101; 102;101]" gives day dial codes
                                ' 101 and 102 with HuntOrder 0 and 1, and the repeated 101 is
                                ' dropped.
                                For J = 1 To 2
                                    If NextInputs.Length > J + 6 Then
                                        TempVal = Trim(NextInputs(J + 6))
                                        ' Only a field wrapped in square brackets marks the day or
                                        ' night list as present, even when the list inside is
                                        ' empty such as "[]". An unbracketed field leaves gotDay
                                        ' or gotNight False and keeps the legacy branch possible.
                                        If TempVal.StartsWith("[") And TempVal.EndsWith("]") Then
                                            TempVal = TempVal.Replace("[", "")
                                            TempVal = TempVal.Replace("]", "")
                                            Vals = Split(TempVal, ";")
                                            If J = 1 Then
                                                gotDay = True
                                                HuntMode = DeviceEnums.DayNightModes.DayMode
                                            Else
                                                gotNight = True
                                                HuntMode = DeviceEnums.DayNightModes.NightMode
                                            End If
                                            ' HuntVal counts only accepted codes, so blank,
                                            ' non-digit or duplicate entries leave no gaps in
                                            ' HuntOrder.
                                            If SupportsHunt And Vals.Length > 0 Then
                                                HuntVal = 0
                                                HuntSet.Clear()
                                                For k = 0 To Vals.Length - 1
                                                    ' S is reused here for each list entry; the line
                                                    ' text it held is no longer needed at this point.
                                                    S = Trim(Vals(k))
                                                    If Not String.IsNullOrWhiteSpace(S) AndAlso
                                                        AllDigits(S) AndAlso Not HuntSet.Contains(S) Then
                                                        NewHunt = New VoipDataAccess.DataItems.dbHuntGroup
                                                        NewHunt.MacNum = MacNum
                                                        NewHunt.ItemIndex = NumVal
                                                        NewHunt.ItemMode = HuntMode
                                                        NewHunt.DialCode = S
                                                        NewHunt.HuntOrder = HuntVal
                                                        ThisHuntList.Add(NewHunt)
                                                        HuntSet.Add(S)
                                                        HuntVal += 1
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                                '03/05/2015 Support older versions that only had "mode" but not day/night distinction.
                                If SupportsHunt And ThisHuntList.Count = 0 AndAlso
                                    NextInputs.Length = 8 AndAlso Not gotAccessNight And Not gotDay And Not gotNight Then
                                    ' In the eight-field layout, fields 6 and 7 are bare dial
                                    ' codes. Each accepted code is stored twice, as a day entry
                                    ' and a night entry sharing one HuntOrder. For
                                    ' "4,0,1,0,2,3,201,202", input 4 gets day and night entries
                                    ' for 201 at order 0 and for 202 at order 1.
                                    HuntVal = 0 : HuntSet.Clear()
                                    For J = 1 To 2
                                        S = Trim(NextInputs(J + 5))
                                        If Not String.IsNullOrWhiteSpace(S) Then
                                            ' A non-digit value in either field discards the whole
                                            ' list, including a code already taken from field 6,
                                            ' so the input ends up with no hunt records.
                                            If Not AllDigits(S) Then
                                                '03/05/2015 value invalid on older firmware
                                                ThisHuntList.Clear()
                                                Exit For
                                            End If
                                            If Not HuntSet.Contains(S) Then
                                                NewHunt = New VoipDataAccess.DataItems.dbHuntGroup
                                                NewHunt.MacNum = MacNum
                                                NewHunt.ItemIndex = NumVal
                                                NewHunt.ItemMode = DeviceEnums.DayNightModes.DayMode
                                                NewHunt.DialCode = S
                                                NewHunt.HuntOrder = HuntVal
                                                ThisHuntList.Add(NewHunt)
                                                ' The night entry is a Clone of the day entry with
                                                ' only ItemMode reassigned afterwards.
                                                NewHunt = NewHunt.Clone
                                                NewHunt.ItemMode = DeviceEnums.DayNightModes.NightMode
                                                ThisHuntList.Add(NewHunt)
                                                HuntSet.Add(S)
                                                HuntVal += 1
                                            End If
                                        End If
                                    Next
                                End If
                                ' Inputs with no accepted dial codes get no HuntRecs key at all,
                                ' so callers must test for the key rather than expect an empty
                                ' list.
                                If SupportsHunt AndAlso ThisHuntList.Count > 0 Then
                                    HuntRecs.Add(NumVal, ThisHuntList)
                                End If
                                ' Where the firmware can detach inputs, a stored AutoLink flag
                                ' that IsAutoLinked does not confirm is cleared. Otherwise
                                ' RestoreAutoLink is applied against DefInpFunc. Either
                                ' correction, when it happens, sets NeedsUpdate.
                                If SupportsAutoLink Then
                                    If NewInput.AutoLink AndAlso Not NewInput.IsAutoLinked Then
                                        NewInput.AutoLink = False
                                        ReadVals.NeedsUpdate = True
                                    End If
                                Else
                                    If NewInput.RestoreAutoLink(DefInpFunc) Then
                                        '03/21/2014 Arguably, it might make more sense to set
                                        '               the modified flag even when the input number
                                        '               is already the default and no changes are
                                        '               needed, so that if the file is then saved,
                                        '               it will not disable auto-link on firmware
                                        '               that doesn't support and therefore ignores
                                        '               that field.
                                        ReadVals.NeedsUpdate = True
                                    End If
                                End If
                                ' This Add cannot collide, because the key was tested for both
                                ' InputRecs and LoadedNums at the top of the block.
                                InputRecs.Add(NumVal, NewInput)
                            End If
                        End If
                    End If
                Loop
                ' Clearing rFile here stops the Finally block from closing the reader a second
                ' time.
                rFile.Close() : rFile = Nothing
            End If
            Return FileOK
        Catch ex As Exception
            ' Any exception, such as an invalid numeric field or an I/O error, is traced and
            ' turned into False. InputRecs and HuntRecs keep whatever was added before the
            ' failure.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' The reader is closed on every exit path, including after an exception part-way
            ' through the loop.
            If Not rFile Is Nothing Then rFile.Close() : rFile = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one dbChannel for each entry of ChannelNums from that channel's key/value file. When
    ''' a file is missing, ReadVals.UseDefaults substitutes channel 1's file; without it the result
    ''' becomes False, but the loop still goes on with the remaining channels. An empty ChannelNums
    ''' returns True with an empty list and skips the box lookup.
    ''' </summary>
    Private Function ReadMultiStndChannels(ByRef ReadVals As clsReadVals,
                                           ByRef ChannelRecs As List(Of VoipDataAccess.DataItems.dbChannel),
                                           ChannelNums As List(Of Integer)) As Boolean
        Dim J As Integer, FileData As String = "", FileName As String, TempVal As String
        Dim MacNum As String, DevType As Integer, VersObj As Version
        Dim FileOK As Boolean = True
        Dim ChannelNum As Integer, ChannelCount As Integer, NewChannel As VoipDataAccess.DataItems.dbChannel
        Dim FeatSet As FeatureSet, FoundField As Boolean, CalcDefault As Boolean
        Dim BoxRec As VoipDataAccess.DataItems.dbBox = Nothing
        Dim needPTD As Boolean

        Try
            ChannelRecs = New List(Of VoipDataAccess.DataItems.dbChannel)
            MacNum = ReadVals.MacNum : DevType = ReadVals.DevType : VersObj = ReadVals.VersObj : FeatSet = ReadVals.FeatSet
            ChannelCount = ChannelNums.Count
            ' needPTD is the device type's default privacy tone. It serves both as the fallback
            ' for a missing value and as the value forced on devices without per-channel control.
            needPTD = DEVINFO(DevType).DefaultPrivacyTone
            If ChannelCount > 0 Then
                ' BoxRec is used only by the autodestination check below. A failed lookup leaves
                ' it Nothing, which switches that check off for every channel.
                If Not dbAccess.Boxes_GetItem(BoxRec, MacNum) Then
                    BoxRec = Nothing
                End If
                For J = 0 To ChannelCount - 1
                    ' CalcDefault is reset for each channel, so only a channel whose own file is
                    ' missing is treated as built from the template.
                    FileData = "" : CalcDefault = False
                    ChannelNum = ChannelNums(J)
                    FileName = DataFiles.GetFileName(eFileID.Channel)
                    ' Files are numbered from one: ChannelNum 0 uses the name formatted with 1,
                    ' and ChannelNum 3 uses it formatted with 4.
                    FileName = GetFullPath(ReadVals, String.Format(FileName, ChannelNum + 1))
                    If Not File.Exists(FileName) Then
                        ' With UseDefaults, channel 1's file is read in place of the missing one,
                        ' and CalcDefault marks that its dial code must be adjusted for this
                        ' channel.
                        If ReadVals.UseDefaults Then
                            CalcDefault = True
                            FileName = DataFiles.GetFileName(eFileID.Channel)
                            FileName = GetFullPath(ReadVals, String.Format(FileName, 1))
                        Else
                            FileOK = False
                        End If
                    End If
                    ' The read is still attempted when the file was found missing and UseDefaults
                    ' is off. If the read fails, no record is made for this channel and the loop
                    ' moves on.
                    If Not ReadCompleteFile(FileName, FileData) Then
                        FileOK = False
                    Else
                        NewChannel = New VoipDataAccess.DataItems.dbChannel
                        InitDefaults(NewChannel, DevType)
                        NewChannel.MacNum = MacNum : NewChannel.Channel = ChannelNum
                        ' In MissingOnly or SynchData mode, the dial code is left blank instead of
                        ' being taken from the file or the template.
                        If ReadVals.MissingOnly Or ReadVals.SynchData Then
                            NewChannel.DialCode = ""
                        Else
                            NewChannel.DialCode = GetItemValue(FileData, "dialcode")
                            ' Only template-derived dial codes pass through AdjustDefaultValue,
                            ' which is given this ChannelNum and the template's channel number 1.
                            If CalcDefault Then NewChannel.DialCode = AdjustDefaultValue(NewChannel.DialCode, ChannelNum, 1)
                        End If
                        NewChannel.AutoDestination = GetItemValue(FileData, "autodestination")
                        ' The literal destination 987 is cleared only when the box record was
                        ' found, has never been updated, and the channel still has its default
                        ' dial code. In every other case the value read is kept.
                        If NewChannel.AutoDestination = "987" AndAlso
                                Not BoxRec Is Nothing AndAlso
                                Not BoxRec.WasEverUpdated AndAlso
                                NewChannel.HasDefaultDialCode Then
                            NewChannel.AutoDestination = ""
                        End If
                        ' Only CIDName passes through FixStringForTool; the other string fields
                        ' are stored exactly as read.
                        NewChannel.CIDName = FixStringForTool(GetItemValue(FileData, "cidname"))
                        NewChannel.CIDNumber = GetItemValue(FileData, "cidnumber")
                        ' Val returns 0 for a missing or non-numeric value, so absent numeric keys
                        ' such as codectype, numrings or the volumes become 0 instead of failing.
                        NewChannel.CodecType = Val(GetItemValue(FileData, "codectype"))
                        NewChannel.FwdBusy = GetItemValue(FileData, "fwdbusy")
                        NewChannel.FwdNoAnswer = GetItemValue(FileData, "fwdnoanswer")
                        NewChannel.NumRings = Val(GetItemValue(FileData, "numrings"))
                        ' VOX is on for any nonzero number, so "1" and "2" both enable it, while a
                        ' missing key turns it off.
                        NewChannel.VOX = (Val(GetItemValue(FileData, "vox")) <> 0)
                        NewChannel.RecVol = Val(GetItemValue(FileData, "recvol"))
                        NewChannel.XmtVol = Val(GetItemValue(FileData, "xmtvol"))
                        ' PageVol falls back to XmtVol when the key is missing or blank. For
                        ' example, xmtvol 6 with no pagevol gives PageVol 6.
                        TempVal = GetItemValue(FileData, "pagevol", FoundField)
                        If FoundField And Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.PageVol = Val(TempVal)
                        Else
                            NewChannel.PageVol = NewChannel.XmtVol
                        End If
                        ' The external volumes use 0 when blank or missing, and this never raises
                        ' NeedsUpdate.
                        TempVal = GetItemValue(FileData, "extrecvol")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.ExtRecVol = Val(TempVal)
                        Else
                            NewChannel.ExtRecVol = 0
                        End If
                        TempVal = GetItemValue(FileData, "extxmtvol")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.ExtXmtVol = Val(TempVal)
                        Else
                            NewChannel.ExtXmtVol = 0
                        End If
                        ' A missing privacy tone takes needPTD and flags an update, except when
                        ' the device has no per-channel setting and its default is on. A stored
                        ' value that differs from the default on a device without per-channel
                        ' control is forced back to the default, and an update is flagged unless
                        ' it is a sample device.
                        TempVal = GetItemValue(FileData, "privacytone")
                        If String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.PrivacyTone = needPTD
                            If DEVINFO(DevType).HasChannelPrivacyTone Then
                                ReadVals.NeedsUpdate = True
                            ElseIf Not needPTD Then
                                ReadVals.NeedsUpdate = True
                            End If
                        Else
                            NewChannel.PrivacyTone = (Val(TempVal) <> 0)
                            If NewChannel.PrivacyTone <> needPTD AndAlso
                                    Not DEVINFO(DevType).HasChannelPrivacyTone Then
                                NewChannel.PrivacyTone = needPTD
                                If Not DeviceInfo.IsSampleDevice(MacNum) Then
                                    ReadVals.NeedsUpdate = True
                                End If
                            End If
                        End If
                        ' FixChannelDesc normalises the description for the device type. An update
                        ' is flagged when the key is entirely absent, or whenever the normalised
                        ' text differs from what was read.
                        TempVal = GetItemValue(FileData, "description", FoundField)
                        NewChannel.Description = DEVINFO.FixChannelDesc(TempVal, DevType)
                        If Len(TempVal) = 0 And Not FoundField Then
                            ReadVals.NeedsUpdate = True
                        ElseIf StrComp(TempVal, NewChannel.Description) <> 0 Then
                            ReadVals.NeedsUpdate = True
                        End If
                        ' In the fields from here to autoanswer and disablespeaker, a present
                        ' value is parsed and a missing one takes a fixed default. The defaults
                        ' are PreAnnounce True, DNDOverride 40, RingbackTone True, IncompleteMsg
                        ' False, AuxInput False, AutoAnswer False and DisableSpeaker False. The
                        ' raising of NeedsUpdate in each case depends on that field's own feature
                        ' test.
                        TempVal = GetItemValue(FileData, "preannounce")
                        If Len(TempVal) > 0 Then
                            NewChannel.PreAnnounce = (Val(TempVal) <> 0)
                        Else
                            NewChannel.PreAnnounce = True
                            If DEVINFO(DevType).ChannelPreAnnounce.HasFeature(VersObj) Then
                                '08/22/2019 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        TempVal = GetItemValue(FileData, "dndoverridepriority")
                        If Len(TempVal) > 0 Then
                            NewChannel.DNDOverride = Val(TempVal)
                        Else
                            NewChannel.DNDOverride = 40
                            If DEVINFO(DevType).HasChannelDNDOverride Then
                                '08/22/2019 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        ' Here FoundField separates an empty value from an absent key: an empty
                        ' value is accepted without flagging. The feature test for this field also
                        ' takes FeatSet, not just the version.
                        TempVal = GetItemValue(FileData, "secautodest", FoundField)
                        NewChannel.SecAutoDestination = TempVal
                        If Len(TempVal) = 0 And Not FoundField Then
                            If DEVINFO(DevType).ChannelSecAutoDest.HasFeature(FeatSet, VersObj) Then
                                '08/22/2019 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        TempVal = GetItemValue(FileData, "ringbacktone")
                        If Len(TempVal) > 0 Then
                            NewChannel.RingbackTone = (Val(TempVal) <> 0)
                        Else
                            NewChannel.RingbackTone = True
                            If DEVINFO(DevType).ChannelRingbackTone.HasFeature(VersObj) Then
                                '05/29/2014 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        TempVal = GetItemValue(FileData, "incompletemsg")
                        If Len(TempVal) > 0 Then
                            NewChannel.IncompleteMsg = (Val(TempVal) <> 0)
                        Else
                            NewChannel.IncompleteMsg = False
                            If DEVINFO(DevType).ChannelIncompleteMsg.HasFeature(VersObj) Then
                                '05/29/2014 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        TempVal = GetItemValue(FileData, "auxinput")
                        If Len(TempVal) > 0 Then
                            NewChannel.AuxInput = (Val(TempVal) <> 0)
                        Else
                            NewChannel.AuxInput = False
                            If DEVINFO(DevType).ChannelAuxInput.HasFeature(VersObj) Then
                                '05/29/2014 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        ' Missing timeouts take the device type's DefaultIdleTimeout and
                        ' DefaultCallTimer, and both are gated on the same ChannelTimers feature.
                        TempVal = GetItemValue(FileData, "inactivitytimeout")
                        If Len(TempVal) > 0 Then
                            NewChannel.IdleTimeout = Val(TempVal)
                        Else
                            NewChannel.IdleTimeout = DEVINFO(DevType).DefaultIdleTimeout
                            If DEVINFO(DevType).ChannelTimers.HasFeature(VersObj) Then
                                '01/03/2020 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        TempVal = GetItemValue(FileData, "connectiontimeout")
                        If Len(TempVal) > 0 Then
                            NewChannel.CallTimer = Val(TempVal)
                        Else
                            NewChannel.CallTimer = DEVINFO(DevType).DefaultCallTimer
                            If DEVINFO(DevType).ChannelTimers.HasFeature(VersObj) Then
                                '01/03/2020 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        ' The one-way flag follows the device's mode. Dual devices read "oneway"
                        ' only when the version allows toggling, fixed one-way devices are always
                        ' True, and every other mode is False whatever the file says.
                        Select Case DEVINFO(DevType).OneWayMode
                            Case OneWayModes.Dual
                                If DEVINFO(DevType).AllowOneWayToggle(VersObj) Then
                                    TempVal = GetItemValue(FileData, "oneway")
                                    NewChannel.OneWayFlag = StringToBool(TempVal)
                                Else
                                    NewChannel.OneWayFlag = False
                                End If
                            Case OneWayModes.FixedOW
                                NewChannel.OneWayFlag = True
                            Case Else
                                NewChannel.OneWayFlag = False
                        End Select
                        ' Fields handled this way are assigned only when the file has a nonblank
                        ' value, so a blank or missing key keeps the value set by InitDefaults.
                        TempVal = GetItemValue(FileData, "callautodtmf")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.AutoDTMF = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "autoanswer")
                        If Len(TempVal) > 0 Then
                            NewChannel.AutoAnswer = (Val(TempVal) <> 0)
                        Else
                            NewChannel.AutoAnswer = False
                            If DEVINFO(DevType).ChannelAutoAnswer.HasFeature(VersObj) Then
                                '09/07/2015 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        TempVal = GetItemValue(FileData, "disablespeaker")
                        If Len(TempVal) > 0 Then
                            NewChannel.DisableSpeaker = StringToBool(TempVal)
                        Else
                            NewChannel.DisableSpeaker = False
                            If DEVINFO(DevType).ChannelDisableSpeaker.HasFeature(VersObj) Then
                                '09/07/2015 only report update if we will save
                                '             the field that is missing
                                ReadVals.NeedsUpdate = True
                            End If
                        End If
                        ' pphalfduplex has no feature gate, so a missing key defaults to False
                        ' without flagging an update.
                        TempVal = GetItemValue(FileData, "pphalfduplex")
                        If Len(TempVal) > 0 Then
                            NewChannel.HalfDuplex = StringToBool(TempVal)
                        Else
                            NewChannel.HalfDuplex = False
                        End If
                        ' The record joins ChannelRecs here, before the supervision and later
                        ' fields below are set on NewChannel.
                        ChannelRecs.Add(NewChannel)
                        ' None of the fields from here to the end sets NeedsUpdate. Each either
                        ' takes a fixed default (Supervised False, NoFwdTimeout 5, ring tone and
                        ' volume offsets 0) or keeps its InitDefaults value.
                        TempVal = GetItemValue(FileData, "supervision")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.Supervised = StringToBool(TempVal)
                        Else
                            NewChannel.Supervised = False
                        End If
                        TempVal = GetItemValue(FileData, "suplogmsg")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.SupLogMsg = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "suprptinterval")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.SupRptInterval = Val(TempVal)
                        End If
                        TempVal = GetItemValue(FileData, "supextdialcode")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.SupExtDialCode = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "suptesttime")
                        ' Digit-only fields such as suptesttime, extstatusbankid and
                        ' audiostatusport are stored as strings. Any value containing a non-digit
                        ' is ignored, leaving the default.
                        If Not String.IsNullOrWhiteSpace(TempVal) AndAlso IsDigitString(TempVal) Then
                            NewChannel.SupTestTime = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "analogfailover")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.AnalogFailover = StringToBool(TempVal)
                        Else
                            NewChannel.AnalogFailover = False
                        End If
                        TempVal = GetItemValue(FileData, "timeout_no_fwd")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.NoFwdTimeout = Val(TempVal)
                        Else
                            NewChannel.NoFwdTimeout = 5
                        End If
                        TempVal = GetItemValue(FileData, "lineout")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.LineOutFlag = StringToBool(TempVal)
                        Else
                            NewChannel.LineOutFlag = False
                        End If
                        TempVal = GetItemValue(FileData, "ringtone")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.RingToneValue = Val(TempVal)
                        Else
                            NewChannel.RingToneValue = 0
                        End If
                        TempVal = GetItemValue(FileData, "dtmftone")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.DTMFTone = StringToBool(TempVal)
                        Else
                            NewChannel.DTMFTone = False
                        End If
                        TempVal = GetItemValue(FileData, "extstatusenabled")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.ExtStatusEnabled = StringToBool(TempVal)
                        End If
                        TempVal = GetItemValue(FileData, "extstatusbankid")
                        If Not String.IsNullOrWhiteSpace(TempVal) AndAlso IsDigitString(TempVal) Then
                            NewChannel.ExtStatusBankID = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "stealthenable")
                        If String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.StealthEnable = False
                        Else
                            NewChannel.StealthEnable = StringToBool(TempVal)
                        End If
                        ' A blank stealthpassword is stored as String.Empty rather than left at
                        ' its InitDefaults value.
                        TempVal = GetItemValue(FileData, "stealthpassword")
                        If String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.StealthPassword = String.Empty
                        Else
                            NewChannel.StealthPassword = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "ringvolumeoffset")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.RingToneVolume = Val(TempVal)
                        Else
                            NewChannel.RingToneVolume = 0
                        End If
                        TempVal = GetItemValue(FileData, "ringbackvolumeoffset")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.RingbackVolume = Val(TempVal)
                        Else
                            NewChannel.RingbackVolume = 0
                        End If
                        TempVal = GetItemValue(FileData, "privacyvolumeoffset")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.PrivacyVolume = Val(TempVal)
                        Else
                            NewChannel.PrivacyVolume = 0
                        End If
                        TempVal = GetItemValue(FileData, "preannvolumeoffset")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.PreAnnVolume = Val(TempVal)
                        Else
                            NewChannel.PreAnnVolume = 0
                        End If
                        TempVal = GetItemValue(FileData, "audiostatusenabled")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.AudioStatusEnabled = StringToBool(TempVal)
                        End If
                        TempVal = GetItemValue(FileData, "audiostatusaddress")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.AudioStatusAddress = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "audiostatusport")
                        If Not String.IsNullOrWhiteSpace(TempVal) AndAlso IsDigitString(TempVal) Then
                            NewChannel.AudioStatusPort = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "audiostatusextid")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.AudioStatusExtID = TempVal
                        End If
                        TempVal = GetItemValue(FileData, "disablecallq")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.DisableCallQueue = StringToBool(TempVal)
                        Else
                            NewChannel.DisableCallQueue = False
                        End If
                        TempVal = GetItemValue(FileData, "secondaryspeaker")
                        If Not String.IsNullOrWhiteSpace(TempVal) Then
                            NewChannel.SecondarySpeaker = StringToBool(TempVal)
                        Else
                            NewChannel.SecondarySpeaker = False
                        End If
                    End If
                Next
            End If
            ' FileOK stays True only if each requested channel's file, or the channel 1 template
            ' standing in for it, was found and read.
            Return FileOK
        Catch ex As Exception
            ' An exception leaves ChannelRecs holding the channels added before it and returns
            ' False for the whole read.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the scheduler info file into a single channel-0 record holding only a dial code and a
    ''' description. Unlike the other two channel readers, an absent description key is not flagged;
    ''' only a description that FixChannelDesc changes sets NeedsUpdate.
    ''' </summary>
    Private Function ReadMultiSchedChannels(ByRef ReadVals As clsReadVals,
                                            ByRef ChannelRecs As List(Of VoipDataAccess.DataItems.dbChannel)) As Boolean
        Dim FileData As String = "", FileName As String, TempVal As String
        Dim DevType As Integer, FileOK As Boolean = True

        Try
            ChannelRecs = New List(Of VoipDataAccess.DataItems.dbChannel)
            DevType = ReadVals.DevType
            FileName = DataFiles.GetFileName(eFileID.SchedInfo)
            FileName = GetFullPath(ReadVals, FileName)
            If Not ReadCompleteFile(FileName, FileData) Then
                FileOK = False
            Else
                ' A failed read never reaches this branch, so ChannelRecs stays a new empty list
                ' and the method returns False.
                Dim NewChannel As New VoipDataAccess.DataItems.dbChannel
                InitDefaults(NewChannel, DevType)
                NewChannel.MacNum = ReadVals.MacNum : NewChannel.Channel = 0
                ' As in the standard reader, MissingOnly or SynchData leaves the dial code blank.
                If ReadVals.MissingOnly Or ReadVals.SynchData Then
                    NewChannel.DialCode = ""
                Else
                    NewChannel.DialCode = GetItemValue(FileData, "dialcode")
                End If
                TempVal = GetItemValue(FileData, "description")
                NewChannel.Description = DEVINFO.FixChannelDesc(TempVal, DevType)
                If StrComp(TempVal, NewChannel.Description) <> 0 Then
                    ReadVals.NeedsUpdate = True
                End If
                ChannelRecs.Add(NewChannel)
            End If
            Return FileOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the same single channel-0 record from the Dev848 file, whose keys are localDialCode
    ''' and localDescription. Here a missing description key also flags an update, as in the
    ''' standard channel reader.
    ''' </summary>
    Private Function ReadMulti848Channels(ByRef ReadVals As clsReadVals,
                                          ByRef ChannelRecs As List(Of VoipDataAccess.DataItems.dbChannel)) As Boolean
        Dim FileData As String = "", FileName As String, TempVal As String
        Dim DevType As Integer, FileOK As Boolean = True, FoundField As Boolean

        Try
            ChannelRecs = New List(Of VoipDataAccess.DataItems.dbChannel)
            DevType = ReadVals.DevType
            FileName = DataFiles.GetFileName(eFileID.Dev848)
            FileName = GetFullPath(ReadVals, FileName)
            If Not ReadCompleteFile(FileName, FileData) Then
                FileOK = False
            Else
                Dim NewChannel As New VoipDataAccess.DataItems.dbChannel
                InitDefaults(NewChannel, DevType)
                ' The channel number is fixed at 0, because this file describes one channel only.
                NewChannel.MacNum = ReadVals.MacNum : NewChannel.Channel = 0
                If ReadVals.MissingOnly Or ReadVals.SynchData Then
                    NewChannel.DialCode = ""
                Else
                    NewChannel.DialCode = GetItemValue(FileData, "localDialCode")
                End If
                TempVal = GetItemValue(FileData, "localDescription", FoundField)
                NewChannel.Description = DEVINFO.FixChannelDesc(TempVal, DevType)
                ' FoundField separates an absent key from an empty value: only the absent key, or
                ' a description changed by FixChannelDesc, sets NeedsUpdate.
                If Len(TempVal) = 0 And Not FoundField Then
                    ReadVals.NeedsUpdate = True
                ElseIf StrComp(TempVal, NewChannel.Description) <> 0 Then
                    ReadVals.NeedsUpdate = True
                End If
                ChannelRecs.Add(NewChannel)
            End If
            Return FileOK
        Catch ex As Exception
            ' The record is added last, so an exception before the Add leaves ChannelRecs empty
            ' and returns False.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
#End Region

End Class
