' Reads the per-device text files for SIP address lists, router inputs and outputs, and video
' definitions and configuration, and turns each into data-layer records. Each reader takes the
' same path. It creates its ByRef result first, resolves the file through DataFiles.GetFileName
' and GetFullPath with the shared clsReadVals, and returns False if the file is absent. It then
' scans the file line by line and keeps only lines that pass its checks. The router-output and
' video readers drop repeats through HashSet keys, so the first occurrence wins. Any exception is
' written to Trace and makes the result False, and the reader is closed in Finally.
Imports System.IO
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileReader

#Region "MultiSIP file"
    ''' <summary>
    ''' Builds ListRecs from the SIP list file: sections headed [MacNum=...] followed by
    ''' comma-separated entries of item type, channel, base address, proxy address and description.
    ''' Data lines count only once a header has supplied a MAC. Lines before the first header, or
    ''' under a header that is not MacNum=, are skipped without any flag. Returns False only when
    ''' the file is missing or reading throws; rejected entries inside a section set
    ''' ReadVals.NeedsUpdate instead.
    ''' </summary>
    Private Function ReadMultiSIPAddressList(ByRef ReadVals As clsReadVals, ByRef ListRecs As List(Of dbSIPAddressList)) As Boolean
        ' Stored in every record's MacNum; the MAC taken from the section header goes into ItemMac
        ' instead.
        Const msNotApplic As String = "00-00-00-00-00-00"
        Dim sBaseFileName As String
        Dim sFileName As String
        Dim sMacAddr As String = ""
        Dim blnValid As Boolean
        Dim sLine As String
        Dim sSplits() As String
        Dim lItemType As Integer
        Dim lChannel As Integer
        Dim sBaseAddress As String = ""
        Dim sProxyAddress As String = ""
        Dim sDescr As String = ""
        Dim oStreamReader As StreamReader = Nothing
        Dim oSIPAddrList As dbSIPAddressList

        Try
            'Default to success
            ReadMultiSIPAddressList = True

            ' The list is created before the existence check. The caller therefore gets an empty
            ' list rather than Nothing even when False is returned, and keeps the records parsed
            ' so far if a later line throws.
            ListRecs = New List(Of dbSIPAddressList)

            'get the base file name
            sBaseFileName = DataFiles.GetFileName(VoipFiles.SIPList)

            'and the full path of the file
            sFileName = GetFullPath(ReadVals, sBaseFileName)

            'now, see if the file exists
            If Not File.Exists(sFileName) Then
                'no info
                ReadMultiSIPAddressList = False
                Exit Function
            End If

            oStreamReader = File.OpenText(sFileName)

            'read SIP file info
            Do While oStreamReader.Peek <> -1
                blnValid = False
                sLine = oStreamReader.ReadLine

                ' Blank lines are skipped outright and do not end the current section.
                If sLine.Length > 0 Then
                    If sLine.StartsWith("[") Then
                        'start of a record
                        sMacAddr = ""
                        ' Any header clears the current MAC first, so a header that is not MacNum=
                        ' stops later data lines from being used until the next valid header. Mid
                        ' from position 2 drops the leading bracket.
                        sLine = Mid(sLine, 2)

                        If sLine.Length > 0 Then
                            'see if it ends in "]"
                            If InStrRev(sLine, "]") = Len(sLine) Then
                                ' The closing bracket is dropped only when it is the final
                                ' character of the line.
                                sLine = Mid(sLine, 1, Len(sLine) - 1)
                            End If

                            ' The header must begin with MacNum= right after the bracket.
                            ' Everything after the first = becomes the MAC, e.g. [MacNum=M] gives
                            ' M, which is then passed through FixMacForTool.
                            If InStr(sLine, "MacNum=") = 1 Then
                                sMacAddr = Mid(sLine, InStr(sLine, "=") + 1)
                                sMacAddr = FixMacForTool(sMacAddr)
                            End If
                        End If
                    ElseIf Len(sMacAddr) > 0 Then
                        'must be stuff for the record
                        blnValid = False
                        sSplits = Nothing
                        ' A line with fewer than five fields is rejected and fields past the fifth
                        ' are ignored, so a description containing a comma keeps only its first
                        ' piece.
                        sSplits = Split(sLine, ",")
                        If sSplits.Length >= 5 Then
                            ' Val reads the leading number and yields 0 for non-numeric text, so a
                            ' garbled type field becomes type 0. CInt throws on values outside
                            ' Integer range, which ends the whole read through the Catch.
                            lItemType = CInt(Val(sSplits(0)))
                            lChannel = CInt(Val(sSplits(1)))
                            sBaseAddress = Trim(sSplits(2))
                            sProxyAddress = Trim(sSplits(3))
                            sDescr = Trim(sSplits(4))

                            ' And binds tighter than Or here, so type 0 is accepted on any channel
                            ' while type 1 needs channel SIP_TRUNK_CHANNEL; type 1 on another
                            ' channel fails. Both addresses must be non-empty after trimming.
                            If (lItemType = 0) Or (lItemType = 1) And (lChannel = SIP_TRUNK_CHANNEL) Then
                                If (Len(sBaseAddress) > 0) And (Len(sProxyAddress) > 0) Then
                                    blnValid = True
                                End If
                            End If
                        End If

                        ' A rejected line inside a section is not stored and sets
                        ' ReadVals.NeedsUpdate, so the caller can see that at least one entry was
                        ' dropped.
                        If Not blnValid Then
                            ReadVals.NeedsUpdate = True
                        Else
                            oSIPAddrList = New dbSIPAddressList
                            oSIPAddrList.MacNum = msNotApplic
                            oSIPAddrList.ItemMac = sMacAddr
                            oSIPAddrList.ItemType = lItemType
                            oSIPAddrList.Channel = lChannel
                            oSIPAddrList.BaseAddress = sBaseAddress
                            oSIPAddrList.ProxyAddress = sProxyAddress
                            oSIPAddrList.Description = sDescr

                            ListRecs.Add(oSIPAddrList)
                        End If
                    End If
                End If
            Loop

            ' Closed and cleared here so the Finally block does nothing more on the normal path;
            ' Finally handles the exception path.
            oStreamReader.Close()
            oStreamReader = Nothing
        Catch ex As Exception
            ' The exception is only traced; ListRecs keeps whatever was added before the failure.
            Trace.WriteLine(ex.ToString)
            ReadMultiSIPAddressList = False
        Finally
            If oStreamReader IsNot Nothing Then
                oStreamReader.Close()
                oStreamReader = Nothing
            End If
        End Try

    End Function

#End Region

#Region "MultiRouter File"
    ''' <summary>
    ''' Reads router input sections from an INI-style file: each header with an all-digit name such
    ''' as [3] starts a record, and name=value lines fill it. A record is committed when the next
    ''' header, an [END] line or end of file closes it. It is kept only if it has a non-empty
    ''' address, a positive port and an output list of 0 or more. Kept records get InputID 1, 2, 3
    ''' in file order, counting only accepted sections, so the bracketed numbers themselves are not
    ''' stored.
    ''' </summary>
    Private Function ReadMultiRouterInputs(ByRef ReadVals As clsReadVals, ByRef InputRecs As List(Of dbRouterInput)) As Boolean
        Dim sBaseFileName As String
        Dim sFileName As String
        Dim oStreamReader As StreamReader = Nothing
        Dim sMacAddr As String
        Dim lInputID As Integer
        Dim oRtrInput As dbRouterInput = Nothing
        Dim blnEOF As Boolean
        Dim sLine As String
        Dim sName As String
        Dim sValue As String
        Dim lOpenBk As Integer
        Dim blnIsSectionStart As Boolean
        Dim blnIsSectionEnd As Boolean

        Try
            'Default to success
            ReadMultiRouterInputs = True

            ' Every input record is stamped with the device MAC from ReadVals rather than anything
            ' in the file.
            sMacAddr = ReadVals.MacNum
            InputRecs = New List(Of dbRouterInput)
            ' Counter for accepted sections only; it advances after each add.
            lInputID = 1
            'get the base file name
            sBaseFileName = DataFiles.GetFileName(VoipFiles.RouterInputs)

            'and the full path of the file
            sFileName = GetFullPath(ReadVals, sBaseFileName)

            'now, see if the file exists
            If Not File.Exists(sFileName) Then
                'no info
                ReadMultiRouterInputs = False
                Exit Function
            End If

            'initialize and read
            blnEOF = False

            oStreamReader = File.OpenText(sFileName)
            ' Each pass first decides whether the line ends the current section, then commits it,
            ' then starts a new record or applies a setting. That order lets one header both
            ' commit the previous record and open the next.
            While blnEOF = False
                sName = ""
                sValue = ""
                sLine = ""
                blnIsSectionStart = False
                blnIsSectionEnd = False
                'read a line
                If oStreamReader.Peek = -1 Then
                    ' End of file counts as a section end, so the last record is committed even
                    ' without an [END] line.
                    blnEOF = True
                    blnIsSectionEnd = True
                Else
                    sLine = oStreamReader.ReadLine
                    'if line is section header, something is missing
                    If sLine.Length > 0 Then
                        If sLine.StartsWith("[") Then
                            ' Every bracketed line closes the current section, including headers
                            ' that are not numeric. After such a header no record is open, so its
                            ' settings lines are ignored.
                            blnIsSectionEnd = True

                            ' [END] in any letter case, with surrounding spaces, stops reading;
                            ' lines after it are never read.
                            If Trim(UCase(sLine)) = "[END]" Then
                                blnEOF = True
                            Else
                                ' Position of the first ]; it must exceed 2 so at least one
                                ' character lies between the brackets, which rules out [].
                                lOpenBk = InStr(sLine, "]")

                                If lOpenBk > 2 Then
                                    ' Takes the text between the brackets: for [12] the position
                                    ' is 4 and Mid(sLine, 2, 2) gives 12.
                                    sName = Mid(sLine, 2, lOpenBk - 2)

                                    If AllDigits(sName) Then
                                        blnIsSectionStart = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If blnIsSectionEnd Then
                    'this could be the end of a section, so check and add as needed
                    If oRtrInput IsNot Nothing Then
                        ' A section is discarded silently if it lacks an addr, has a port of 0 or
                        ' non-numeric, or its outputlist never got a valid value and is still -1.
                        ' A discarded section does not consume an InputID.
                        If (oRtrInput.Addr.Length > 0) And (oRtrInput.Port > 0) And (oRtrInput.OutputList >= 0) Then
                            oRtrInput.InputID = lInputID
                            InputRecs.Add(oRtrInput)
                            lInputID += 1
                        End If

                        ' Cleared so settings lines after a non-numeric header or [END] have no
                        ' record to land on.
                        oRtrInput = Nothing

                    End If
                End If

                If blnEOF = True Then
                    'exit this pass
                    Exit While
                Else
                    If blnIsSectionStart = True Then
                        'start of a section - just create the new record
                        oRtrInput = New dbRouterInput
                        ' Defaults apply when the section omits the key: no output list and no
                        ' white list (-1), and a multicast TTL of 64.
                        oRtrInput.MacNum = sMacAddr
                        oRtrInput.OutputList = -1
                        oRtrInput.WhiteList = -1
                        oRtrInput.MCastTTL = 64
                    Else
                        'something else
                        If oRtrInput IsNot Nothing Then
                            'some setting
                            lOpenBk = InStr(sLine, "=")

                            ' Lines without =, or starting with =, are ignored. The key is
                            ' lowercased for the Select, and the value is trimmed and stays empty
                            ' when = is the last character.
                            If lOpenBk > 1 Then
                                sName = LCase(Mid(sLine, 1, lOpenBk - 1))

                                If lOpenBk < Len(sLine) Then
                                    sValue = Trim(Mid(sLine, lOpenBk + 1))
                                End If

                                Select Case sName
                                    Case "mcast"
                                        ' Any numeric value other than zero turns multicast on;
                                        ' text Val cannot read counts as 0, which is off.
                                        oRtrInput.MCast = (CDbl(Val(sValue)) <> 0)
                                    Case "addr"
                                        oRtrInput.Addr = sValue
                                    Case "port"
                                        ' Val keeps only the leading number, so 5004x becomes
                                        ' 5004, and a non-numeric port becomes 0, which later
                                        ' fails the acceptance test.
                                        oRtrInput.Port = CInt(Val(sValue))
                                    Case "whitelist"
                                        ' An empty value leaves the -1 default; otherwise Val is
                                        ' applied without a digit check.
                                        If sValue.Length > 0 Then
                                            oRtrInput.WhiteList = CInt(Val(sValue))
                                        End If
                                    Case "outputlist"
                                        ' Only a value AllDigits accepts replaces the -1 default.
                                        ' Anything else leaves it, and the section is then dropped
                                        ' at commit.
                                        If (sValue.Length > 0) AndAlso AllDigits(sValue) Then
                                            oRtrInput.OutputList = CInt(Val(sValue))
                                        End If
                                    Case "mcastttl"
                                        If sValue.Length > 0 Then
                                            ' An empty value keeps the TTL of 64.
                                            oRtrInput.MCastTTL = CInt(Val(sValue))
                                        End If
                                End Select
                            End If
                        End If

                    End If

                End If

            End While

        Catch ex As Exception
            ' The exception is traced and False returned; records committed before the failure
            ' stay in InputRecs, while the open section is lost.
            Trace.WriteLine(ex.ToString)
            ReadMultiRouterInputs = False
        Finally
            If oStreamReader IsNot Nothing Then
                oStreamReader.Close()
                oStreamReader = Nothing
            End If
        End Try

    End Function
    Private Function ReadMultiRouterOutputs(ByRef ReadVals As clsReadVals, ByRef OutputRecs As List(Of dbRouterOutput)) As Boolean
        Dim sBaseFileName As String
        Dim sFileName As String
        Dim oStreamReader As StreamReader = Nothing
        Dim oRouterOut As dbRouterOutput = Nothing
        Dim sMacAddr As String
        Dim sLine As String
        Dim lOutputID As Integer
        Dim lOutputList As Integer
        Dim sAddr As String
        Dim lPort As Integer
        Dim sSortKey As String
        Dim sSplits() As String
        ' Last OutputID handed out for each output list number.
        Dim oOutputListID As Dictionary(Of Integer, Integer)
        ' Keys already emitted, in the form list;address;port.
        Dim oSortedList As HashSet(Of String) = Nothing

        Try
            'Default to success
            ReadMultiRouterOutputs = True

            OutputRecs = New List(Of dbRouterOutput)

            oOutputListID = New Dictionary(Of Integer, Integer)

            sMacAddr = ReadVals.MacNum

            'get the base file name
            sBaseFileName = DataFiles.GetFileName(VoipFiles.RouterOutputs)

            'and the full path of the file
            sFileName = GetFullPath(ReadVals, sBaseFileName)

            'now, see if the file exists
            If Not File.Exists(sFileName) Then
                'no info
                ReadMultiRouterOutputs = False
                Exit Function
            End If

            'initialize and read
            oStreamReader = File.OpenText(sFileName)
            oSortedList = New HashSet(Of String)

            While oStreamReader.Peek <> -1
                sLine = oStreamReader.ReadLine

                If sLine.Length > 0 Then
                    'this should be the various parts of the record
                    'OutputList, Address, Port
                    sSplits = Nothing
                    sSplits = Split(sLine, ",")

                    ' Lines with fewer than three fields are skipped; extra fields are ignored.
                    If sSplits.Length >= 3 Then
                        ' An empty list field leaves -1, which fails the check below; a
                        ' non-numeric one yields 0 through Val and is accepted as list 0.
                        lOutputList = -1

                        If Len(Trim(sSplits(0))) > 0 Then
                            lOutputList = CInt(Val(Trim(sSplits(0))))
                        End If

                        sAddr = Trim(sSplits(1))
                        lPort = CInt(Val(Trim(sSplits(2))))

                        'sanity check - have to have list, port, address
                        If (lOutputList >= 0) And (lPort > 0) And (sAddr.Length > 0) Then
                            ' List and port are rebuilt from their parsed numbers, so 05000 and
                            ' 5000 give the same key 2;A;5000, while the address is compared as
                            ' written after trimming.
                            sSortKey = CStr(lOutputList) & ";" & sAddr & ";" & CStr(lPort)
                            If Not oSortedList.Contains(sSortKey) Then
                                'add the key
                                If oOutputListID.ContainsKey(lOutputList) Then
                                    lOutputID = oOutputListID(lOutputList) + 1
                                    oOutputListID(lOutputList) = lOutputID
                                Else
                                    lOutputID = 1
                                    oOutputListID.Add(lOutputList, lOutputID)
                                End If

                                oSortedList.Add(sSortKey)

                                oRouterOut = New dbRouterOutput
                                oRouterOut.MacNum = sMacAddr
                                oRouterOut.OutputList = lOutputList
                                oRouterOut.OutputID = lOutputID
                                oRouterOut.Addr = sAddr
                                oRouterOut.Port = lPort

                                OutputRecs.Add(oRouterOut)
                            End If
                        End If
                    End If
                End If
            End While

            ' Closed and cleared here so Finally does nothing more on the normal path.
            oStreamReader.Close()
            oStreamReader = Nothing

        Catch ex As Exception
            ' On failure OutputRecs keeps the outputs added so far.
            Trace.WriteLine(ex.ToString)
            ReadMultiRouterOutputs = False
        Finally
            If oStreamReader IsNot Nothing Then
                oStreamReader.Close()
                oStreamReader = Nothing
            End If
        End Try
    End Function
#End Region

#Region "Video Support files"

    ''' <summary>
    ''' Reads the video definition file into one dbVideoSupport holding value lists (ParamRecs),
    ''' per-phone-system settings (DefRecs) and the file's version string. A [paramvalues] header
    ''' switches to value lists, and a [phonesystem=N] header with N a positive whole number
    ''' switches to settings for system N. Any other header switches both off. The
    ''' videodef_ini_version line is read only while neither kind of section is active. Entries of
    ''' each kind are de-duplicated by ParamKey, and the first occurrence wins.
    ''' </summary>
    Private Function ReadMultiVideoDefs(ByRef ReadVals As clsReadVals, ByRef VideoRec As dbVideoSupport) As Boolean
        Dim sBaseFileName As String
        Dim sFileName As String
        Dim oStreamReader As StreamReader = Nothing
        Dim sMacAddr As String

        Dim sLine As String
        Dim sName As String
        Dim sValue As String
        Dim sParamVal As String
        Dim sItem As String

        Dim blnDoingValues As Boolean
        Dim blnDefs As Boolean
        Dim lSysID As Integer
        Dim lStreamID As Integer
        Dim blnIsInt As Boolean
        Dim sBaseName As String
        Dim oParamType As VideoParamTypes

        Try
            'Default to success
            ReadMultiVideoDefs = True

            sMacAddr = ReadVals.MacNum
            ' Created before the file check so the caller always gets a record tied to this MAC,
            ' empty when the file is missing.
            VideoRec = New dbVideoSupport(sMacAddr)

            'get the base file name
            sBaseFileName = DataFiles.GetFileName(VoipFiles.VideoDef)

            'and the full path of the file
            sFileName = GetFullPath(ReadVals, sBaseFileName, False)

            'now, see if the file exists
            If Not File.Exists(sFileName) Then
                'no info
                ReadMultiVideoDefs = False
                Exit Function
            End If

            'initialize and read
            oStreamReader = File.OpenText(sFileName)

            Dim oActual As dbVideoParam
            Dim lOrderNum As Integer
            Dim sKey As String
            Dim oVideoDef As dbVideoDef
            Dim blnValid As Boolean
            Dim lEqualPos As Integer
            Dim sSplits() As String
            Dim lSplitCount As Integer

            Dim sParamParts() As String

            ' Keys are held for the whole file, so a repeat in a later section is still dropped.
            Dim oSortedDefs As New HashSet(Of String)
            Dim oSortedActuals As New HashSet(Of String)

            Do While oStreamReader.Peek <> -1
                sName = ""
                sValue = ""
                ' Lines are trimmed before the # and [ tests, so indented comments and headers are
                ' recognised.
                sLine = Trim(oStreamReader.ReadLine)

                If sLine.Length > 0 AndAlso Not sLine.StartsWith("#") Then
                    If sLine.StartsWith("[") Then
                        'could be start of a value section
                        lSysID = 0
                        blnDoingValues = False
                        blnDefs = False
                        ' Headers are matched in lower case, so [ParamValues] and [PHONESYSTEM=2]
                        ' both work. Key names are lowercased too, but values keep their case.
                        sLine = sLine.ToLower
                        If sLine.StartsWith("[paramvalues]") Then
                            blnDoingValues = True
                        ElseIf sLine.StartsWith("[phonesystem=") Then
                            'start of a phone system
                            sLine = sLine.Replace("[", "")
                            ' With brackets removed, [phonesystem=2] becomes phonesystem=2, = sits
                            ' at 12, and the text after it, 2, is the candidate ID. An = in the
                            ' last position, as in [phonesystem=], is rejected.
                            sLine = sLine.Replace("]", "")

                            lEqualPos = InStr(sLine, "=")
                            If (lEqualPos > 1) And (lEqualPos < sLine.Length) Then
                                sValue = Trim(Mid(sLine, lEqualPos + 1))
                                If (sValue.Length > 0) AndAlso IsDigitString(sValue) Then
                                    Dim lValue As Integer
                                    lValue = CInt(sValue)
                                    ' Zero is not accepted as a system ID, so [phonesystem=0]
                                    ' leaves blnDefs off and its lines are ignored.
                                    If lValue > 0 Then
                                        lSysID = lValue
                                        blnDefs = True
                                    End If
                                End If
                            End If
                        End If
                    Else
                        lEqualPos = InStr(sLine, "=")
                        If lEqualPos > 1 Then
                            sName = Trim(Mid(sLine, 1, lEqualPos - 1)).ToLower
                            If lEqualPos < sLine.Length Then
                                sValue = Trim(Mid(sLine, lEqualPos + 1))
                            End If
                            If blnDoingValues Then
                                If sValue.Length > 0 Then
                                    'process parameter value
                                    lSplitCount = 2
                                    Select Case sName
                                        Case "phonesystem_values"
                                            oParamType = VideoParamTypes.PhoneSystem
                                        Case "videoresolution_values"
                                            lSplitCount = 3
                                            oParamType = VideoParamTypes.Resolution
                                        Case "profile_values"
                                            oParamType = VideoParamTypes.Profile
                                        Case "level_values"
                                            oParamType = VideoParamTypes.Level
                                        Case "targetbitrate_values"
                                            oParamType = VideoParamTypes.BitRate
                                        Case "ratecontrol_values"
                                            oParamType = VideoParamTypes.RateControl
                                        Case Else
                                            oParamType = VideoParamTypes.None
                                    End Select
                                    ' Unrecognised *_values keys fall through as None and are
                                    ' skipped.
                                    If oParamType <> VideoParamTypes.None Then
                                        'can have multiple, comma-separated value/description combinations
                                        lOrderNum = 1
                                        sSplits = Nothing
                                        ' Items are split on commas before the brackets are
                                        ' checked, so a description cannot contain a comma;
                                        ' [1;Low],[2;High] yields two items.
                                        sSplits = Split(sValue, ",")
                                        If sSplits.Length > 0 Then
                                            For Each sItem In sSplits
                                                sItem = Trim(sItem)
                                                ' The shortest acceptable item is five characters,
                                                ' such as [1;A]; items without both brackets are
                                                ' skipped silently.
                                                If (sItem.Length >= 5) AndAlso (sItem.StartsWith("[") And _
                                                        sItem.EndsWith("]")) Then
                                                    sParamParts = Nothing
                                                    sItem = Mid(sItem, 2, sItem.Length - 2)
                                                    ' Inside the brackets, parts are split on
                                                    ' semicolons. Parts past the required count are
                                                    ' ignored, and too few parts skip the item.
                                                    sParamParts = Split(sItem, ";")
                                                    If sParamParts.Length >= lSplitCount Then
                                                        ' Each following block runs only while the earlier
                                                        ' ones succeeded, so the first bad part rejects the
                                                        ' whole item.
                                                        blnValid = True
                                                        oActual = New dbVideoParam
                                                        oActual.MacNum = sMacAddr
                                                        oActual.ParamType = CInt(oParamType)
                                                        oActual.OrderNum = lOrderNum

                                                        'Value
                                                        If blnValid Then
                                                            ' The value must be non-empty and pass IsDigitString
                                                            ' before CInt converts it.
                                                            sParamVal = Trim(sParamParts(0))
                                                            If sParamVal.Length = 0 Then
                                                                blnValid = False
                                                            ElseIf Not IsDigitString(sParamVal) Then
                                                                blnValid = False
                                                            Else
                                                                oActual.ItemValue = CInt(sParamVal)
                                                            End If
                                                        End If

                                                        'Description
                                                        If blnValid Then
                                                            sParamVal = Trim(sParamParts(1))
                                                            If sParamVal.Length = 0 Then
                                                                blnValid = False
                                                            Else
                                                                oActual.ItemDesc = sParamVal
                                                            End If
                                                        End If

                                                        'Related value
                                                        If blnValid AndAlso (lSplitCount >= 3) Then
                                                            ' Only for resolution: the third part must pass the
                                                            ' same digit test. For example, [2;High;5] gives
                                                            ' value 2, description High and related value 5.
                                                            sParamVal = Trim(sParamParts(2))
                                                            If sParamVal.Length = 0 Then
                                                                blnValid = False
                                                            ElseIf Not IsDigitString(sParamVal) Then
                                                                blnValid = False
                                                            Else
                                                                oActual.RelValue = CInt(sParamVal)
                                                            End If
                                                        End If

                                                        If blnValid Then
                                                            'unique by device (macnum), param type and order
                                                            sKey = oActual.ParamKey
                                                            If Not oSortedActuals.Contains(sKey) Then
                                                                VideoRec.ParamRecs.Add(oActual)
                                                                oSortedActuals.Add(sKey)
                                                                ' The order number advances only for stored items,
                                                                ' so skipped or repeated items leave no gap:
                                                                ' [1;A],bad,[2;B] stores orders 1 and 2.
                                                                lOrderNum += 1
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            ElseIf blnDefs Then
                                If sValue.Length > 0 Then
                                    'something else
                                    lStreamID = 0
                                    blnValid = False
                                    blnIsInt = False
                                    sBaseName = String.Empty

                                    'get phone system parameters that would be is int values
                                    oParamType = VideoParamTypes.None
                                    Select Case sName
                                        Case "videoresolution"
                                            oParamType = VideoParamTypes.Resolution
                                        Case "sipstrm"
                                            oParamType = VideoParamTypes.sipStream
                                        Case Else
                                            ' SplitVideoParamTag separates the key into a base
                                            ' name and a stream number. Only a positive stream
                                            ' with one of the four base names yields a type;
                                            ' anything else stays None and the line is skipped.
                                            If SplitVideoParamTag(sName, sBaseName, lStreamID) Then
                                                If lStreamID > 0 Then
                                                    Select Case sBaseName
                                                        Case "profile"
                                                            oParamType = VideoParamTypes.Profile
                                                        Case "level"
                                                            oParamType = VideoParamTypes.Level
                                                        Case "targetbitrate"
                                                            oParamType = VideoParamTypes.BitRate
                                                        Case "ratecontrol"
                                                            oParamType = VideoParamTypes.RateControl
                                                    End Select
                                                End If
                                            End If
                                    End Select
                                    If oParamType <> VideoParamTypes.None Then
                                        ' A value failing the check is dropped, so CInt below only
                                        ' sees checked text.
                                        If blnIsInt Then
                                            blnValid = IsIntString(sValue)
                                        Else
                                            blnValid = IsDigitString(sValue)
                                        End If

                                        If blnValid Then
                                            oVideoDef = New dbVideoDef
                                            oVideoDef.MacNum = sMacAddr
                                            ' Each setting carries the system ID from the current
                                            ' [phonesystem=N] header.
                                            oVideoDef.SystemID = lSysID
                                            oVideoDef.ParamType = CInt(oParamType)
                                            oVideoDef.StreamID = lStreamID
                                            oVideoDef.ItemValue = CInt(sValue)

                                            sKey = oVideoDef.ParamKey
                                            ' For a repeated key the first setting wins; later
                                            ' ones are ignored.
                                            If Not oSortedDefs.Contains(sKey) Then
                                                VideoRec.DefRecs.Add(oVideoDef)
                                                oSortedDefs.Add(sKey)
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf sName = "videodef_ini_version" Then
                                'version number
                                VideoRec.VersRec.VersionNum = sValue
                            End If
                        End If

                    End If
                End If
            Loop

        Catch ex As Exception
            ' Whatever records were added before the failure remain in VideoRec.
            Trace.WriteLine(ex.ToString)
            ReadMultiVideoDefs = False
        Finally
            If oStreamReader IsNot Nothing Then
                oStreamReader.Close()
                oStreamReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads the flat video configuration file, which has no sections. Five keys set fields of
    ''' MainRec, and per-stream video parameters become dbVideoConfig records in ConfigRecs. Keys
    ''' are matched in lower case and lines starting with # are comments. Parameter keys are
    ''' recognised as in ReadMultiVideoDefs and de-duplicated by ParamKey, with the first occurrence
    ''' winning.
    ''' </summary>
    Private Function ReadMultiVideoConfig(ByRef ReadVals As clsReadVals, ByRef MainRec As dbVideoMain, _
            ByRef ConfigRecs As List(Of dbVideoConfig)) As Boolean

        Dim sBaseFileName As String
        Dim sFileName As String
        Dim oStreamReader As StreamReader = Nothing
        Dim sMacAddr As String
        Dim sLine As String
        Dim sName As String
        Dim sValue As String
        Dim oVideoConfig As dbVideoConfig
        Dim lEqualPos As Integer
        Dim blnValid As Boolean
        Dim blnIsInt As Boolean

        Dim lStreamID As Integer
        Dim sBaseName As String
        Dim oParamType As VideoParamTypes
        Dim sSortKey As String
        Dim oSortedList As HashSet(Of String)

        Try
            'Default to success
            ReadMultiVideoConfig = True

            sMacAddr = ReadVals.MacNum

            MainRec = New dbVideoMain
            ' Defaults are applied before the file check, so a missing file still leaves MainRec
            ' initialised. MacNum is assigned afterwards, so the record carries this device's MAC.
            Call InitDefaults(MainRec)
            MainRec.MacNum = sMacAddr

            ' Created before the file check so the caller gets an empty list rather than Nothing.
            ConfigRecs = New List(Of dbVideoConfig)

            'get the base file name
            sBaseFileName = DataFiles.GetFileName(VoipFiles.VideoCfg)

            'and the full path of the file
            sFileName = GetFullPath(ReadVals, sBaseFileName)

            'now, see if the file exists
            If Not File.Exists(sFileName) Then
                'no info
                ReadMultiVideoConfig = False
                Exit Function
            End If

            'initialize and read
            oStreamReader = File.OpenText(sFileName)
            oSortedList = New HashSet(Of String)
            Do While oStreamReader.Peek <> -1
                sName = ""
                sValue = ""
                sLine = Trim(oStreamReader.ReadLine)

                If sLine.Length > 0 AndAlso Not sLine.StartsWith("#") Then
                    lEqualPos = InStr(sLine, "=")
                    If lEqualPos > 1 Then
                        sName = Trim(Mid(sLine, 1, lEqualPos - 1)).ToLower
                        If lEqualPos < sLine.Length Then
                            sValue = Trim(Mid(sLine, lEqualPos + 1))
                        End If

                        ' Empty values are skipped entirely, so the matching MainRec field keeps
                        ' the value InitDefaults gave it.
                        If sValue.Length > 0 Then
                            Select Case sName
                                Case "dvrstrm"
                                    ' Val keeps the leading number and gives 0 for unreadable
                                    ' text; no range checks are made on these fields.
                                    MainRec.DvrStream = CInt(Val(sValue))
                                Case "dvrvidstrmport"
                                    MainRec.DvrPort = CInt(Val(sValue))
                                Case "dvrvidstrmdest"
                                    ' Stored as text, trimmed but otherwise unchanged.
                                    MainRec.DvrDest = sValue
                                Case "dvrvidstrmrtppload"
                                    MainRec.DvrRtpPload = CInt(Val(sValue))
                                Case "phonesystem"
                                    MainRec.PhoneSystem = CInt(Val(sValue))
                                Case Else
                                    'something else
                                    lStreamID = 0
                                    blnValid = False
                                    blnIsInt = False
                                    sBaseName = String.Empty

                                    'get phone system parameters that would be is int values
                                    oParamType = VideoParamTypes.None
                                    Select Case sName
                                        Case "videoresolution"
                                            oParamType = VideoParamTypes.Resolution
                                        Case "sipstrm"
                                            oParamType = VideoParamTypes.sipStream
                                        Case Else
                                            ' Same recognition as in ReadMultiVideoDefs: a
                                            ' positive stream number from SplitVideoParamTag plus
                                            ' a known base name, otherwise the line is skipped.
                                            If SplitVideoParamTag(sName, sBaseName, lStreamID) Then
                                                If lStreamID > 0 Then
                                                    Select Case sBaseName
                                                        Case "profile"
                                                            oParamType = VideoParamTypes.Profile
                                                        Case "level"
                                                            oParamType = VideoParamTypes.Level
                                                        Case "targetbitrate"
                                                            oParamType = VideoParamTypes.BitRate
                                                        Case "ratecontrol"
                                                            oParamType = VideoParamTypes.RateControl
                                                    End Select
                                                End If
                                            End If
                                    End Select
                                    If oParamType <> VideoParamTypes.None Then
                                        If blnIsInt Then
                                            blnValid = IsIntString(sValue)
                                        Else
                                            blnValid = IsDigitString(sValue)
                                        End If

                                        If blnValid Then
                                            oVideoConfig = New dbVideoConfig
                                            oVideoConfig.MacNum = sMacAddr
                                            oVideoConfig.ParamType = CInt(oParamType)
                                            oVideoConfig.StreamID = lStreamID
                                            ' StreamID stays 0 for videoresolution and sipstrm;
                                            ' the value has passed the digit check before CInt.
                                            oVideoConfig.ItemValue = CInt(sValue)

                                            sSortKey = oVideoConfig.ParamKey
                                            ' A later line with the same ParamKey is ignored.
                                            If Not oSortedList.Contains(sSortKey) Then
                                                ConfigRecs.Add(oVideoConfig)
                                                oSortedList.Add(sSortKey)
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End If

            Loop

        Catch ex As Exception
            ' MainRec fields and ConfigRecs entries set before the failure are kept.
            Trace.WriteLine(ex.ToString)
            ReadMultiVideoConfig = False
        Finally
            If oStreamReader IsNot Nothing Then
                oStreamReader.Close()
                oStreamReader = Nothing
            End If
        End Try

    End Function

#End Region


End Class
