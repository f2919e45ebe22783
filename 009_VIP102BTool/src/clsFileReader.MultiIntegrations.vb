' Reads one device's integration settings from key=value text files into database record objects,
' one reader per feature: serial ports, strobe, Polycom, Cistera, clock/NTP, InformaCast and
' SynApps. Most readers build a fresh record, fill it from InitDefaults, stamp it with the
' device's MAC number, and find the file through DataFiles.GetFileName and GetFullPath. They then
' overwrite only the fields whose keys hold usable values. A reader sets ReadVals.NeedsUpdate when
' a key is missing or a stored value is overridden. InformaCast and SynApps scan the file line by
' line, gather numbered server entries in a dictionary, and then renumber them from zero in key
' order, up to a cap. Each reader returns False when a file cannot be read or an exception is
' caught and traced, and True otherwise.
Option Strict On
Option Explicit On

Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileReader

#Region "Private Methods Multi-VoIP"
    ''' <summary>
    ''' Builds one dbSerialProps per entry in PortNums, in list order. Each port has its own file,
    ''' whose name comes from the SerialProps pattern formatted with PortNum + 1, so port 0 reads
    ''' the file numbered 1.
    ''' </summary>
    Private Function ReadMultiSerialProps(ByRef ReadVals As clsReadVals,
                                          ByRef PortRecs As List(Of dbSerialProps),
                                          PortNums As List(Of Integer)) As Boolean
        Dim ItemVal As String = ""

        Try
            Dim FileToRead As String
            Dim rv As Boolean = True
            ' PortRecs is replaced rather than appended to, so earlier contents are discarded;
            ' after a failure it keeps only the ports that were read before the failure.
            PortRecs = New List(Of dbSerialProps)
            Dim MacNum As String = ReadVals.MacNum
            Dim PortNum As Integer

            ' An empty PortNums yields an empty PortRecs and True; a Nothing PortNums throws here
            ' and ends up in the Catch, which returns False.
            Dim cnt As Integer = PortNums.Count
            If cnt > 0 Then
                For i As Integer = 0 To cnt - 1
                    PortNum = PortNums(i)

                    Dim Rec As New dbSerialProps
                    ' Defaults come first so that a missing file, or a key absent from the file,
                    ' leaves the port's default value in place.
                    InitDefaults(Rec, PortNum)
                    Rec.MacNum = MacNum
                    Rec.PortNum = PortNum
                    ItemVal = String.Empty

                    Dim FileName As String = DataFiles.GetFileName(VoipFiles.SerialProps)
                    FileToRead = GetFullPath(ReadVals, String.Format(FileName, PortNum + 1))

                    ' When a port's file does not exist, the record is still added to PortRecs,
                    ' holding only defaults.
                    If File.Exists(FileToRead) Then

                        ' read file into memory.
                        If Not ReadCompleteFile(FileToRead, ItemVal) Then
                            ' A read failure stops the loop before this port's record is added, so
                            ' the caller gets only the earlier ports together with False.
                            rv = False
                            Exit For
                        End If

                        Dim ItemRead As String = GetItemValue(ItemVal, "baudrate")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            ' Val parses leading numeric text, so "9600 baud" gives 9600 and "abc"
                            ' gives 0. CInt rounds halves to even, so "2.5" gives 2. A value
                            ' beyond the Integer range raises OverflowException, which the Catch
                            ' turns into False. The same conversion is used for every key below.
                            Rec.BaudRate = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "stopbits")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.StopBits = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "parity")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.Parity = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "databits")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.DataBits = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "flowcontrol")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.FlowControl = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "tcpctrlport")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.TcpCtrlPort = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "tcpdataport")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.TcpDataPort = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "maxconnections")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.MaxConnections = CInt(Val(ItemRead))
                        End If

                        ItemRead = GetItemValue(ItemVal, "connectiontimeout")
                        If Not String.IsNullOrWhiteSpace(ItemRead) Then
                            Rec.ConnectionTimeout = CInt(Val(ItemRead))
                        End If

                    End If

                    If Not rv Then Exit For
                    ' The record is added only after all its keys have been applied, including
                    ' ports whose file was missing.
                    PortRecs.Add(Rec)
                Next
            End If

            Return rv

        Catch ex As Exception
            ' Any exception is traced, and PortRecs keeps whatever records were added before the
            ' exception.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the strobe file without checking File.Exists first; whether the file is present is
    ''' decided only by ReadCompleteFile. No InitDefaults call is made, so fields not set here keep
    ''' their dbStrobe initial values.
    ''' </summary>
    Private Function ReadMultiStrobe(ByRef ReadVals As clsReadVals,
                                     ByRef StrobeRec As dbStrobe) As Boolean
        Dim ItemVal As String = ""

        Try
            Dim rv As Boolean = True
            Dim StrVal As String
            Dim DevType As Integer
            Dim VersObj As Version
            Dim FoundIt As Boolean
            StrobeRec = New dbStrobe
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj

            Dim FileToRead As String = DataFiles.GetFileName(VoipFiles.Strobe)
            FileToRead = GetFullPath(ReadVals, FileToRead)

            ' On a read failure, StrobeRec stays a new record with no MacNum and the function
            ' returns False.
            If Not ReadCompleteFile(FileToRead, ItemVal) Then
                rv = False
            Else
                StrobeRec.MacNum = ReadVals.MacNum

                StrVal = GetItemValue(ItemVal, "syncmaster")
                StrobeRec.SyncMaster = StringToBool(StrVal)

                ' Devices whose type supports StrobeAdvanced at this firmware version may not act
                ' as sync master. A stored True is forced to False and NeedsUpdate is set, so the
                ' caller sees that the values read differ from the file.
                If StrobeRec.SyncMaster Then
                    If DEVINFO(DevType).StrobeAdvanced.HasFeature(VersObj) Then
                        StrobeRec.SyncMaster = False
                        ReadVals.NeedsUpdate = True
                    End If
                End If

                StrobeRec.StrobeGroup = GetItemValue(ItemVal, "strobegroup")

                ' A missing sendaudio key means False; a present key is parsed with StringToBool.
                StrVal = GetItemValue(ItemVal, "sendaudio", FoundIt)
                If FoundIt Then
                    StrobeRec.SendAudio = StringToBool(StrVal)
                Else
                    StrobeRec.SendAudio = False
                End If

                StrVal = GetItemValue(ItemVal, "strobepriority", FoundIt)
                ' Priority is taken only when the key exists and is all digits; a value such as
                ' "-1" or an empty value gives 0.
                If FoundIt AndAlso IsDigitString(StrVal) Then
                    StrobeRec.StrobePriority = CInt(Val(StrVal))
                Else
                    StrobeRec.StrobePriority = 0
                End If

            End If

            Return rv

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing Polycom file leaves the record at its defaults and returns True without setting
    ''' NeedsUpdate.
    ''' </summary>
    Private Function ReadMultiPolycom(ByRef ReadVals As clsReadVals,
                                      ByRef Rec As dbPolycom) As Boolean
        Dim ItemVal As String = ""

        Try
            Dim FileToRead As String
            Dim ItemRead As String

            Dim rv As Boolean = True
            Rec = New dbPolycom

            InitDefaults(Rec)
            Rec.MacNum = ReadVals.MacNum

            Dim FileName As String = DataFiles.GetFileName(VoipFiles.Polycom)
            FileToRead = GetFullPath(ReadVals, FileName)
            Dim PolyFound As Boolean
            If File.Exists(FileToRead) Then

                ' read file into memory.
                If Not ReadCompleteFile(FileToRead, ItemVal) Then
                    rv = False

                Else

                    ItemRead = GetItemValue(ItemVal, "mcast")
                    ' An empty multicast address keeps the default and flags NeedsUpdate, so that
                    ' the default gets recorded.
                    If ItemRead.Length > 0 Then
                        Rec.PolyMCast = ItemRead
                    Else
                        ReadVals.NeedsUpdate = True
                    End If

                    ItemRead = GetItemValue(ItemVal, "port")
                    ' A port that is not all digits, including an empty one, keeps the default and
                    ' flags NeedsUpdate.
                    If IsDigitString(ItemRead) Then
                        Rec.PolyPort = CInt(Val(ItemRead))
                    Else
                        ReadVals.NeedsUpdate = True
                    End If

                    ItemRead = GetItemValue(ItemVal, "enabled", PolyFound)
                    ' An absent enabled key means Polycom is enabled, and NeedsUpdate is flagged;
                    ' a present key is parsed.
                    If PolyFound Then
                        Rec.PolyEnabled = StringToBool(ItemRead)
                    Else
                        Rec.PolyEnabled = True
                        ReadVals.NeedsUpdate = True
                    End If

                End If

            End If

            Return rv

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing Cistera file leaves the record at its defaults and returns True.
    ''' </summary>
    Private Function ReadMultiCistera(ByRef ReadVals As clsReadVals,
                                      ByRef Rec As dbCistera) As Boolean
        Dim ItemVal As String = ""

        Try
            Dim FileToRead As String
            Dim ItemRead As String

            Dim rv As Boolean = True
            Rec = New dbCistera

            InitDefaults(Rec)
            Rec.MacNum = ReadVals.MacNum

            Dim FileName As String = DataFiles.GetFileName(VoipFiles.Cistera)
            FileToRead = GetFullPath(ReadVals, FileName)
            Dim CistFound As Boolean
            If File.Exists(FileToRead) Then

                ' read file into memory.
                If Not ReadCompleteFile(FileToRead, ItemVal) Then
                    rv = False

                Else

                    ' Enabled is parsed without a presence check and never sets NeedsUpdate,
                    ' unlike port and volume.
                    Rec.CistEnabled = StringToBool(GetItemValue(ItemVal, "enabled"))

                    ItemRead = GetItemValue(ItemVal, "server")
                    ' An empty server value keeps the default server.
                    If ItemRead.Length > 0 Then
                        Rec.CistServer = ItemRead
                    End If

                    Dim NewVal As Integer
                    ItemRead = GetItemValue(ItemVal, "port", CistFound)
                    ' The port is taken only if the key is found, all digits and greater than
                    ' zero, so "0" keeps the default. Because of And rather than AndAlso, both
                    ' tests always run.
                    If CistFound And IsDigitString(ItemRead) Then
                        NewVal = CInt(Val(ItemRead))
                        If NewVal > 0 Then Rec.CistPort = NewVal
                    End If

                    ItemRead = GetItemValue(ItemVal, "volume", CistFound)
                    ' Volume is validated with IsIntString rather than IsDigitString. A missing or
                    ' rejected value keeps the default and flags NeedsUpdate.
                    If CistFound And IsIntString(ItemRead) Then
                        NewVal = CInt(Val(ItemRead))
                        Rec.CistVolume = NewVal
                    Else
                        ReadVals.NeedsUpdate = True
                    End If

                End If
            End If

            Return rv

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing clock file leaves the record at its defaults and returns True.
    ''' </summary>
    Private Function ReadMultiClockInfo(ByRef ReadVals As clsReadVals,
                                        ByRef Rec As dbClockInfo) As Boolean
        Dim ItemVal As String = ""

        Try
            Dim FileToRead As String
            Dim ItemRead As String

            Dim rv As Boolean = True
            Rec = New dbClockInfo

            InitDefaults(Rec)
            Rec.MacNum = ReadVals.MacNum

            Dim FileName As String = DataFiles.GetFileName(VoipFiles.Clock)
            FileToRead = GetFullPath(ReadVals, FileName)
            Dim FoundIt As Boolean
            If File.Exists(FileToRead) Then

                ' read file into memory.
                If Not ReadCompleteFile(FileToRead, ItemVal) Then
                    rv = False
                Else

                    ItemRead = GetItemValue(ItemVal, "servermode")
                    ' An empty servermode value keeps the default, so StringToBool only sees
                    ' non-empty text.
                    If ItemRead.Length > 0 Then
                        Rec.ServerMode = StringToBool(ItemRead)
                    End If

                    ItemRead = GetItemValue(ItemVal, "ntprate")
                    ' NTPRate is clamped to the range 30 to 86400, so "10" becomes 30 and "100000"
                    ' becomes 86400. A digit string too long for an Integer throws, and the Catch
                    ' returns False.
                    If IsDigitString(ItemRead) Then
                        Rec.NTPRate = CInt(Val(ItemRead))
                        If Rec.NTPRate < 30 Then
                            Rec.NTPRate = 30
                        ElseIf Rec.NTPRate > 86400 Then
                            Rec.NTPRate = 86400
                        End If
                    End If

                    ItemRead = GetItemValue(ItemVal, "ntperrorrate")
                    ' NTPErrorRate is clamped to the range 10 to 86400, so "5" becomes 10 and
                    ' "90000" becomes 86400.
                    If IsDigitString(ItemRead) Then
                        Rec.NTPErrorRate = CInt(Val(ItemRead))
                        If Rec.NTPErrorRate < 10 Then
                            Rec.NTPErrorRate = 10
                        ElseIf Rec.NTPErrorRate > 86400 Then
                            Rec.NTPErrorRate = 86400
                        End If
                    End If

                    ItemRead = GetItemValue(ItemVal, "mcastCtlAddr", FoundIt)
                    ' The address is copied whenever the key is found, even if its value is empty.
                    If FoundIt Then
                        Rec.MCastCtlAddr = ItemRead
                    End If

                    ItemRead = GetItemValue(ItemVal, "mcastCtlPort", FoundIt)
                    ' The port is applied only when the key is found and the value is all digits;
                    ' otherwise the default stays.
                    If FoundIt And IsDigitString(ItemRead) Then
                        Rec.MCastCtlPort = CInt(Val(ItemRead))
                    End If

                    ItemRead = GetItemValue(ItemVal, "monitorAddr", FoundIt)
                    ' As with mcastCtlAddr, the monitor address is copied whenever the key is
                    ' found, even if it is empty.
                    If FoundIt Then
                        Rec.MonitorAddr = ItemRead
                    End If

                    ItemRead = GetItemValue(ItemVal, "monitorPort", FoundIt)
                    If FoundIt And IsDigitString(ItemRead) Then
                        Rec.MonitorPort = CInt(Val(ItemRead))
                    End If

                    ItemRead = GetItemValue(ItemVal, "dynNtpSetting")
                    ' An empty dynNtpSetting value keeps the default.
                    If ItemRead.Length > 0 Then
                        Rec.DynNtpSetting = StringToBool(ItemRead)
                    End If

                End If

            End If

            Return rv

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other readers, this one takes the full file path and the device details directly,
    ''' and it also reads an optional separate debug file.
    ''' </summary>
    Private Function ReadMultiInformaCast(MacNum As String, FileName As String, DebugFile As String,
                                          DevType As Integer, FeatSet As FeatureSet, VersObj As Version,
                                          ByRef MainRec As dbICMain, ByRef ServerRecs As List(Of dbICServer)) As Boolean

        Dim sr As StreamReader = Nothing

        Try
            Dim rv As Boolean = True
            Dim s As String
            Dim FoundIt As Boolean
            Dim DebugVal As String = String.Empty
            Dim BaseName As String
            Dim NumStr As String
            Dim ServerNum As Integer
            Dim ServerCnt As Integer
            ' NtpOnly must be known before InitDefaults, which takes it, and it is used again to
            ' force useservertime off.
            Dim NtpOnly As Boolean = DEVINFO(DevType).IC_NtpOnly.HasFeature(FeatSet, VersObj)
            MainRec = New dbICMain
            InitDefaults(MainRec, NtpOnly)
            MainRec.MacNum = MacNum

            ServerRecs = New List(Of dbICServer)
            Dim ServerDict As New Dictionary(Of Integer, dbICServer)

            ' The debug file's rtptimeout is applied first, and only when the device supports
            ' IC_RtpTimeout. An rtptimeout key in the main file is parsed later, so it overrides
            ' the debug value.
            If Not String.IsNullOrWhiteSpace(DebugFile) AndAlso DEVINFO(DevType).IC_RtpTimeout.HasFeature(FeatSet, VersObj) Then
                If ReadCompleteFile(DebugFile, DebugVal) Then
                    Dim ItemRead As String = GetItemValue(DebugVal, "rtptimeout", FoundIt)
                    Dim RtpVal As Integer
                    If FoundIt AndAlso Integer.TryParse(ItemRead, RtpVal) Then
                        ' A value that is not a valid Integer is ignored and the default remains.
                        MainRec.RtpTimeout = RtpVal
                    End If
                End If
            End If

            ' A missing main file gives default MainRec values, an empty ServerRecs and True.
            If File.Exists(FileName) Then

                ' read file into memory.
                sr = File.OpenText(FileName)

                Do While sr.Peek <> -1   ' read entire file.

                    Dim SubName As String = ""
                    Dim SubValue As String = ""

                    s = Trim(sr.ReadLine)
                    If s.Length > 0 Then
                        Dim EqPos As Integer = InStr(s, "=")
                        If EqPos > 1 Then
                            SubName = Trim(Mid(s, 1, EqPos - 1)).ToLower
                            If EqPos < s.Length Then
                                SubValue = Trim(Mid(s, EqPos + 1))
                            End If

                            ' Lines ending in "=" leave SubValue empty and are skipped, so an
                            ' empty value never overwrites a default.
                            If SubValue.Length > 0 Then

                                Select Case SubName

                                    Case "enabled"
                                        MainRec.ICEnabled = StringToBool(SubValue, False)

                                    Case "regoverride"
                                        MainRec.RegOverride = StringToBool(SubValue)

                                    Case "slpoverride"
                                        MainRec.SlpOverride = StringToBool(SubValue)

                                    Case "slpsrvr0"
                                        MainRec.SlpSrvr = SubValue

                                    Case "tftpsrvr"
                                        MainRec.TftpSrvr = SubValue

                                    Case "regintervalsec"
                                        If IsDigitString(SubValue) Then
                                            MainRec.RegIntervalSec = CInt(Val(SubValue))
                                        End If

                                    Case "capkeepalive"
                                        If IsDigitString(SubValue) Then
                                            MainRec.CapKeepAlive = CInt(Val(SubValue))
                                        End If

                                    Case "useservertime"
                                        ' On NTP-only devices, server time is always off, whatever
                                        ' the file says.
                                        If NtpOnly Then
                                            MainRec.UseServerTime = False
                                        Else
                                            MainRec.UseServerTime = StringToBool(SubValue, True)
                                        End If

                                    Case "configsip"
                                        MainRec.ConfigSIP = StringToBool(SubValue)

                                    Case "rtptimeout"
                                        ' A value that is not a valid Integer is ignored and the
                                        ' default remains.
                                        Dim RtpVal As Integer
                                        If Integer.TryParse(SubValue, RtpVal) Then
                                            MainRec.RtpTimeout = RtpVal
                                        End If

                                    Case "informacastfont"
                                        If IsDigitString(SubValue) Then
                                            ' All-digit text is converted with CInt directly; a
                                            ' digit string too long for an Integer throws, and the
                                            ' Catch returns False.
                                            MainRec.ICFont = CInt(SubValue)
                                        End If

                                    Case "informacastcolor"
                                        If IsDigitString(SubValue) Then
                                            MainRec.ICColor = CInt(SubValue)
                                        End If

                                    Case "useprioritycolor"
                                        MainRec.UsePriorityColor = StringToBool(SubValue)

                                    Case "highprioritylevel"
                                        If IsDigitString(SubValue) Then
                                            MainRec.HighPriorityLevel = CInt(SubValue)
                                        End If

                                    Case "dnssrvselected"
                                        MainRec.DNSSrvSelected = StringToBool(SubValue)

                                    Case "dnsprimarysrvr"
                                        MainRec.DNSPrimarySrvr = SubValue

                                    Case Else
                                        ' Any other key is tested against the server prefixes
                                        ' serverip, serverport and serverprefix, in that order. A
                                        ' key matches only if it passes CheckForBaseNameTag and
                                        ' its suffix is all digits; for example, "serverport3"
                                        ' maps to j = 2 and server number 3.
                                        For j As Integer = 1 To 3
                                            Select Case j
                                                Case 1 : BaseName = "serverip"
                                                Case 2 : BaseName = "serverport"
                                                Case 3 : BaseName = "serverprefix"
                                                Case Else : BaseName = String.Empty
                                            End Select

                                            If Not String.IsNullOrWhiteSpace(BaseName) Then
                                                If SubName.StartsWith(BaseName) Then
                                                    If CheckForBaseNameTag(SubName, BaseName) Then
                                                        NumStr = Mid(SubName, BaseName.Length + 1)
                                                        If IsDigitString(NumStr) Then
                                                            Dim ServerRec As dbICServer = Nothing
                                                            ServerNum = CInt(NumStr)
                                                            ' Records are keyed by server number, so the IP,
                                                            ' port and prefix lines of one server merge into a
                                                            ' single record whatever their order in the file.
                                                            If Not ServerDict.TryGetValue(ServerNum, ServerRec) Then
                                                                ServerRec = New dbICServer
                                                                ServerRec.MacNum = MacNum
                                                                ServerRec.ServerID = ServerNum
                                                                ServerDict.Add(ServerNum, ServerRec)
                                                            End If

                                                            Select Case j
                                                                Case 1
                                                                    ' The first non-blank address wins, and later
                                                                    ' duplicates are ignored. The same holds for prefix.
                                                                    ' For port, a non-numeric value gives 0 through Val,
                                                                    ' so a later line for the same server can still set
                                                                    ' it.
                                                                    If String.IsNullOrWhiteSpace(ServerRec.ServerAddress) Then
                                                                        ServerRec.ServerAddress = SubValue
                                                                    End If
                                                                Case 2
                                                                    If ServerRec.ServerPort = 0 Then
                                                                        ServerRec.ServerPort = CInt(Val(SubValue))
                                                                    End If
                                                                Case 3
                                                                    If String.IsNullOrWhiteSpace(ServerRec.Prefix) Then
                                                                        ServerRec.Prefix = SubValue
                                                                    End If
                                                            End Select
                                                            ' Once a prefix has matched, the remaining prefixes
                                                            ' are not tried.
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next

                                End Select

                            End If
                        End If
                    End If

                Loop    ' end of file (loop)

                ' Servers are processed in ascending number order and given defaults: port 8081
                ' and the admin prefix. Records whose IsDefined is False are dropped, and the rest
                ' are renumbered from 0, with at most 12 kept. For example, keys 9, 2 and 5 with
                ' server 2 undefined give server 5 the ID 0 and server 9 the ID 1.
                If ServerDict.Count > 0 Then
                    ServerCnt = 0
                    Dim KeyList As List(Of Integer) = ServerDict.Keys.ToList
                    KeyList.Sort()
                    For Each i In KeyList
                        Dim ServerRec As dbICServer = Nothing
                        If ServerDict.TryGetValue(i, ServerRec) Then
                            If ServerRec.ServerPort = 0 Then
                                ServerRec.ServerPort = 8081
                            End If
                            If String.IsNullOrWhiteSpace(ServerRec.Prefix) Then
                                ServerRec.Prefix = "InformaCast/admin?cmd=spkr"
                            End If
                            If ServerRec.IsDefined Then
                                ServerRec.ServerID = ServerCnt
                                ServerRecs.Add(ServerRec)
                                ServerCnt += 1
                                If ServerCnt >= 12 Then Exit For
                            End If
                        End If
                    Next
                End If

            End If

            Return rv

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' The reader is closed on every path, including after an exception.
            If sr IsNot Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' A missing SynApps file leaves MainRec at its defaults with no servers and returns True, and
    ''' the static-server check below is skipped.
    ''' </summary>
    Private Function ReadMultiSynApps(ByRef ReadVals As clsReadVals,
                                      ByRef MainRec As dbSynAppsMain,
                                      ByRef ServerRecs As List(Of dbSynAppsServer)) As Boolean
        Dim sr As StreamReader = Nothing
        Try
            Dim rv As Boolean = True
            Dim ServerID As Integer
            Dim ServerCnt As Integer
            Dim SrvrBaseName As String
            Dim NumStr As String
            Dim SubName As String
            Dim SubValue As String
            Dim MacNum As String = ReadVals.MacNum

            MainRec = New dbSynAppsMain
            InitDefaults(MainRec)
            MainRec.MacNum = MacNum
            ServerRecs = New List(Of dbSynAppsServer)
            Dim ServerDict As New Dictionary(Of Integer, dbSynAppsServer)
            Dim FoundServer As dbSynAppsServer = Nothing

            Dim FileToRead As String = DataFiles.GetFileName(VoipFiles.SynApps)
            FileToRead = GetFullPath(ReadVals, FileToRead)

            If File.Exists(FileToRead) Then

                ' read file into memory.
                sr = File.OpenText(FileToRead)

                Do While sr.Peek <> -1   ' read entire file.

                    SubName = ""
                    SubValue = ""
                    Dim s As String = Trim(sr.ReadLine)
                    ' Blank lines are skipped. The key and value are split at the first "="
                    ' exactly as in the InformaCast reader, and values that are empty after
                    ' trimming are ignored.
                    If Not String.IsNullOrWhiteSpace(s) Then
                        Dim EqPos As Integer = InStr(s, "=")
                        If EqPos > 1 Then
                            SubName = Trim(Mid(s, 1, EqPos - 1)).ToLower
                            If EqPos < s.Length Then
                                SubValue = Trim(Mid(s, EqPos + 1))
                            End If

                            If Not String.IsNullOrWhiteSpace(SubValue) Then
                                Select Case SubName
                                    Case "enabled"
                                        MainRec.SynAppsEnabled = StringToBool(SubValue)

                                    Case "usestaticserver"
                                        MainRec.StaticServers = StringToBool(SubValue)

                                    Case "controlport"
                                        If IsDigitString(SubValue) Then
                                            MainRec.SynAppsPort = CInt(Val(SubValue))
                                        End If

                                    Case Else

                                        ' A bare "server" key counts as server 1. A "serverN" key
                                        ' that passes CheckForBaseNameTag uses N, so "server=a"
                                        ' followed by "server1=b" both map to server 1.
                                        SrvrBaseName = "server"
                                        NumStr = String.Empty
                                        If SubName = SrvrBaseName Then
                                            NumStr = "1"
                                        ElseIf SubName.StartsWith(SrvrBaseName) AndAlso CheckForBaseNameTag(SubName, SrvrBaseName) Then
                                            NumStr = Mid(SubName, SrvrBaseName.Length + 1)
                                        End If

                                        If IsDigitString(NumStr) Then
                                            ServerID = CInt(NumStr)
                                            ' Only the first address seen for a server number is
                                            ' kept; later lines with the same number are ignored.
                                            If Not ServerDict.ContainsKey(ServerID) Then
                                                FoundServer = New dbSynAppsServer
                                                FoundServer.MacNum = MacNum
                                                FoundServer.ServerID = ServerID
                                                FoundServer.ServerAddress = SubValue
                                                ServerDict.Add(ServerID, FoundServer)
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    End If
                Loop    ' end of file (loop)

                ' Servers are sorted by number and renumbered from 0, with at most 4 kept; unlike
                ' InformaCast, no IsDefined filter is applied.
                If ServerDict.Count > 0 Then
                    ServerCnt = 0
                    Dim KeyList As List(Of Integer) = ServerDict.Keys.ToList
                    KeyList.Sort()
                    For Each i In KeyList
                        If ServerDict.TryGetValue(i, FoundServer) Then
                            FoundServer.ServerID = ServerCnt
                            ServerRecs.Add(FoundServer)
                            ServerCnt += 1
                            If ServerCnt >= 4 Then Exit For
                        End If
                    Next
                End If

                ' Static servers requested with none read is contradictory, so the setting is
                ' turned off and NeedsUpdate is flagged.
                If MainRec.StaticServers AndAlso ServerRecs.Count = 0 Then
                    MainRec.StaticServers = False
                    ReadVals.NeedsUpdate = True
                End If

            End If

            Return rv

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' The reader is closed on every path, including after an exception.
            If sr IsNot Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
    End Function
#End Region

End Class
