' Reads several per-device text configuration files into data-access records that the caller gets
' back through ByRef parameters. Each reader builds fresh output records first, then finds its
' file through DataFiles.GetFileName and GetFullPath using the ReadVals context, and reads the
' file only if it exists. Reading goes line by line: most lines are split at the first equals
' sign, with the key lowercased and the value trimmed, and the key picks the field to set. The VM
' info reader groups lines under bracketed section headers, and the intercom reader splits each
' line on commas. Any exception is written to Trace and turns the return value to False, and the
' reader is closed in Finally or by Using.
Option Explicit On
Option Strict On

Imports System.IO
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VIP102BTool.clsVoipConstants

Partial Friend Class clsFileReader

#Region "Private Classes"
    ''' <summary>
    ''' Holds an address with a plain port and a TLS port, which start as an empty string and zeros.
    ''' </summary>
    Private Class SERVER_VALS

        Public ServerAddress As String = String.Empty
        Public ServerPort As Integer = 0
        Public ServerPortTLS As Integer = 0

    End Class
    Partial Private Class clsReadVals

    End Class
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Fills Rec, starting from the InitDefaults values for ReadVals.FeatSet, and collects endpoint
    ''' entries into ItemRecs. Returns True unless an exception occurs, so a missing file still
    ''' gives True with default properties and an empty list.
    ''' </summary>
    Private Function ReadMultiDevSuper(ByRef ReadVals As clsReadVals, ByRef Rec As VoipDataAccess.DataItems.dbDevSuperProps,
                                       ByRef ItemRecs As List(Of VoipDataAccess.DataItems.dbDevSuperItem)) As Boolean
        Dim Success As Boolean
        Dim MacNum As String
        Dim NumEP As Integer
        Dim FileStr As StreamReader = Nothing
        Dim TempStr As String
        Dim KeyName As String
        Dim TagName As String
        Dim TagVal As String
        Dim Idx1 As Integer
        Dim KeyVal As String
        Dim Temp As Integer
        ' When set, every endpoint line is skipped and only the scalar properties are read.
        Dim MissingOnly As Boolean
        ' Holds the endpoint values already added, so the same value under two different epN keys
        ' yields one item.
        Dim MultiSet As HashSet(Of String)

        Try

            Success = True

            MacNum = ReadVals.MacNum
            MissingOnly = ReadVals.MissingOnly

            ' Outputs are created before the file check, so a missing file still returns a default
            ' record and an empty list rather than Nothing.
            Rec = New VoipDataAccess.DataItems.dbDevSuperProps
            InitDefaults(Rec, ReadVals.FeatSet)
            Rec.MacNum = MacNum
            ItemRecs = New List(Of VoipDataAccess.DataItems.dbDevSuperItem)
            MultiSet = New HashSet(Of String)


            TempStr = DataFiles.GetFileName(DeviceEnums.VoipFiles.DevSuper)
            TempStr = GetFullPath(ReadVals, TempStr)

            If IO.File.Exists(TempStr) Then

                FileStr = IO.File.OpenText(TempStr)
                ' Peek returns -1 at end of stream, which ends the loop after the last line.
                While FileStr.Peek <> -1

                    KeyName = String.Empty
                    KeyVal = String.Empty
                    TempStr = FileStr.ReadLine

                    If Not String.IsNullOrWhiteSpace(TempStr) Then
                        ' InStr is 1-based, and Idx1 > 1 requires at least one character before
                        ' the '='. For example, "Mode=2" gives Idx1 5, key "mode" and value "2".
                        ' Lines without '=' or starting with '=' are skipped.
                        Idx1 = InStr(TempStr, "=")
                        If Idx1 > 1 Then
                            KeyName = LCase(Mid(TempStr, 1, Idx1 - 1))
                            ' When '=' is the last character, KeyVal stays empty.
                            If Idx1 < TempStr.Length Then
                                KeyVal = Trim(Mid(TempStr, Idx1 + 1))
                            End If

                            Select Case KeyName
                                Case "enabled"
                                    Rec.SuperEnabled = StringToBool(KeyVal)
                                Case "mode"
                                    ' When UseDefaults is set, the mode line is ignored and the
                                    ' value from InitDefaults stays.
                                    If Not ReadVals.UseDefaults Then
                                        If IsDigitString(KeyVal) Then Rec.SuperMode = CInt(KeyVal)
                                    End If
                                Case "failthreshold"
                                    If IsDigitString(KeyVal) Then
                                        Rec.FailThreshold = CInt(KeyVal)
                                    End If
                                Case "syslogerrors"
                                    Rec.SyslogErrors = StringToBool(KeyVal)
                                Case "syslogfailmsg"
                                    Rec.SyslogFailMsg = KeyVal
                                Case "syslogpassmsg"
                                    Rec.SyslogPassMsg = KeyVal
                                Case "syslogsummary"
                                    Rec.SyslogSummary = StringToBool(KeyVal)
                                Case "syslogsummaryfailmsg"
                                    Rec.SummaryFailMsg = KeyVal
                                Case "syslogsummarypassmsg"
                                    Rec.SummaryPassMsg = KeyVal
                                Case "numep"
                                    ' Only the first numeric numep line counts, because NumEP is
                                    ' no longer zero after it. Endpoint lines that come before
                                    ' numep are dropped, since NumEP is still zero when they are
                                    ' read.
                                    If NumEP = 0 AndAlso IsDigitString(KeyVal) Then
                                        NumEP = CInt(KeyVal)
                                    End If
                                Case Else
                                    ' Endpoint lines are taken only while fewer items exist than
                                    ' both NumEP and 1000. The limit counts items actually added,
                                    ' not lines read.
                                    If Not MissingOnly And NumEP > 0 AndAlso
                                        Not String.IsNullOrWhiteSpace(KeyVal) AndAlso
                                        KeyName.StartsWith("ep") AndAlso
                                        ItemRecs.Count < NumEP And ItemRecs.Count < 1000 Then

                                        If CheckForBaseNameTag(KeyName, "ep") Then
                                            ' Takes the text after "ep", so "ep12" gives "12". The
                                            ' index must lie within 1..NumEP and be no more than
                                            ' 1000. With NumEP = 4, "ep5" is rejected.
                                            TagName = Mid(KeyName, "ep".Length + 1)
                                            If IsDigitString(TagName) Then
                                                Temp = CInt(TagName)
                                                If Temp >= 1 And Temp <= NumEP And Temp <= 1000 Then
                                                    ' Only the text before the first comma is used, so
                                                    ' "ep1=101, x" gives "101".
                                                    TagVal = Trim(Split(KeyVal, ",")(0))
                                                    If Not String.IsNullOrWhiteSpace(TagVal) Then
                                                        If Not MultiSet.Contains(TagVal) Then

                                                            Dim ItemRec As VoipDataAccess.DataItems.dbDevSuperItem = Nothing

                                                            If IsDigitString(TagVal) Then
                                                                ItemRec = New VoipDataAccess.DataItems.dbDevSuperItem(1)
                                                            ElseIf ValidIPSyntax(TagVal) Then
                                                                ItemRec = New VoipDataAccess.DataItems.dbDevSuperItem(0)
                                                            End If

                                                            If ItemRec IsNot Nothing Then
                                                                ItemRec.MacNum = MacNum
                                                                ItemRec.ItemText = TagVal

                                                                ItemRecs.Add(ItemRec)
                                                                ' The value is recorded only after the item is
                                                                ' added, so a rejected value can still be accepted
                                                                ' later under another key.
                                                                MultiSet.Add(TagVal)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If
                            End Select

                        End If
                    End If

                End While

            End If

        Catch ex As Exception
            ' Rec and ItemRecs keep whatever was filled in before the exception.
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs on both the normal and the exception path, so the file handle is always
            ' released.
            If FileStr IsNot Nothing Then
                FileStr.Close()
                FileStr = Nothing
            End If
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' Builds one record per bracketed section that has a usable mac line. The section name goes
    ''' into ItemTag and the converted MAC into ItemMac. Records come back in file order, and a
    ''' given ItemMac appears only once.
    ''' </summary>
    Private Function ReadMultiVMInfo(ByRef ReadVals As clsReadVals, ByRef Recs As List(Of VoipDataAccess.DataItems.dbVMInfo)) As Boolean
        Dim Success As Boolean
        Dim FileStr As StreamReader = Nothing
        Dim TempStr As String
        Dim TempStr2 As String
        Dim MacNum As String
        Dim TagName As String
        Dim TagVal As String
        Dim Idx1 As Integer
        Dim UsedMacs As HashSet(Of String)
        Dim Rec As VoipDataAccess.DataItems.dbVMInfo = Nothing
        Dim ItemMac As String

        Try
            Success = True

            MacNum = ReadVals.MacNum
            Recs = New List(Of VoipDataAccess.DataItems.dbVMInfo)

            TempStr = DataFiles.GetFileName(DeviceEnums.VoipFiles.VMInfo)
            TempStr = GetFullPath(ReadVals, TempStr, False)

            ' Holds the MACs already returned, so when two sections carry the same MAC, the first
            ' one wins.
            UsedMacs = New HashSet(Of String)

            If IO.File.Exists(TempStr) Then

                FileStr = IO.File.OpenText(TempStr)
                While FileStr.Peek <> -1

                    TagName = ""
                    TagVal = ""

                    TempStr = FileStr.ReadLine

                    If Not String.IsNullOrWhiteSpace(TempStr) Then

                        ' Any line beginning with '[' closes the current section, even if the
                        ' header is malformed. A malformed header leaves Rec as Nothing, so key
                        ' lines after it are ignored until the next valid header.
                        If TempStr.StartsWith("[") Then

                            ' A section is kept only if a nonblank ItemMac was set. Sections with
                            ' no mac line, or whose MAC equals the device's own, are dropped here.
                            If Rec IsNot Nothing Then
                                ItemMac = Rec.ItemMac
                                If Not String.IsNullOrWhiteSpace(ItemMac) Then
                                    If Not UsedMacs.Contains(ItemMac) Then
                                        Recs.Add(Rec)
                                        UsedMacs.Add(ItemMac)
                                    End If
                                End If
                                Rec = Nothing
                            End If

                            ' The length must be over 2 so at least one character sits between the
                            ' brackets, which rules out "[]". For "[Lobby]" (length 7), Mid(2, 5)
                            ' gives "Lobby".
                            If TempStr.EndsWith("]") AndAlso TempStr.Length > 2 Then
                                TempStr2 = Mid(TempStr, 2, TempStr.Length - 2)
                                TempStr2 = Trim(TempStr2)
                                If Not String.IsNullOrWhiteSpace(TempStr2) Then
                                    Rec = New VoipDataAccess.DataItems.dbVMInfo
                                    Rec.MacNum = MacNum
                                    Rec.ItemTag = TempStr2
                                End If
                            End If


                        ElseIf Rec IsNot Nothing Then
                            Idx1 = InStr(TempStr, "=")
                            If Idx1 > 1 Then
                                TagName = LCase(Mid(TempStr, 1, Idx1 - 1))
                                If Idx1 < TempStr.Length Then
                                    TagVal = Trim(Mid(TempStr, Idx1 + 1))
                                End If

                                ' Only the mac key matters, and the first nonblank one in a
                                ' section wins. The value goes through FixMacForTool before it is
                                ' compared with the device's own MacNum. A section pointing back
                                ' to this device is therefore left without ItemMac and never
                                ' returned.
                                If Not String.IsNullOrWhiteSpace(TagVal) AndAlso TagName = "mac" Then
                                    If String.IsNullOrWhiteSpace(Rec.ItemMac) Then
                                        TempStr2 = FixMacForTool(TagVal)
                                        If TempStr2 <> MacNum Then
                                            Rec.ItemMac = TempStr2
                                        End If
                                    End If
                                End If
                            End If
                        End If


                    End If

                End While

            End If

            ' The last section has no following header to close it, so it is flushed here after
            ' the loop. Without this step the final section would be lost.
            If Rec IsNot Nothing Then
                ItemMac = Rec.ItemMac
                If Not String.IsNullOrWhiteSpace(ItemMac) Then
                    If Not UsedMacs.Contains(ItemMac) Then
                        Recs.Add(Rec)
                        UsedMacs.Add(ItemMac)
                    End If
                End If
                Rec = Nothing
            End If

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            If FileStr IsNot Nothing Then
                FileStr.Close()
                FileStr = Nothing
            End If
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' Reads lines of the form lineNfield=value and merges them by N into relay schedule events. It
    ''' returns the events that pass IsValidEvent, sorted.
    ''' </summary>
    Private Function ReadMultiRelaySchedule(ByRef ReadVals As clsReadVals, ByRef Recs As List(Of VoipDataAccess.DataItems.dbRelaySchedule)) As Boolean
        Dim Success As Boolean
        Dim StrSave As String
        Dim TempStr As String
        Dim TempStr2 As String
        Dim TagName As String
        Dim TagVal As String
        Dim EventID As Integer
        Dim IdxVal As Integer
        Dim TempInt As Integer
        Dim Rec As VoipDataAccess.DataItems.dbRelaySchedule
        Dim MacNum As String
        Dim GoodRecord As Boolean
        Dim RegMatch As System.Text.RegularExpressions.Match
        Dim RegEx As System.Text.RegularExpressions.Regex
        Dim RegExLine As System.Text.RegularExpressions.Regex
        Dim St As String()

        'Expecting only: "07:30:00"
        Dim Hour As Integer
        Dim Min As Integer
        Dim Sec As Integer

        ' Maps an event number to its record, so fields spread over several lines build a single
        ' event.
        Dim dctEvents As Dictionary(Of Integer, VoipDataAccess.DataItems.dbRelaySchedule)

        Try

            Success = True

            Recs = New List(Of VoipDataAccess.DataItems.dbRelaySchedule)

            MacNum = ReadVals.MacNum

            StrSave = DataFiles.GetFileName(DeviceEnums.VoipFiles.RelaySchedule)
            StrSave = GetFullPath(ReadVals, StrSave)
            If IO.File.Exists(StrSave) Then

                ' Using disposes the reader even when an exception leaves the block.
                Using FileStr As IO.StreamReader = IO.File.OpenText(StrSave)

                    dctEvents = New Dictionary(Of Integer, VoipDataAccess.DataItems.dbRelaySchedule)

                    ' Matches exactly two digits, colon, two digits, colon, two digits across the
                    ' whole string.
                    RegEx = New System.Text.RegularExpressions.Regex("\A\d{2}\:\d{2}\:\d{2}\z")
                    ' For example, "line3starttime" gives eventid "3" and itemtag "starttime". The
                    ' key is already lowercased, so itemtag can be compared with the lowercase
                    ' cases below. A digit run too large for Integer makes CInt throw, and then
                    ' the whole read returns False.
                    RegExLine = New System.Text.RegularExpressions.Regex("line(?<eventid>[0-9]+)(?<itemtag>\w+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    While FileStr.Peek <> -1

                        TagName = ""
                        TagVal = ""
                        ' These are reset for each line, so GoodRecord reflects only whether this
                        ' line set a field.
                        Rec = Nothing
                        GoodRecord = False


                        TempStr = FileStr.ReadLine

                        If Not String.IsNullOrWhiteSpace(TempStr) Then
                            IdxVal = InStr(TempStr, "=")

                            If IdxVal > 1 Then
                                TagName = LCase(Mid(TempStr, 1, IdxVal - 1))

                                If IdxVal < TempStr.Length Then TagVal = Trim(Mid(TempStr, IdxVal + 1))

                                If Not String.IsNullOrWhiteSpace(TagVal) AndAlso TagName.StartsWith("line") Then
                                    'TagName="line#" anyother
                                    RegMatch = RegExLine.Match(TagName)
                                    If RegMatch.Success Then
                                        EventID = CInt(RegMatch.Groups("eventid").Value)
                                        TempStr2 = Trim(RegMatch.Groups("itemtag").Value)
                                        If EventID > 0 Then
                                            ' An existing event is reused. A new one goes into the
                                            ' dictionary only once some line sets a field on it,
                                            ' so an event seen only in enable, relayname or
                                            ' rejected lines is never created.
                                            If Not dctEvents.TryGetValue(EventID, Rec) Then
                                                Rec = New VoipDataAccess.DataItems.dbRelaySchedule(True)
                                                Rec.MacNum = MacNum
                                                Rec.EventID = EventID
                                            End If

                                            Select Case TempStr2
                                                Case "starttime"
                                                    If String.IsNullOrWhiteSpace(Rec.StartTime) Then
                                                        ' A 7-character time such as "7:30:00" is padded to
                                                        ' "07:30:00". It is then checked against the pattern
                                                        ' and the ranges, so "24:00:00" fails on the hour.
                                                        If TagVal.Length = 7 Then
                                                            TagVal = "0" & TagVal
                                                        End If
                                                        If TagVal.Length = 8 Then
                                                            RegMatch = RegEx.Match(TagVal)
                                                            If RegMatch.Success Then
                                                                St = Nothing
                                                                St = Split(TagVal, ":")

                                                                If St.Length = 3 Then
                                                                    Hour = CInt(St(0))
                                                                    Min = CInt(St(1))
                                                                    Sec = CInt(St(2))
                                                                    If Hour >= 0 And Hour <= 23 AndAlso
                                                                            Min >= 0 And Min <= 59 AndAlso
                                                                            Sec >= 0 And Sec <= 59 Then
                                                                        Rec.StartTime = TagVal
                                                                        GoodRecord = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Case "duration"
                                                    ' Set only while Duration is not yet positive, so
                                                    ' the first positive value wins and zero is
                                                    ' rejected.
                                                    If Rec.Duration <= 0 AndAlso IsDigitString(TagVal) Then
                                                        TempInt = CInt(TagVal)
                                                        If TempInt > 0 Then
                                                            Rec.Duration = TempInt
                                                            GoodRecord = True
                                                        End If
                                                    End If
                                                Case "relay"
                                                    ' The file numbers relays from 1 and the record
                                                    ' stores them from 0, so "relay=2" stores 1. Zero is
                                                    ' rejected, and the value is set only while RelayNum
                                                    ' is still negative.
                                                    If Rec.RelayNum < 0 AndAlso IsDigitString(TagVal) Then
                                                        TempInt = CInt(TagVal)
                                                        If TempInt > 0 Then
                                                            Rec.RelayNum = TempInt - 1
                                                            GoodRecord = True
                                                        End If
                                                    End If
                                                Case "comment"
                                                    ' The first nonblank comment for an event is kept,
                                                    ' and later ones are ignored.
                                                    If String.IsNullOrWhiteSpace(Rec.Comment) Then
                                                        Rec.Comment = TagVal
                                                        GoodRecord = True
                                                    End If
                                                Case "enable", "relayname"
                                                    'Do nothing with these lines.
                                                Case Else
                                                    'Unknown Data
                                            End Select

                                            If GoodRecord Then
                                                If Not dctEvents.ContainsKey(EventID) Then
                                                    dctEvents.Add(EventID, Rec)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End While

                    ' Only events for which IsValidEvent is true are returned. They are ordered by
                    ' Recs.Sort, which uses the record type's default comparison.
                    If dctEvents.Count > 0 Then

                        For Each Rec In dctEvents.Values
                            If Rec.IsValidEvent Then
                                Recs.Add(Rec)
                            End If
                        Next

                        If Recs.Count > 1 Then
                            Recs.Sort()
                        End If
                    End If

                End Using

            End If

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Fills a phone record, starting from the InitDefaults values for DevType, and a caller-ID
    ''' record fixed to channel 0, both from vph-prefixed keys.
    ''' </summary>
    Private Function ReadMultiVoipPhone(ByRef ReadVals As clsReadVals,
                                        ByRef MainRec As VoipDataAccess.DataItems.dbVoipPhone,
                                        ByRef CIDRec As VoipDataAccess.DataItems.dbChannelCID) As Boolean

        Dim Success As Boolean
        Dim FileStr As StreamReader = Nothing
        Dim StrSave As String
        Dim TempStr As String
        Dim TagName As String
        Dim TagVal As String
        Dim Idx1 As Integer
        Dim DevType As Integer

        Try

            Success = True

            DevType = ReadVals.DevType

            MainRec = New VoipDataAccess.DataItems.dbVoipPhone
            InitDefaults(MainRec, DevType)
            MainRec.MacNum = ReadVals.MacNum
            CIDRec = New VoipDataAccess.DataItems.dbChannelCID
            CIDRec.MacNum = ReadVals.MacNum
            CIDRec.Channel = 0

            StrSave = DataFiles.GetFileName(DeviceEnums.VoipFiles.VPH)
            StrSave = GetFullPath(ReadVals, StrSave)

            ' When the file is missing, both records keep their initial values and the result is
            ' True.
            If IO.File.Exists(StrSave) Then

                FileStr = IO.File.OpenText(StrSave)
                While FileStr.Peek <> -1

                    TagName = ""
                    TagVal = ""

                    TempStr = FileStr.ReadLine

                    If Not String.IsNullOrWhiteSpace(TempStr) Then
                        Idx1 = InStr(TempStr, "=")
                        If Idx1 > 1 Then
                            TagName = LCase(Mid(TempStr, 1, Idx1 - 1))
                            If Idx1 < TempStr.Length Then
                                TagVal = Trim(Mid(TempStr, Idx1 + 1))
                            End If

                            ' Later lines overwrite earlier ones, so the last occurrence of a key
                            ' wins. Unknown keys are ignored.
                            Select Case TagName
                                Case "vphcidname"
                                    ' Blank values are assigned too, so an empty line value clears
                                    ' the name. The relay and switch keys below instead skip blank
                                    ' values and keep the defaults.
                                    CIDRec.CIDName = TagVal
                                Case "vphcidnumber"
                                    CIDRec.CIDNumber = TagVal
                                Case "vphinactivitytimeout"
                                    If IsDigitString(TagVal) Then MainRec.IdleTimeout = CInt(TagVal)
                                Case "vphconnectiontimeout"
                                    If IsDigitString(TagVal) Then MainRec.CallTimer = CInt(TagVal)
                                Case "vphbusymessage"
                                    MainRec.BusyMessage = TagVal
                                Case "vphfwdbusy"
                                    MainRec.FwdBusy = TagVal
                                Case "vphxmtvol"
                                    ' Uses IsIntString rather than the IsDigitString check that
                                    ' the other numeric keys use.
                                    If IsIntString(TagVal) Then MainRec.XmtVol = CInt(TagVal)
                                Case "vphlogo1"
                                    MainRec.PassCode = TagVal
                                Case "vphstartkey"
                                    MainRec.StartKey = TagVal
                                Case "vphrelaykey"
                                    If Not String.IsNullOrWhiteSpace(TagVal) Then MainRec.RelayKey = TagVal
                                Case "vphrelayactivatekey"
                                    If Not String.IsNullOrWhiteSpace(TagVal) Then MainRec.RelayActivate = TagVal
                                Case "vphrelaydeactivatekey"
                                    If Not String.IsNullOrWhiteSpace(TagVal) Then MainRec.RelayDeactivate = TagVal
                                Case "vphswitchkey"
                                    If Not String.IsNullOrWhiteSpace(TagVal) Then MainRec.SwitchKey = TagVal
                                Case "vphswitchactivatekey"
                                    If Not String.IsNullOrWhiteSpace(TagVal) Then MainRec.SwitchActivate = TagVal
                                Case "vphswitchdeactivatekey"
                                    If Not String.IsNullOrWhiteSpace(TagVal) Then MainRec.SwitchDeactivate = TagVal
                                Case "vphfirstkeytimeout"
                                    If IsDigitString(TagVal) Then MainRec.FirstKeyTimeout = CInt(TagVal)
                                Case "vphinterkeytimeout"
                                    If IsDigitString(TagVal) Then MainRec.InterKeyTimeout = CInt(TagVal)
                            End Select
                        End If
                    End If

                End While

            End If

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            If FileStr IsNot Nothing Then
                FileStr.Close()
                FileStr = Nothing
            End If
        End Try

        Return Success

    End Function
    ''' <summary>
    ''' Reads comma-separated lines of dial code and destination into intercom records. Fields after
    ''' the second are ignored.
    ''' </summary>
    Private Function ReadMultiSIPIntercom(ByRef ReadVals As clsReadVals, ByRef Recs As List(Of VoipDataAccess.DataItems.dbSIPIntercom)) As Boolean
        Dim Success As Boolean
        Dim StrSave As String
        Dim TempStr As String
        Dim MacNum As String
        Dim St As String()
        Dim Rec As VoipDataAccess.DataItems.dbSIPIntercom
        Dim FileStr As StreamReader = Nothing
        Dim DialCode As String
        Dim Destination As String
        Dim UniqueEntries As HashSet(Of String) = Nothing

        Try
            Success = True

            Recs = New List(Of VoipDataAccess.DataItems.dbSIPIntercom)

            MacNum = ReadVals.MacNum

            StrSave = DataFiles.GetFileName(DeviceEnums.VoipFiles.SIPIntercom)

            StrSave = GetFullPath(ReadVals, StrSave)
            If IO.File.Exists(StrSave) Then
                FileStr = IO.File.OpenText(StrSave)
                ' Keeps the dial codes already taken, compared with the default case-sensitive
                ' string comparer, so the first line for a given code wins.
                UniqueEntries = New HashSet(Of String)
                While FileStr.Peek <> -1

                    TempStr = FileStr.ReadLine

                    If Not String.IsNullOrWhiteSpace(TempStr) Then

                        St = Nothing
                        St = Split(TempStr, ",")

                        ' For example, "100, Lobby" gives dial code "100" and destination "Lobby".
                        ' Lines with only one field are skipped.
                        If St.Length >= 2 Then
                            DialCode = Trim(St(0))
                            Destination = Trim(St(1))

                            ' Both fields must be nonblank after trimming, or the line is skipped.
                            If Not String.IsNullOrWhiteSpace(DialCode) And Not String.IsNullOrWhiteSpace(Destination) Then
                                If Not UniqueEntries.Contains(DialCode) Then
                                    'Found a valid unique entry.

                                    UniqueEntries.Add(DialCode)
                                    Rec = New VoipDataAccess.DataItems.dbSIPIntercom
                                    Rec.MacNum = MacNum
                                    Rec.DialCode = DialCode
                                    Rec.Destination = Destination
                                    Recs.Add(Rec)

                                End If
                            End If
                        End If
                    End If
                End While

                ' The reader is closed here on the normal path and set to Nothing, so the Finally
                ' block does not close it a second time.
                FileStr.Close()
                FileStr = Nothing
            End If


        Catch ex As Exception
            ' Recs keeps the entries added before the exception.
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            If FileStr IsNot Nothing Then
                FileStr.Close()
                FileStr = Nothing
            End If
        End Try

        Return Success
    End Function
#End Region

End Class
