' Reads a device's configuration files from a folder into in-memory records for verification,
' discovery and feature handling. ReadAllFilesForVerify is the main path: it builds one shared
' clsReadVals with the device identity, reads the factory file first, and copies its hardware
' counts into that object. It then passes the object to each ReadBase reader in a fixed order,
' stopping at the first failure. The smaller readers parse a key=value scan file, an inetd-style
' daemon list, the factory MAC, serial cards and InformaCast server settings, and splitting a
' volume feature list. Each public reader catches exceptions, writes them to Trace and reports
' failure by returning False.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Text
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VIP102BTool.VoipComm.CommEnums

Partial Friend Class clsFileReader

    ''' <summary>
    ''' Splits a comma list of "name:param" entries. The five volume names become enabled
    ''' FeatureItems carrying their parameter. Any other entry is kept, trimmed, in ExtraValues. For
    ''' example, "recvol:5, foo:1" gives one GB_RecVol item with "5" and ExtraValues "foo:1".
    ''' </summary>
    Private Sub ParseVolumeFeatString(ByVal FeatString As String, ByRef Items As List(Of FeatureItem), ByRef ExtraValues As String)
        Try
            ' Both outputs are reset before any parsing, so a blank or whitespace FeatString
            ' returns an empty list and an empty ExtraValues rather than leaving the caller's old
            ' values.
            Items = New List(Of FeatureItem)
            ExtraValues = String.Empty

            If Not String.IsNullOrWhiteSpace(FeatString) Then
                Dim ArrVals() As String, s As String, CmdVal As String, CmdPar As String, ndx As Integer
                Dim ParseOK As Boolean, FeatItem As FeatureItem, sbTemp As StringBuilder

                sbTemp = New StringBuilder(FeatString.Length)
                ' An empty entry between two commas trims to nothing and is dropped, so
                ' "recvol:1,,foo" gives one item and ExtraValues "foo".
                ArrVals = Split(FeatString, ",")

                If ArrVals IsNot Nothing AndAlso ArrVals.Count > 0 Then
                    For Each s In ArrVals
                        FeatItem = Nothing
                        ParseOK = False
                        CmdVal = String.Empty
                        CmdPar = String.Empty
                        s = Trim(s)

                        If Not String.IsNullOrWhiteSpace(s) Then
                            Try
                                CmdVal = s
                                ' A name is split off only when the colon is after the first
                                ' character. "recvol" with no colon keeps the whole entry as the
                                ' name and an empty parameter. ":5" keeps ":5" as the name, which
                                ' matches nothing and goes to ExtraValues.
                                ndx = InStr(s, ":")
                                If ndx > 1 Then
                                    CmdVal = Trim(Mid(s, 1, ndx - 1))
                                    ' When the colon is the last character, as in "recvol:", the
                                    ' parameter stays empty and the item is still created.
                                    If ndx < s.Length Then
                                        CmdPar = Trim(Mid(s, ndx + 1))
                                    End If
                                End If

                                ' Matching is case-insensitive, so "RecVol:3" also gives
                                ' GB_RecVol. Repeated names are not merged: "recvol:1,recvol:2"
                                ' adds two items.
                                Select Case CmdVal.ToLower
                                    Case "recvol"
                                        FeatItem = New FeatureItem(FeatureTypes.GB_RecVol)
                                    Case "xmtvol"
                                        FeatItem = New FeatureItem(FeatureTypes.GB_XmtVol)
                                    Case "pagevol"
                                        FeatItem = New FeatureItem(FeatureTypes.GB_ChnlPageVol)
                                    Case "extrecvol"
                                        FeatItem = New FeatureItem(FeatureTypes.GB_ExtRecVol)
                                    Case "extxmtvol"
                                        FeatItem = New FeatureItem(FeatureTypes.GB_ExtXmtVol)
                                End Select

                                ' Only a matched name becomes an item. The item is always enabled,
                                ' and its parameter is kept as text without checking that it is
                                ' numeric.
                                If FeatItem IsNot Nothing Then
                                    FeatItem.FeatState = True
                                    FeatItem.FeatString = CmdPar
                                    Items.Add(FeatItem)
                                    ParseOK = True
                                End If
                            Catch ex As Exception
                                Trace.WriteLine(ex.ToString)
                            Finally
                                ' This runs in Finally, so an entry that was not matched, or whose
                                ' handling threw, is still kept in ExtraValues. Kept entries are
                                ' joined with a bare comma, without the spaces the input may have
                                ' had.
                                If Not ParseOK Then
                                    If sbTemp.Length > 0 Then
                                        sbTemp.Append(",")
                                    End If
                                    sbTemp.Append(s)
                                End If
                            End Try
                        End If
                    Next
                End If

                If sbTemp.Length > 0 Then
                    ExtraValues = sbTemp.ToString
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a scan reply file of "key=value" lines into a new DiscoveryInfo. It returns False when
    ''' the file is missing or reading fails.
    ''' </summary>
    Public Function ReadScanDataFile(ByVal FileName As String, ByRef DiscInfo As VoipComm.DiscoveryInfo) As Boolean
        Dim srFile As StreamReader = Nothing
        Dim RetVal As Boolean
        Dim LineVal As String, ValStr As String, ValNum As String, CharNdx As Integer
        Dim HasDevType As Boolean

        Try
            RetVal = True
            ' DiscInfo is created before the existence check, so a missing file returns False with
            ' an empty DiscoveryInfo. An exception instead returns Nothing.
            DiscInfo = New VoipComm.DiscoveryInfo(DiscoveryTypes.ScanReply)

            If Not File.Exists(FileName) Then
                RetVal = False
                Exit Try
            End If

            srFile = File.OpenText(FileName)
            While srFile.Peek() <> -1
                ValStr = ""
                ValNum = ""
                LineVal = srFile.ReadLine()

                If LineVal.Length > 0 Then
                    ' The key is everything before the first "=", lowercased but not trimmed.
                    ' "macaddr =x" gives the key "macaddr " and is ignored. A line starting with
                    ' "=" or lacking "=" is skipped.
                    CharNdx = InStr(LineVal, "=")
                    If CharNdx > 1 Then
                        ValStr = LCase(Mid(LineVal, 1, CharNdx - 1))

                        If CharNdx < LineVal.Length Then
                            ValNum = Trim(Mid(LineVal, CharNdx + 1))
                        End If

                        ' Lines with a blank value are skipped, so they never overwrite a value
                        ' set by an earlier line. Unknown keys are ignored, and a repeated key
                        ' keeps its last value.
                        If String.IsNullOrWhiteSpace(ValNum) Then Continue While

                        Select Case ValStr
                            Case "macaddr"
                                DiscInfo.MacNum = ValNum
                            Case "boxname"
                                DiscInfo.BoxName = ValNum
                            Case "devtype"
                                ' Device type values are taken only when IsDigitString accepts
                                ' them; otherwise the line is ignored.
                                If IsDigitString(ValNum) Then
                                    DiscInfo.DevType = CInt(ValNum)
                                    ' devtype fills OrigType only until an origtype line has been
                                    ' read, so origtype wins in either order: "devtype=5" then
                                    ' "origtype=3", or the reverse, both end with DevType 5 and
                                    ' OrigType 3.
                                    If Not HasDevType Then DiscInfo.OrigType = CInt(ValNum)
                                End If
                            Case "origtype"
                                If IsDigitString(ValNum) Then
                                    DiscInfo.OrigType = CInt(ValNum)
                                    HasDevType = True
                                End If
                            Case "ipaddr"
                                DiscInfo.IPAddr = ValNum
                            Case "channels"
                                ' Val reads the leading number and stops at the first non-numeric
                                ' character, so "12abc" gives 12 and "abc" gives 0. A value too
                                ' large for Integer makes CInt throw, which fails the whole read.
                                DiscInfo.Channels = CInt(Val(ValNum))
                            Case "startuprev"
                                DiscInfo.RevString = ValNum
                            Case "versmajor"
                                DiscInfo.SoftwareMajor = CInt(Val(ValNum))
                            Case "versminor"
                                DiscInfo.SoftwareMinor = CInt(Val(ValNum))
                            Case "versbuild"
                                DiscInfo.SoftwareBuild = CInt(Val(ValNum))
                            Case "toolmajor"
                                DiscInfo.ToolVersMajor = CInt(Val(ValNum))
                            Case "toolminor"
                                DiscInfo.ToolVersMinor = CInt(Val(ValNum))
                            Case "platformtag"
                                DiscInfo.PlatformTag = ValNum
                            Case "platformrev"
                                DiscInfo.PlatformRev = ValNum
                            Case "oneway"
                                DiscInfo.OneWayFlag = StringToBool(ValNum)
                            Case "encgroup"
                                ' The encryption group is stored lowercased, unlike the other text
                                ' values, which keep their case.
                                DiscInfo.EncryptGroup = ValNum.ToLower
                        End Select
                    End If
                End If
            End While
        Catch ex As Exception
            DiscInfo = Nothing
            Trace.WriteLine(ex.ToString)
            RetVal = False
        Finally
            ' The reader is closed in Finally so the file is released on success, failure and
            ' exception alike.
            If srFile IsNot Nothing Then
                srFile.Close()
                srFile = Nothing
            End If
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Collects the lowercased first word of each non-comment line of the inetd file into a set of
    ''' daemon names.
    ''' </summary>
    Public Function ReadInetDaemons(ByVal FilePath As String, ByRef KnownDaemons As HashSet(Of String)) As Boolean
        Try
            Dim RetVal As Boolean = True
            Dim Value As String, ndx As Integer, Key As String
            KnownDaemons = New HashSet(Of String)

            Dim FileName As String = DataFiles.GetFileName(VoipFiles.Inetd)
            FileName = Path.Combine(FilePath, FileName)

            ' A missing file is not an error: the method returns True with an empty set.
            If File.Exists(FileName) Then
                Using srStream As StreamReader = File.OpenText(FileName)
                    While srStream.Peek() <> -1
                        Value = srStream.ReadLine()
                        Value = Trim(Value)

                        If String.IsNullOrWhiteSpace(Value) Then Continue While
                        If Value.StartsWith("#") Then Continue While

                        ' The name ends at the first space. "telnetd stream tcp" gives "telnetd".
                        ' A line without a space, or separated only by tabs, adds nothing. The
                        ' HashSet drops duplicates.
                        ndx = InStr(Value, " ")
                        If ndx <= 1 Then Continue While

                        Key = Mid(Value, 1, ndx - 1)
                        Key = Trim(Key.ToLower)
                        KnownDaemons.Add(Key)
                    End While
                End Using
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the inputs, then delegates the parsing to ReadMultiInformaCast for one device.
    ''' </summary>
    Public Function ReadInformaCastServerCfg(ByVal MacNum As String, ByVal FileName As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version,
                                               ByRef MainRec As dbICMain, ByRef ServerRecs As List(Of dbICServer)) As Boolean
        Try
            Dim RetVal As Boolean
            RetVal = True

            ' Both outputs start as Nothing, so every early failure returns them as Nothing.
            MainRec = Nothing
            ServerRecs = Nothing

            If String.IsNullOrWhiteSpace(MacNum) Then
                RetVal = False
                Exit Try
            End If
            If String.IsNullOrWhiteSpace(FileName) Then
                RetVal = False
                Exit Try
            End If
            If Not File.Exists(FileName) Then
                RetVal = False
                Exit Try
            End If

            ' Any failure reported by the multi-file reader is passed on as False. The records it
            ' filled are not cleared here.
            If Not ReadMultiInformaCast(MacNum, FileName, Nothing, DevType, FeatSet, VersObj, MainRec, ServerRecs) Then
                RetVal = False
                Exit Try
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets the "macaddr" item from the factory file in FilePath and returns it passed through
    ''' FixMacForTool.
    ''' </summary>
    Public Function ReadFactoryMac(ByVal FilePath As String, ByRef MacAddr As String) As Boolean
        Dim RetVal As Boolean = True
        MacAddr = String.Empty
        Dim FactoryStr As String = ""

        Try
            Dim FileName As String = DataFiles.GetFileName(VoipFiles.Factory)
            FileName = Path.Combine(FilePath, FileName)
            Dim FoundItem As Boolean

            ' The whole file is read into one string and searched for the key. An unreadable file,
            ' a missing key or a blank value all return False with MacAddr left empty.
            If ReadCompleteFile(FileName, FactoryStr) Then
                Dim GotVal As String = GetItemValue(FactoryStr, "macaddr", FoundItem)
                If Not FoundItem Then RetVal = False : Exit Try

                If String.IsNullOrWhiteSpace(GotVal) Then RetVal = False : Exit Try

                MacAddr = FixMacForTool(GotVal)
            Else
                RetVal = False
                Exit Try
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads only the serial card list, using a clsReadVals set up the same way as in
    ''' ReadAllFilesForVerify but with the channel count given by the caller.
    ''' </summary>
    Public Function ReadActiveSerialCards(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal VersObj As Version,
                                          ByVal NumChannels As Integer, ByRef CardList As List(Of Integer)) As Boolean
        Dim RetVal As Boolean = False

        Try
            Dim ReadVals As New clsFileReader.clsReadVals

            ' The flags are set while the object is unlocked. Setting Locked last fixes the values
            ' before the object is passed to the reader.
            ReadVals.Locked = False
            ReadVals.ChangeDB = False
            ReadVals.MissingOnly = False
            ReadVals.SynchData = False
            ReadVals.UseDefaults = False

            ReadVals.MacNum = MacNum
            ReadVals.Channels = NumChannels
            ReadVals.FilePath = FilePath
            ReadVals.DefaultsPath = GetDefaultsPath(DevType)
            ReadVals.DevType = DevType
            ReadVals.VersObj = VersObj
            ReadVals.Locked = True

            ' CardList comes straight from ReadBaseSerialCards. The result is True only when that
            ' call succeeds.
            If Not ReadBaseSerialCards(ReadVals, CardList, True, True) Then Exit Try

            RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills a dbVerifyInfo for one device from the files in FilePath. When FactoryOnly is set,
    ''' only the factory values are read.
    ''' </summary>
    Public Function ReadAllFilesForVerify(ByVal MacNum As String, ByVal FilePath As String, ByVal IPAddr As String,
                                          ByVal DevType As Integer, ByVal VersObj As Version, ByVal FactoryOnly As Boolean, ByRef VerifyRec As dbVerifyInfo) As Boolean
        Dim RetVal As Boolean
        RetVal = True

        Dim TimeStr As String = ""
        Dim ReadVals As clsFileReader.clsReadVals
        Dim FeatSet As FeatureSet = Nothing
        Dim BaseICData As dbICData = Nothing
        Dim BaseNetwork As dbNetwork = Nothing
        Dim CpuData As dbFileStore = Nothing
        Dim SacRec As dbFileStore = Nothing
        Dim BaseFailover As dbFailover = Nothing
        Dim BaseHWSettings As dbHWSettings = Nothing
        Dim BaseVersInfo As dbVersionInfo = Nothing
        Dim BaseVlan As dbVLAN = Nothing
        Dim BaseWiFi As dbWiFi = Nothing
        Dim EncryptInfo As dbEncryptComms = Nothing
        Dim EncryptFile As dbEncryptComms = Nothing
        Dim VideoDefs As dbVideoSupport = Nothing
        Dim BaseFactoryInfo As dbFactory = Nothing
        Dim BaseToolData As dbToolData = Nothing
        Dim SerialCards As List(Of Integer) = Nothing
        Dim VMInfo As List(Of dbVMInfo) = Nothing
        Dim DevCerts As List(Of dbManagedFile) = Nothing
        Dim KnownDaemons As HashSet(Of String) = Nothing

        Try
            ' VerifyRec is created before any read and is not cleared on failure. A False result
            ' can therefore come with a partly filled record, holding the sections read before the
            ' failing step.
            VerifyRec = New dbVerifyInfo
            VerifyRec.MacNum = MacNum

            ReadVals = New clsReadVals
            ReadVals.Locked = False
            ReadVals.ChangeDB = False
            ReadVals.MissingOnly = False
            ReadVals.SynchData = False
            ReadVals.UseDefaults = False

            ReadVals.MacNum = MacNum
            ReadVals.FilePath = FilePath
            ReadVals.DefaultsPath = GetDefaultsPath(DevType)
            ReadVals.DevType = DevType
            ReadVals.IPAddr = IPAddr
            ReadVals.VersObj = VersObj
            ' The identity fields are locked before the first reader uses the object.
            ReadVals.Locked = True

            If RetVal Then
                If String.IsNullOrWhiteSpace(MacNum) Then RetVal = False : Exit Try

                If Not ReadBaseFactoryInfo(ReadVals, BaseFactoryInfo) Then RetVal = False : Exit Try
                ' The factory file must name the requested device. The case-insensitive comparison
                ' treats "00AABB" and "00aabb" as equal; any other mismatch stops the read.
                If StrComp(MacNum, BaseFactoryInfo.MacNum, CompareMethod.Text) <> 0 Then RetVal = False : Exit Try

                ' The object is briefly unlocked to copy the factory hardware counts. Every later
                ' reader then gets them through ReadVals, which is why the factory file is read
                ' first.
                ReadVals.Locked = False
                ReadVals.PlatformTag = BaseFactoryInfo.PlatformTag
                ReadVals.Channels = BaseFactoryInfo.Channels
                ReadVals.Inputs = BaseFactoryInfo.Inputs
                ReadVals.Relays = BaseFactoryInfo.Relays
                ReadVals.VirtRelays = BaseFactoryInfo.VirtRelays
                ReadVals.AuxInputs = BaseFactoryInfo.AuxInputs
                ReadVals.SerialPorts = BaseFactoryInfo.SerialPorts
                ReadVals.Flashers = BaseFactoryInfo.Flashers
                ReadVals.InputChannels = BaseFactoryInfo.InputChannels
                ReadVals.InputConfig = BaseFactoryInfo.InputConfig
                ReadVals.Locked = True

                VerifyRec.FactoryVals = BaseFactoryInfo
            End If

            ' With FactoryOnly the method leaves the Try with RetVal still True, so the result is
            ' True with only FactoryVals set.
            If FactoryOnly Then Exit Try

            If RetVal Then
                If Not ReadBaseFeatures(ReadVals, FeatSet) Then RetVal = False : Exit Try

                ' The feature set is locked and then shared through ReadVals, so the readers that
                ' follow see the device's features.
                FeatSet.Locked = True
                ReadVals.Locked = False
                ReadVals.FeatSet = FeatSet
                ReadVals.Locked = True

                VerifyRec.FeatSet = FeatSet
            End If

            If RetVal Then
                ' Each following step runs only while RetVal is True, and each failure leaves the
                ' Try at once. Steps run in the order written, and none after the first failure.
                If Not ReadBaseToolData(ReadVals, BaseToolData) Then RetVal = False : Exit Try

                VerifyRec.LastUpdateName = BaseToolData.LastUpdateName
                VerifyRec.LastUpdateTime = BaseToolData.LastUpdateTime
                VerifyRec.ResetRequired = BaseToolData.ResetRequired
                VerifyRec.SecureStamp = BaseToolData.SecureStamp
            End If

            If RetVal Then
                If Not ReadBaseTimeRev(ReadVals, TimeStr) Then RetVal = False : Exit Try

                VerifyRec.TimeRev = TimeStr
            End If

            If RetVal Then
                If Not ReadBaseVersionInfo(ReadVals, BaseVersInfo) Then RetVal = False : Exit Try

                VerifyRec.VersionInfo = BaseVersInfo
            End If

            If RetVal Then
                If Not ReadBaseEncryptInfo(ReadVals, EncryptInfo) Then RetVal = False : Exit Try

                VerifyRec.EncryptActive = EncryptInfo
            End If

            If RetVal Then
                ' One network read fills four sections: network, VLAN, WiFi and the encryption
                ' data taken from the network files.
                If Not ReadBaseNetwork(ReadVals, BaseNetwork, BaseVlan, BaseWiFi, EncryptFile) Then RetVal = False : Exit Try

                VerifyRec.NetVals = BaseNetwork
                VerifyRec.VlanVals = BaseVlan
                VerifyRec.WiFiVals = BaseWiFi
                VerifyRec.EncryptFile = EncryptFile
            End If

            If RetVal Then
                If Not ReadBaseFailover(ReadVals, BaseFailover) Then RetVal = False : Exit Try

                VerifyRec.FailoverVals = BaseFailover
            End If

            If RetVal Then
                If Not ReadBaseVMInfo(ReadVals, VMInfo) Then RetVal = False : Exit Try

                VerifyRec.VMInfo = VMInfo
            End If

            If RetVal Then
                ' Serial cards are read with True, False here, while ReadActiveSerialCards passes
                ' True, True to the same reader.
                If Not ReadBaseSerialCards(ReadVals, SerialCards, True, False) Then RetVal = False : Exit Try

                VerifyRec.SerialCards = SerialCards
            End If

            If RetVal Then
                If Not ReadBaseVideoDefs(ReadVals, VideoDefs) Then RetVal = False : Exit Try

                VerifyRec.VideoVals = VideoDefs
            End If

            If RetVal Then
                If Not ReadBaseICData(ReadVals, BaseICData) Then RetVal = False : Exit Try

                VerifyRec.ICData = BaseICData
            End If

            If RetVal Then
                If Not ReadBaseHWSettings(ReadVals, BaseHWSettings) Then RetVal = False : Exit Try

                VerifyRec.HWSettings = BaseHWSettings
            End If

            If RetVal Then
                If Not ReadBaseSacFile(ReadVals, SacRec) Then RetVal = False : Exit Try

                VerifyRec.SacRec = SacRec
            End If

            If RetVal Then
                If Not ReadBaseCpuInfo(ReadVals, CpuData) Then RetVal = False : Exit Try

                VerifyRec.CpuInfo = CpuData
            End If

            If RetVal Then
                If Not ReadBaseDevCerts(ReadVals, DevCerts) Then RetVal = False : Exit Try

                VerifyRec.DevCerts = DevCerts
            End If

            If RetVal Then
                ' A missing inetd file still succeeds here, because ReadInetDaemons returns True
                ' with an empty set.
                If Not ReadInetDaemons(FilePath, KnownDaemons) Then RetVal = False : Exit Try

                ' An empty daemon set is not stored, so VerifyRec.KnownDaemons keeps whatever
                ' value it had before.
                If KnownDaemons IsNot Nothing AndAlso KnownDaemons.Count > 0 Then
                    VerifyRec.KnownDaemons = KnownDaemons
                End If
            End If
        Catch ex As Exception
            ' An exception returns False but keeps whatever VerifyRec already holds.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

        Return RetVal
    End Function

End Class
