' Reads three plain-text settings files for one device into record objects: hybrid properties with
' per-weekday day/night times, RCA properties, and serial channels. The two property readers split
' each line at its first "=" into a lower-cased key and a trimmed value, and keys they do not
' recognise are ignored. The channel reader takes comma-separated rows, one per channel. Each
' reader fills a record first with InitDefaults and then overrides it from the file, so settings
' missing from the file keep their default values. Each reader returns False when its file is
' missing or an exception is caught. ReadVals supplies the MAC number, device type and file
' location, and the channel reader sets its NeedsUpdate flag.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VoipDataAccess.DataItems
Imports System.Collections.Generic
Imports VoipDeviceInfo.DeviceEnums

Partial Class clsFileReader
#Region "read methods"
    ''' <summary>
    ''' Returns the hybrid settings in PropsRec and up to seven day/night time records in TimeRecs,
    ''' keyed by weekday.
    ''' </summary>
    Private Function ReadMultiHybridProps(ByRef ReadVals As clsReadVals, ByRef PropsRec As dbHybridProps, ByRef TimeRecs As Dictionary(Of System.DayOfWeek, dbDayNightTime)) As Boolean
        Dim returnVal As Boolean
        Dim sr As StreamReader = Nothing
        Dim FilePath As String
        Dim sLine As String
        Dim TokeNum As Integer
        Dim KeyPart As String
        Dim ValPart As String
        Dim TimeRec As dbDayNightTime
        Dim DevType As Integer
        Dim DayIndex As DayOfWeek
        Dim DayTimes() As String
        Dim DayTags As Dictionary(Of String, DayOfWeek)

        Try
            returnVal = True
            ' This runs first in the Try, so even a missing file gives the caller a new, empty
            ' dictionary and not the one it passed in.
            TimeRecs = New Dictionary(Of DayOfWeek, dbDayNightTime)
            DevType = ReadVals.DevType

            PropsRec = New dbHybridProps
            ' Defaults depend on the device type and are applied before parsing. PropsRec holds
            ' these defaults even when the file is missing.
            InitDefaults(PropsRec, DevType)
            PropsRec.MacNum = ReadVals.MacNum

            FilePath = DataFiles.GetFileName(VoipFiles.HybridProps)
            FilePath = GetFullPath(ReadVals, FilePath)

            If Not File.Exists(FilePath) Then
                returnVal = False
            Else
                'set up list of day TAG names
                DayTags = New Dictionary(Of String, DayOfWeek)
                ' Keys are lower-cased before lookup, so a line such as "DN_Mon=..." still matches
                ' "dn_mon".
                With DayTags
                    .Add("dn_sun", System.DayOfWeek.Sunday)
                    .Add("dn_mon", System.DayOfWeek.Monday)
                    .Add("dn_tue", System.DayOfWeek.Tuesday)
                    .Add("dn_wed", System.DayOfWeek.Wednesday)
                    .Add("dn_thu", System.DayOfWeek.Thursday)
                    .Add("dn_fri", System.DayOfWeek.Friday)
                    .Add("dn_sat", System.DayOfWeek.Saturday)
                End With

                sr = File.OpenText(FilePath)

                ' Peek returns -1 at end of stream. Blank lines are skipped by the length check
                ' below.
                Do While sr.Peek <> -1
                    KeyPart = ""
                    ValPart = ""
                    sLine = sr.ReadLine
                    If sLine.Length > 0 Then
                        ' InStr is 1-based. TokeNum > 1 skips lines with no "=" and lines that
                        ' start with "=". For example, "NTPHour=5" gives TokeNum 8, key "ntphour"
                        ' and value "5". The key is not trimmed, so "ntphour =5" gives "ntphour ",
                        ' which matches no case.
                        TokeNum = InStr(sLine, "=")
                        If TokeNum > 1 Then
                            KeyPart = LCase(Mid(sLine, 1, TokeNum - 1))
                            ' When "=" is the last character, ValPart stays "". Val("") is 0, so
                            ' numeric settings become 0.
                            If TokeNum < sLine.Length Then
                                ValPart = Trim(Mid(sLine, TokeNum + 1))

                            End If
                            ' Settings are assigned in file order, so when a key repeats, the last
                            ' occurrence wins.
                            Select Case KeyPart
                                Case "accessdialcode" : PropsRec.AccessDialCode = ValPart
                                Case "detectcardfaults" : PropsRec.DetectCardFaults = StringToBool(ValPart)
                                Case "crosspointsreset" : PropsRec.CrossPointsReset = StringToBool(ValPart)
                                Case "confirmationtone" : PropsRec.ConfirmationTone = StringToBool(ValPart)
                                Case "owpreannounce" : PropsRec.OWPreAnnounce = StringToBool(ValPart)
                                Case "switchfailnotify" : PropsRec.SwitchFailNotify = StringToBool(ValPart)
                                ' Val reads only the leading numeric part ("30s" gives 30, "abc"
                                ' gives 0), and CType then rounds the Double to an Integer. A
                                ' value too large for Integer throws and sends control to the
                                ' Catch.
                                Case "ringbacktimeout" : PropsRec.RingbackTimeout = CType(Val(ValPart), Integer)
                                Case "queuetimeout" : PropsRec.QueueTimeout = CType(Val(ValPart), Integer)
                                Case "digitalcorrect" : PropsRec.DigitalCorrect = StringToBool(ValPart)
                                Case "digitalinterval" : PropsRec.DigitalInterval = CType(Val(ValPart), Integer)
                                Case "ntpcorrect" : PropsRec.NTPCorrect = StringToBool(ValPart)
                                Case "ntphour" : PropsRec.NTPHour = CType(Val(ValPart), Integer)
                                Case "ntpminutes" : PropsRec.NTPMinutes = CType(Val(ValPart), Integer)
                                Case "autonumtype" : PropsRec.AutoNumType = CType(Val(ValPart), Integer)
                                Case "firstautocode" : PropsRec.FirstAutoCode = ValPart
                                Case "allowcodeconflicts" : PropsRec.AllowCodeConflicts = StringToBool(ValPart)
                                Case "micvox" : PropsRec.MicVOX = StringToBool(ValPart)
                                ' When ReadVals.UseDefaults is set, this setting keeps its
                                ' InitDefaults value and the file value is ignored.
                                Case "directctrlsense" : If Not ReadVals.UseDefaults Then PropsRec.DirectCtrlSense = CType(Val(ValPart), Integer)
                                Case "silenceperiod" : PropsRec.SilencePeriod = CType(Val(ValPart), Integer)
                                Case "emerglevel" : PropsRec.EmergLevel = CType(Val(ValPart), Integer)
                                Case "signgroup" : PropsRec.SignGroup = ValPart
                                Case "emerg_xfer_page" : PropsRec.EmergXferPage = StringToBool(ValPart)
                                Case "emerg_xfer_group" : PropsRec.EmergXferGroup = ValPart
                                Case "emerg_xfer_timeout" : PropsRec.EmergXferTimeout = CType(Val(ValPart), Integer)
                                Case "emergrelaylevel" : PropsRec.EmergRelayLevel = CType(Val(ValPart), Integer)
                                Case "appserveraddr" : PropsRec.AppServerAddr = ValPart
                                Case "appserverport" : PropsRec.AppServerPort = CType(Val(ValPart), Integer)
                                Case "codectype" : PropsRec.CodecType = CType(Val(ValPart), Integer)
                                Case Else
                                    ' A day key needs a comma-separated value with at least four
                                    ' fields: day hour, day minutes, night hour and night minutes.
                                    ' Any extra fields are ignored. For example,
                                    ' "dn_mon=7,30,18,0" gives Monday 7:30 for day and 18:00 for
                                    ' night.
                                    If DayTags.ContainsKey(KeyPart) Then
                                        If ValPart.Contains(",") Then
                                            DayTimes = Split(ValPart, ",")
                                            If DayTimes.Length >= 4 Then
                                                DayIndex = DayTags.Item(KeyPart)
                                                ' Unlike the scalar settings, the first line for a
                                                ' weekday wins and later lines for the same day are
                                                ' dropped.
                                                If Not TimeRecs.ContainsKey(DayIndex) Then
                                                    TimeRec = New dbDayNightTime
                                                    TimeRec.MacNum = ReadVals.MacNum
                                                    ' Stored as the DayOfWeek number, which runs from
                                                    ' Sunday = 0 to Saturday = 6.
                                                    TimeRec.DayIndex = CType(DayIndex, Integer)
                                                    TimeRec.DayHour = CType(Val(DayTimes(0)), Integer)
                                                    TimeRec.DayMins = CType(Val(DayTimes(1)), Integer)
                                                    TimeRec.NightHour = CType(Val(DayTimes(2)), Integer)
                                                    TimeRec.NightMins = CType(Val(DayTimes(3)), Integer)
                                                    TimeRecs.Add(DayIndex, TimeRec)
                                                End If
                                            End If
                                        End If
                                    End If
                            End Select
                        End If

                    End If
                Loop
            End If
            Return returnVal
        Catch ex As Exception
            ' Any failure is only traced. PropsRec and TimeRecs keep whatever was parsed before
            ' the error.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Same key=value parsing as the hybrid reader. It has no day/night handling, so every
    ''' recognised key maps directly to one field of PropsRec.
    ''' </summary>
    Private Function ReadMultiRCAProps(ByRef ReadVals As clsReadVals, ByRef PropsRec As dbRCAProps) As Boolean
        Dim returnVal As Boolean
        Dim sr As StreamReader = Nothing
        Dim FilePath As String
        Dim sLine As String
        Dim TokeNum As Integer
        Dim KeyPart As String
        Dim ValPart As String

        Try
            returnVal = True

            PropsRec = New dbRCAProps
            ' The defaults here do not depend on the device type. They stay in PropsRec when the
            ' file is missing.
            InitDefaults(PropsRec)
            PropsRec.MacNum = ReadVals.MacNum

            FilePath = DataFiles.GetFileName(VoipFiles.RCAProps)
            FilePath = GetFullPath(ReadVals, FilePath)

            If Not File.Exists(FilePath) Then
                returnVal = False
            Else
                sr = File.OpenText(FilePath)

                Do While sr.Peek <> -1
                    KeyPart = ""
                    ValPart = ""
                    sLine = sr.ReadLine
                    If sLine.Length > 0 Then
                        TokeNum = InStr(sLine, "=")
                        If TokeNum > 1 Then
                            KeyPart = LCase(Mid(sLine, 1, TokeNum - 1))
                            If TokeNum < sLine.Length Then
                                ValPart = Trim(Mid(sLine, TokeNum + 1))
                            End If
                            ' Unrecognised keys fall through without effect, and a repeated key
                            ' overwrites the earlier value.
                            Select Case KeyPart
                                Case "usemainnetmask" : PropsRec.UseMainNetMask = StringToBool(ValPart)
                                Case "usemaingw" : PropsRec.UseMainGateway = StringToBool(ValPart)
                                Case "ctlmcast" : PropsRec.RcaCtlMcast = ValPart
                                Case "ctlport" : PropsRec.RcaCtlPort = CType(Val(ValPart), Integer)
                                Case "scanport" : PropsRec.RcaScanPort = CType(Val(ValPart), Integer)
                                Case "owmcast" : PropsRec.OWMcast = ValPart
                                Case "owport" : PropsRec.OWPort = CType(Val(ValPart), Integer)
                                Case "hfport" : PropsRec.HFPort = CType(Val(ValPart), Integer)
                                Case "preannouncelen" : PropsRec.PreAnnLen = CType(Val(ValPart), Integer)
                                Case "hf_gain_to_spkr" : PropsRec.HFGainToSpkr = CType(Val(ValPart), Integer)
                                Case "hf_gain_from_spkr" : PropsRec.HFGainFromSpkr = CType(Val(ValPart), Integer)
                                Case "hf_gain_privacy" : PropsRec.HFGainPrivacy = CType(Val(ValPart), Integer)
                                Case "hf_gain_preannounce" : PropsRec.HFGainPreAnn = CType(Val(ValPart), Integer)
                                Case "hf_gain_confirmation" : PropsRec.HFGainConf = CType(Val(ValPart), Integer)
                                Case "ow_gain_to_spkr" : PropsRec.OWGainToSpkr = CType(Val(ValPart), Integer)
                                Case "ow_gain_preannounce" : PropsRec.OWGainPreAnn = CType(Val(ValPart), Integer)
                            End Select
                        End If

                    End If
                Loop
            End If
            Return returnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Builds one dbChannel per channel number. Rows are: channel, dial code, description, CID
    ''' name, CID number, supervised, and optionally preannounce and privacy tone. Channels already
    ''' in LoadedNums are not read, and CardList decides whether caller ID is kept for a channel.
    ''' </summary>
    Private Function ReadMultiSerialChannels(ByRef ReadVals As clsReadVals,
                                             ByVal CardList As List(Of Integer),
                                             ByRef LoadedNums As HashSet(Of Integer),
                                             ByRef ChannelRecs As Dictionary(Of Integer, dbChannel)) As Boolean
        Dim returnVal As Boolean
        Dim sr As StreamReader = Nothing
        Dim FilePath As String
        Dim sLine As String
        Dim Parts() As String
        Dim MacNum As String
        Dim DevType As Integer
        Dim ChanRec As dbChannel = Nothing
        Dim HoldDesc As String
        Dim ChanNum As Integer

        Try
            returnVal = True
            ' A new dictionary is created before the file check, so a missing file returns an
            ' empty set of channels.
            ChannelRecs = New Dictionary(Of Integer, dbChannel)
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            FilePath = DataFiles.GetFileName(VoipFiles.SPIChannels)
            FilePath = GetFullPath(ReadVals, FilePath)

            If Not File.Exists(FilePath) Then
                returnVal = False
            Else
                sr = File.OpenText(FilePath)
                Do While sr.Peek <> -1
                    sLine = sr.ReadLine
                    If sLine.Length > 0 Then
                        Parts = Nothing
                        ' Split does no quote handling, so a comma inside a description shifts
                        ' every later field.
                        Parts = Split(sLine, ",")
                        ' Rows with fewer than six fields are skipped silently.
                        If Parts.Length >= 6 Then
                            ' Unlike the Val calls elsewhere, CType on a non-numeric string
                            ' throws. The whole read then returns False, with only the channels
                            ' added so far.
                            ChanNum = CType(Parts(0), Integer)
                            ' The first row for a channel wins. LoadedNums is only checked here
                            ' and never updated.
                            If (Not ChannelRecs.ContainsKey(ChanNum)) AndAlso (Not LoadedNums.Contains(ChanNum)) Then
                                ChanRec = New dbChannel
                                InitDefaults(ChanRec, DevType)
                                ChanRec.MacNum = MacNum
                                ChanRec.Channel = ChanNum
                                ChanRec.DialCode = Trim(Parts(1))
                                HoldDesc = Trim(Parts(2))
                                ' FixChannelDesc may rewrite the description for this device type.
                                ' Any change sets NeedsUpdate, so the caller can tell the data
                                ' differs from the file.
                                ChanRec.Description = VIP102BTool.DEVINFO.FixChannelDesc(HoldDesc, DevType)
                                If StrComp(HoldDesc, ChanRec.Description) <> 0 Then
                                    ReadVals.NeedsUpdate = True
                                End If
                                ChanRec.CIDName = Trim(Parts(3))
                                ChanRec.CIDNumber = Trim(Parts(4))
                                ' A nonzero numeric value means True. "0", a blank field and
                                ' non-numeric text all give False.
                                ChanRec.Supervised = (Val(Parts(5)) <> 0)
                                ' The optional seventh and eighth columns keep their InitDefaults
                                ' values when the row is shorter.
                                If Parts.Length >= 7 Then
                                    ChanRec.PreAnnounce = (Val(Parts(6)) <> 0)
                                End If
                                If Parts.Length >= 8 Then
                                    ChanRec.PrivacyTone = (Val(Parts(7)) <> 0)
                                End If
                                'if channel is station only, then clear cid values
                                If ((ChanRec.CIDName.Length > 0) Or (ChanRec.CIDNumber.Length > 0)) Then
                                    'check that card type is valid
                                    If VIP102BTool.DEVINFO(DevType).CardInfo.HasStation(ChanNum, CardList) Then
                                        ' Caller ID is cleared only for a channel that the card
                                        ' list gives a station but no input. Clearing it marks the
                                        ' data as needing an update.
                                        If Not VIP102BTool.DEVINFO(DevType).CardInfo.HasInput(ChanNum, CardList) Then
                                            ChanRec.CIDName = ""
                                            ChanRec.CIDNumber = ""
                                            ReadVals.NeedsUpdate = True
                                        End If
                                    End If
                                End If
                                ChannelRecs.Add(ChanNum, ChanRec)
                            End If

                        End If
                    End If
                Loop
                ' The stream is closed on the normal path and set to Nothing, so the Finally block
                ' does not close it a second time.
                sr.Close()
                sr = Nothing
            End If

            Return returnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' On an exception, this closes the stream if the loop was interrupted while the file
            ' was still open.
            If sr IsNot Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try

    End Function
#End Region 'read methods

End Class
