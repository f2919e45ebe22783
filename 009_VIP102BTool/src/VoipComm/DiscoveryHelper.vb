' Turns discovery messages into DiscoveryInfo objects and turns those into dbBox device records,
' with one method for the reverse direction. Each of the three parsers reads a string array
' strictly by position, so the meaning of a value depends only on its index. BuildBoxFromInfo then
' takes a scan reply or VIP beacon result and fills a new dbBox. It uses per-device-type rules
' from DEVINFO to set the channels, box and host names, secure-comm flag, scan state and comm
' state. BuildScanReplyFromBox copies a stored box back into a scan-reply DiscoveryInfo. Every
' method is Shared and keeps no state between calls. Each one traps any exception, writes it to
' Trace and returns Nothing.
Namespace VoipComm
''' <summary>
''' Holds no fields, so its methods can be called in any order and from any caller without setup.
''' </summary>
Friend Class DiscoveryHelper

#Region "  Public Constants  "
    Public Const NUM_ITEMS_SCAN_REPLY As Integer = 9
    Public Const NUM_ITEMS_VIP_BEACON As Integer = 15
    ''' <summary>
    ''' Matches the eight positions, 0 through 7, that GetToolBeaconInfo reads.
    ''' </summary>
    Public Const NUM_ITEMS_TOOL_BEACON As Integer = 8
#End Region

#Region "  Public Functions  "
    '********************************************************************************
    'BuildBoxFromInfo: Builds dbBox object from discovery info
    '********************************************************************************
    Public Shared Function BuildBoxFromInfo(ByVal DiscInfo As DiscoveryInfo, ByVal IgnoreDevice As Boolean, _
                                            ByVal WasRecovered As Boolean, ByVal UseDefaults As Boolean, _
                                            ByVal UseSecureComm As Boolean) As VoipDataAccess.DataItems.dbBox
        ' Stays Nothing, and is returned as Nothing, unless the info is a ScanReply or VIPBeacon
        ' with a non-blank MAC and a device type DEVINFO accepts. A ToolBeacon result therefore
        ' never yields a box.
        Dim Box As VoipDataAccess.DataItems.dbBox = Nothing
        Dim RetStr As String = ""
        Dim NewHostName As String = ""
        Dim MacNum As String
        Dim DevType As Integer
        Dim Channels As Integer
        Dim MaxLen As Integer
        Dim BoxVersion As System.Version
        Dim ScanVersion As System.Version

        Try
            If (Not (DiscInfo Is Nothing)) Then
                With DiscInfo
                    Select Case .DiscType
                        Case CommEnums.DiscoveryTypes.ScanReply, CommEnums.DiscoveryTypes.VIPBeacon

                            '#034: 2.1, 2.2 - Use group encryption, use default age if created new
                            MacNum = DiscInfo.MacNum
                            DevType = DiscInfo.DevType
                            ' Both tests must pass before DEVINFO(DevType) is indexed below. An
                            ' unknown type is rejected here rather than failing inside the lookup.
                            If (Not String.IsNullOrWhiteSpace(MacNum)) AndAlso (DEVINFO.IsValidDevice(DevType)) Then
                                '\\20150806 - clear channels if it should be ignored
                                If (DEVINFO(DevType).IgnoresPropVals) Then
                                    Channels = 0
                                Else
                                    Channels = DiscInfo.Channels
                                End If

                                ' BoxVersion supplies the box's software and replace fields and
                                ' drives the SeparateHost feature test. ScanVersion supplies the
                                ' tool version fields and the StateToolOld check further down.
                                BoxVersion = .GetVersion()
                                ScanVersion = .GetToolVersion()
                                RetStr = DiscInfo.BoxName
                                ' Three outcomes are possible. Without the SeparateHost feature at
                                ' this box version, the reported name is kept as is and also
                                ' becomes the host name. With the feature and BoxNameAsHost set,
                                ' the name is kept but the host name is blank. With the feature
                                ' and without BoxNameAsHost, the host name is blank and the name
                                ' is passed through FixStringForTool and cut to the type's length
                                ' limit.
                                If (Not DEVINFO(DevType).SeparateHost.HasFeature(BoxVersion)) Then
                                    NewHostName = RetStr
                                Else
                                    NewHostName = ""
                                    If (Not (DEVINFO(DevType).BoxNameAsHost)) Then
                                        RetStr = modUtility.FixStringForTool(RetStr)
                                        MaxLen = DEVINFO(DevType).BoxNameLen
                                        If (RetStr.Length > MaxLen) Then
                                            ' Mid is 1-based, so this keeps the first MaxLen
                                            ' characters. For example, with MaxLen 16 a
                                            ' 20-character name keeps characters 1 to 16. Trim
                                            ' then removes any spaces left at either end, so the
                                            ' stored name can be shorter than MaxLen.
                                            RetStr = Trim(Mid(RetStr, 1, MaxLen))
                                        End If
                                    End If
                                End If
                                ' A new record is built on every call. Nothing is read from an
                                ' existing database row, so any earlier settings for this MAC are
                                ' not merged here.
                                Box = New VoipDataAccess.DataItems.dbBox

                                Box.MacNum = MacNum
                                Box.IPAddr = DiscInfo.IPAddr
                                Box.BoxName = RetStr
                                Box.Model = ""                                                                       'update later
                                Box.DevType = DevType
                                ' A negative or unrecognised original type falls back to the
                                ' current type. For example, OrigType -1 with DevType 5 stores 5
                                ' in both fields.
                                If ((DiscInfo.OrigType >= 0) AndAlso (DEVINFO.IsValidDevice(DiscInfo.OrigType))) Then
                                    Box.OrigType = DiscInfo.OrigType
                                Else
                                    Box.OrigType = DevType
                                End If
                                Box.Channels = Channels
                                ' The count fields are zeroed because discovery messages carry
                                ' none of them. Only Channels comes from the message.
                                Box.Inputs = 0
                                Box.Relays = 0
                                Box.VirtRelays = 0
                                Box.AuxInputs = 0
                                Box.SerialPorts = 0
                                Box.Flashers = 0
                                Box.InputChannels = 0
                                Box.InputConfig = 255
                                Box.SoftwareMajor = BoxVersion.Major
                                Box.SoftwareMinor = BoxVersion.Minor
                                Box.SoftwareBuild = BoxVersion.Build
                                ' The replace version starts equal to the running software
                                ' version, so a freshly scanned box shows no pending replacement.
                                Box.ReplaceMajor = BoxVersion.Major
                                Box.ReplaceMinor = BoxVersion.Minor
                                Box.ReplaceBuild = BoxVersion.Build
                                Box.ToolVersMajor = ScanVersion.Major
                                Box.ToolVersMinor = ScanVersion.Minor
                                Box.WasVerified = True                                                              'set by command, not here
                                Box.WasReplaced = False
                                Box.WasRecovered = WasRecovered
                                Box.UpdateRequired = False
                                Box.ResetRequired = False
                                Box.FirmSuggest = False
                                Box.JustScanned = True
                                Box.UseDefaults = UseDefaults
                                Box.HasDefaultGroup = False
                                Box.LastUpdateName = ""
                                Box.LastUpdateTime = ""
                                Box.SecureStamp = ""
                                ' The dial code length comes from the program-wide
                                ' CURRENT_CODE_LENGTH, not from anything the device reported.
                                Box.DialCodeLength = CURRENT_CODE_LENGTH
                                Box.StartupRev = DiscInfo.RevString
                                ' StartupRev and ReplaceStartup both start from the revision
                                ' string in the message.
                                Box.ReplaceStartup = DiscInfo.RevString                                            'update later
                                Box.PlatformRev = DiscInfo.PlatformRev
                                Box.PlatformTag = DiscInfo.PlatformTag
                                Box.FirmwareTag = ""
                                Box.HostName = NewHostName
                                Box.DomainName = ""                                                                 'set during login
                                Box.OneWayFlag = DiscInfo.OneWayFlag
                                Box.UseSecure = False                                                               'set during login
                                Box.AskedUnsecure = False
                                Box.TimeRev = ""
                                ' The encryption group is whatever the parser stored from the
                                ' "groupid" extension value, already lowercased there.
                                Box.EncryptGroup = DiscInfo.EncryptGroup

                                ' Scan state is chosen in a fixed order: an ignored device gets
                                ' StateIgnored and keeps UseSecure False. Otherwise a failed
                                ' tool-version check wins over show-only, show-only wins over
                                ' needing firmware, and only a device that passes all three is
                                ' StateVersOK. Reordering these tests changes which state a device that
                                ' matches several of them ends up with.
                                If (IgnoreDevice) Then
                                    Box.ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateIgnored
                                Else
                                    ' A device type that requires secure comm for this platform
                                    ' tag is forced to True, overriding the caller's
                                    ' UseSecureComm. Only other types take the caller's value.
                                    If (DEVINFO(DevType).AlwaysSecureComm(Box.PlatformTag)) Then
                                        Box.UseSecure = True
                                    Else
                                        Box.UseSecure = UseSecureComm
                                    End If

                                    ' This check comes first, so a show-only device or one that
                                    ' needs firmware still reports StateToolOld when the scan
                                    ' tool version it reports fails against WhoAmIVers.
                                    If (Not (VoipDeviceInfo.VersFuncs.MeetsVersion(WhoAmIVers, ScanVersion, False))) Then
                                        Box.ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateToolOld
                                    Else
                                        If (DEVINFO(DevType).ShowOnly) Then
                                            Box.ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateShowOnly
                                        Else
                                            If (DEVINFO(DevType).NeedsFirmware) Then
                                                Box.ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateNeedsFirmware
                                            Else
                                                Box.ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateVersOK
                                            End If
                                        End If
                                    End If
                                End If
                                ' Reads the ScanState chosen just above, so it has to stay after
                                ' that block. The state is converted back to the ScanStates enum
                                ' for GetCommState, and the result is stored as an Integer.
                                Box.CommState = CInt(DEVINFO.GetCommState(DevType, Box.PlatformTag, _
                                        CType(Box.ScanState, VoipDeviceInfo.DeviceEnums.ScanStates), Nothing))
                            End If
                    End Select
                End With
            End If

            ' Reaching this point with Box still Nothing means the input was rejected rather than
            ' failing. Callers see the same Nothing in both cases.
            Return Box
        Catch ex As Exception
            ' Any exception, such as one raised while building a version or looking up DEVINFO, is
            ' only traced. The caller gets Nothing instead of a partly filled box.
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function
    '********************************************************************************
    'BuildScanReplyFromBox: Builds DiscoveryInfo object from Voip Box record
    '********************************************************************************
    Public Shared Function BuildScanReplyFromBox(ByVal BoxRec As VoipDataAccess.DataItems.dbBox) As DiscoveryInfo
        ' Marks the result as a ScanReply, so BuildBoxFromInfo accepts it again. NetMask, Gateway,
        ' SetupPort, SetupMcast, DebugIP and CommType are not copied and keep whatever
        ' DiscoveryInfo's constructor gives them.
        Dim DiscInfo As DiscoveryInfo = Nothing

        Try
            ' A Nothing record produces a Nothing result without raising an error.
            If (Not (BoxRec Is Nothing)) Then
                DiscInfo = New DiscoveryInfo(CommEnums.DiscoveryTypes.ScanReply)
                DiscInfo.MacNum = BoxRec.MacNum
                DiscInfo.BoxName = BoxRec.BoxName
                DiscInfo.DevType = BoxRec.DevType
                DiscInfo.OrigType = BoxRec.OrigType
                DiscInfo.IPAddr = BoxRec.IPAddr
                DiscInfo.Channels = BoxRec.Channels
                ' The box's StartupRev goes back into RevString, the field BuildBoxFromInfo reads
                ' it from, so the revision survives a round trip.
                DiscInfo.RevString = BoxRec.StartupRev
                DiscInfo.SoftwareMajor = BoxRec.SoftwareMajor
                DiscInfo.SoftwareMinor = BoxRec.SoftwareMinor
                DiscInfo.SoftwareBuild = BoxRec.SoftwareBuild
                DiscInfo.ToolVersMajor = BoxRec.ToolVersMajor
                DiscInfo.ToolVersMinor = BoxRec.ToolVersMinor
                DiscInfo.PlatformTag = BoxRec.PlatformTag
                DiscInfo.PlatformRev = BoxRec.PlatformRev
                DiscInfo.OneWayFlag = BoxRec.OneWayFlag
                DiscInfo.EncryptGroup = BoxRec.EncryptGroup
            End If

            Return DiscInfo
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function
    '********************************************************************************
    'GetDeviceBeaconInfo: Constructs device beacom info from passed in values
    '********************************************************************************
    Public Shared Function GetDeviceBeaconInfo(ByVal DataValues() As String, _
                                               ByVal ExtValues As Dictionary(Of String, String)) As DiscoveryInfo
        ' Parses a device beacon by position. Index 0 is the comm type and index 7 is the MAC, so
        ' every field here sits one place later than in GetScanReplyInfo.
        Dim DiscInfo As DiscoveryInfo = Nothing
        Dim ndx As Integer
        Dim CurrStr As String

        Try
            ' A Nothing or empty array returns Nothing rather than an empty DiscoveryInfo.
            If ((Not (DataValues Is Nothing)) AndAlso (DataValues.Length > 0)) Then
                DiscInfo = New DiscoveryInfo(CommEnums.DiscoveryTypes.VIPBeacon)
                ' A short array fills only its leading fields and leaves the rest at their
                ' defaults. For example, 12 values set everything up to NetMask at index 11. Index
                ' 20 and beyond reach Case Else and end the loop, so extra trailing values are
                ' ignored.
                For ndx = 0 To DataValues.GetUpperBound(0)
                    CurrStr = Trim(DataValues(ndx))
                    Select Case ndx
                        Case 0
                            ' The comm type is set only when IsDigitString accepts the text.
                            ' Otherwise it keeps the constructor's value instead of becoming 0.
                            If (IsDigitString(CurrStr)) Then
                                DiscInfo.CommType = CType(CInt(CurrStr), CommEnums.BeaconCommTypes)
                            End If
                        Case 1 : DiscInfo.IPAddr = CurrStr
                        Case 2 : DiscInfo.BoxName = CurrStr
                        Case 3
                            ' DevType and OrigType come from the same field, so a parsed beacon
                            ' always starts with the two equal.
                            If (IsDigitString(CurrStr)) Then
                                DiscInfo.DevType = CInt(CurrStr)
                                DiscInfo.OrigType = CInt(CurrStr)
                            End If
                        ' Val reads only the leading number, so "12abc" gives 12 and "" or "abc"
                        ' gives 0. CInt then rounds, so "2.5" gives 2. A value too large for
                        ' Integer throws, and the whole call returns Nothing.
                        Case 4 : DiscInfo.Channels = CInt(Val(CurrStr))
                        Case 5 : DiscInfo.SoftwareMajor = CInt(Val(CurrStr))
                        Case 6 : DiscInfo.SoftwareMinor = CInt(Val(CurrStr))
                        Case 7 : DiscInfo.MacNum = CurrStr
                        Case 8 : DiscInfo.ToolVersMajor = CInt(Val(CurrStr))
                        Case 9 : DiscInfo.ToolVersMinor = CInt(Val(CurrStr))
                        Case 10 : DiscInfo.RevString = CurrStr
                        Case 11 : DiscInfo.NetMask = CurrStr
                        Case 12 : DiscInfo.Gateway = CurrStr
                        Case 13 : DiscInfo.SetupPort = CInt(Val(CurrStr))
                        Case 14 : DiscInfo.SetupMcast = CurrStr
                        Case 15 : DiscInfo.PlatformRev = CurrStr
                        Case 16 : DiscInfo.DebugIP = CurrStr
                        Case 17 : DiscInfo.SoftwareBuild = CInt(Val(CurrStr))
                        Case 18 : DiscInfo.PlatformTag = CurrStr
                        ' The one-way flag goes through StringToBool rather than Val.
                        Case 19 : DiscInfo.OneWayFlag = StringToBool(CurrStr)
                        Case Else
                            Exit For
                    End Select
                Next ndx

                '#034: 2.1 - Use group encryption
                If ((Not (ExtValues Is Nothing)) AndAlso (ExtValues.Count > 0)) Then
                    CurrStr = String.Empty
                    If (ExtValues.TryGetValue("groupid", CurrStr)) Then
                        DiscInfo.EncryptGroup = CurrStr.ToLower
                    End If
                End If
            End If

            Return DiscInfo
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function
    '********************************************************************************
    'GetScanReplyInfo: Constructss scan reply info from passed in values
    '********************************************************************************
    Public Shared Function GetScanReplyInfo(ByVal DataValues() As String, _
                                            ByVal ExtValues As Dictionary(Of String, String)) As DiscoveryInfo
        ' Parses a scan reply by position. It has no comm-type field, so IP is at index 0 and the
        ' MAC at index 6. It has no network, setup or debug fields, and reading stops after index
        ' 13.
        Dim DiscInfo As DiscoveryInfo = Nothing
        Dim ndx As Integer
        Dim CurrStr As String

        Try
            ' A Nothing or empty array returns Nothing.
            If ((Not (DataValues Is Nothing)) AndAlso (DataValues.Length > 0)) Then
                DiscInfo = New DiscoveryInfo(CommEnums.DiscoveryTypes.ScanReply)
                For ndx = 0 To DataValues.GetUpperBound(0)
                    CurrStr = Trim(DataValues(ndx))
                    Select Case ndx
                        Case 0 : DiscInfo.IPAddr = CurrStr
                        Case 1 : DiscInfo.BoxName = CurrStr
                        Case 2
                            ' As in the beacon parser, a non-numeric type field leaves both
                            ' DevType and OrigType at their defaults. BuildBoxFromInfo will then
                            ' reject the info unless that default is a valid device.
                            If (IsDigitString(CurrStr)) Then
                                DiscInfo.DevType = CInt(CurrStr)
                                DiscInfo.OrigType = CInt(CurrStr)
                            End If
                        ' The same Val and CInt behaviour applies to every numeric field here, and
                        ' an out-of-range value makes the whole call return Nothing.
                        Case 3 : DiscInfo.Channels = CInt(Val(CurrStr))
                        Case 4 : DiscInfo.SoftwareMajor = CInt(Val(CurrStr))
                        Case 5 : DiscInfo.SoftwareMinor = CInt(Val(CurrStr))
                        Case 6 : DiscInfo.MacNum = CurrStr
                        Case 7 : DiscInfo.ToolVersMajor = CInt(Val(CurrStr))
                        Case 8 : DiscInfo.ToolVersMinor = CInt(Val(CurrStr))
                        Case 9 : DiscInfo.RevString = CurrStr
                        Case 10 : DiscInfo.PlatformRev = CurrStr
                        Case 11 : DiscInfo.SoftwareBuild = CInt(Val(CurrStr))
                        Case 12 : DiscInfo.PlatformTag = CurrStr
                        ' Index 13 is the last one read. Any further value reaches Case Else and
                        ' ends the loop.
                        Case 13 : DiscInfo.OneWayFlag = StringToBool(CurrStr)
                        Case Else
                            Exit For
                    End Select
                Next ndx

                '#034: 2.1 - Use group encryption
                If ((Not (ExtValues Is Nothing)) AndAlso (ExtValues.Count > 0)) Then
                    CurrStr = String.Empty
                    If (ExtValues.TryGetValue("groupid", CurrStr)) Then
                        DiscInfo.EncryptGroup = CurrStr.ToLower
                    End If
                End If
            End If

            Return DiscInfo
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function
    '********************************************************************************
    'GetToolBeaconInfo: Constructs tool beacon info from passed in values
    '********************************************************************************
    Public Shared Function GetToolBeaconInfo(ByVal DataValues() As String) As DiscoveryInfo
        ' Parses a tool beacon, which has only eight positions and no extension values. It sets no
        ' device type, MAC or channels, so it cannot be passed to BuildBoxFromInfo to make a box.
        Dim DiscInfo As DiscoveryInfo = Nothing
        Dim ndx As Integer
        Dim CurrStr As String

        Try
            ' A Nothing or empty array returns Nothing.
            If ((Not (DataValues Is Nothing)) AndAlso (DataValues.Length > 0)) Then
                DiscInfo = New DiscoveryInfo(CommEnums.DiscoveryTypes.ToolBeacon)
                For ndx = 0 To DataValues.GetUpperBound(0)
                    CurrStr = Trim(DataValues(ndx))
                    Select Case ndx
                        Case 0
                            ' Only numeric text is converted to a comm type. Anything else leaves
                            ' the default in place.
                            If (IsDigitString(CurrStr)) Then
                                DiscInfo.CommType = CType(CInt(CurrStr), CommEnums.BeaconCommTypes)
                            End If
                        Case 1 : DiscInfo.IPAddr = CurrStr
                        Case 2 : DiscInfo.BoxName = CurrStr
                        ' Only major and minor software numbers are present, so SoftwareBuild
                        ' keeps its default for this message kind.
                        Case 3 : DiscInfo.SoftwareMajor = CInt(Val(CurrStr))
                        Case 4 : DiscInfo.SoftwareMinor = CInt(Val(CurrStr))
                        Case 5 : DiscInfo.RevString = CurrStr
                        ' Val and CInt apply here too. A blank port becomes 0, and an out-of-range
                        ' one makes the call return Nothing.
                        Case 6 : DiscInfo.SetupPort = CInt(Val(CurrStr))
                        Case 7 : DiscInfo.SetupMcast = CurrStr
                        Case Else
                            Exit For
                    End Select
                Next ndx
            End If

            Return DiscInfo
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function
#End Region

End Class
End Namespace
