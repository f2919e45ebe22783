' Reads device configuration and status text files from a folder into strings, flags, server lists
' and managed-file records. Key/value files are loaded whole by ReadCompleteFile and searched with
' anchored regular expressions such as the one in GetItemValue. Single-line and list files are
' streamed with a StreamReader that a Finally block closes. Folders come either from a
' clsReadVals, whose UseDefaults picks DefaultsPath or FilePath, or from the caller, joined to
' names supplied by DataFiles. Most methods catch exceptions, write them to Trace and return False
' or an empty value instead of throwing.
Imports System.Text.RegularExpressions
Imports VoipDataAccess.DataItems.CommonObjs
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common
Imports Nortavio.LogWriters

Partial Friend Class clsFileReader

#Region "Read Functions"

#Region "Helper Functions"
  ''' <summary>
  ''' Shifts a numeric default by Index * StepValue so that successive items get spaced values, e.g.
  ''' "5060" with Index 2 and StepValue 10 gives "5080". A blank or non-digit value, a negative
  ''' Index or a StepValue of zero or less returns OrigValue unchanged. If CInt or the addition
  ''' throws, the catch logs it and the original string comes back.
  ''' </summary>
  Private Function AdjustDefaultValue(ByVal OrigValue As String, ByVal Index As Integer, ByVal StepValue As Integer) As String
    Dim RetVal As String
    Dim IntVal As Integer
    Dim Offset As Integer

    RetVal = OrigValue
    Try
      If (Not String.IsNullOrWhiteSpace(OrigValue)) AndAlso (Index >= 0 And StepValue > 0) Then
        If IsDigitString(OrigValue) Then
          IntVal = CInt(OrigValue)
          Offset = Index * StepValue
          IntVal += Offset
          RetVal = IntVal.ToString()
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' True only when the whole of TagStr is BaseName followed by one or more digits: "filename12"
  ''' matches "filename", but "filenamex1" and "filename" do not. BaseName is pasted into the
  ''' pattern as regex text, not as a literal. A blank BaseName gives False, and any exception also
  ''' gives False.
  ''' </summary>
  Private Function CheckForBaseNameTag(ByVal TagStr As String, ByVal BaseName As String) As Boolean
    Dim RetVal As Boolean
    Dim CheckObj As Regex

    Try
      RetVal = False
      If BaseName IsNot Nothing AndAlso BaseName.Length > 0 Then
        CheckObj = New Regex("\A" & BaseName & "[0-9]+\z")
        RetVal = CheckObj.Match(TagStr).Success
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return RetVal
    End Try

    Return RetVal
  End Function


  ''' <summary>
  ''' Returns an empty string if the lookup throws, so callers must treat "" as no defaults folder.
  ''' </summary>
  Private Function GetDefaultsPath(ByVal DevType As Integer) As String
    Dim RetStr As String
    Try
      RetStr = DataFiles.GetDefaultsDir(VoipShared.PATH_APP, CType(DevType, DeviceTypes))
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return ""
    End Try
    Return RetStr
  End Function


  ''' <summary>
  ''' Lower-cases the text first, so the match is case-insensitive. Any other text, including an
  ''' empty string, maps to Unrecognized.
  ''' </summary>
  Private Function GetFeatureStatus(ByVal StateStr As String) As FeatureStates
    StateStr = LCase(StateStr)
    Select Case StateStr
      Case "notsupported"
        Return FeatureStates.NotSupported
      Case "active"
        Return FeatureStates.Active
      Case "notsubscribed"
        Return FeatureStates.NotSubscribed
      Case Else
        Return FeatureStates.Unrecognized
    End Select
  End Function

  ''' <summary>
  ''' Chooses the folder from ReadVals.UseDefaults. Use the three-argument overload to force a
  ''' particular folder.
  ''' </summary>
  Private Function GetFullPath(ByVal ReadVals As clsReadVals, ByVal FileName As String) As String
    Dim RetVal As String = ""
    Try
      RetVal = GetFullPath(ReadVals, FileName, ReadVals.UseDefaults)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return RetVal
    End Try
    Return RetVal
  End Function

  Private Function GetFullPath(ByVal ReadVals As clsReadVals, ByVal FileName As String, ByVal UseDefaults As Boolean) As String
    Dim RetVal As String = ""
    Try
      If UseDefaults Then
        ' The folder and the name are simply concatenated, so DefaultsPath and FilePath must
        ' already end with a directory separator.
        RetVal = ReadVals.DefaultsPath & FileName
      Else
        RetVal = ReadVals.FilePath & FileName
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return RetVal
    End Try
    Return RetVal
  End Function

  ''' <summary>
  ''' Discards the found flag, so a missing key and a key with an empty value both return "".
  ''' </summary>
  Private Function GetItemValue(ByVal FileText As String, ByVal KeyName As String) As String
    Dim DataStr As String
    Dim Found As Boolean

    Try
      DataStr = GetItemValue(FileText, KeyName, Found)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return ""
    End Try
    Return DataStr
  End Function

  ''' <summary>
  ''' Matches the first line that starts with KeyName immediately followed by "=", ignoring case,
  ''' and returns the rest of that line trimmed. For example, "DHCP=1\r\n" gives "1" for key "dhcp".
  ''' The pattern requires a newline after the value, so a final line with no line break is not
  ''' found. "dhcp = 1" is also not found, because no space is allowed before "=". KeyName is used
  ''' as regex text.
  ''' </summary>
  Private Function GetItemValue(ByVal FileText As String, ByVal KeyName As String, ByRef FoundItem As Boolean) As String
    Dim StrPattern As String
    Dim PatResults As Match
    Dim DataStr As String
    Dim PatObj As Regex

    Try
      FoundItem = False
      StrPattern = "^" & KeyName & "=(?<datavalue>[^\r\n]*)\r*\n"
      PatObj = New Regex(StrPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
      PatResults = PatObj.Match(FileText)
      If PatResults.Success Then
        FoundItem = True
        DataStr = Trim(PatResults.Groups("datavalue").Value)
        Return DataStr
      Else
        Return ""
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return ""
    End Try
  End Function


  ''' <summary>
  ''' Builds one SERVER_VALS for each backup proxy block in two passes. The first pass creates
  ''' entries from address/port line pairs, with the TLS port left at 0. The second pass fills in
  ''' TLS ports, and a final loop supplies default ports. On an exception, RetVal is False and
  ''' ServerVals keeps whatever was added before the failure.
  ''' </summary>
  Private Function GetSIPServerValues(ByVal FileText As String, ByRef ServerVals As List(Of SERVER_VALS)) As Boolean
    Dim RetVal As Boolean
    Dim StrPattern As String
    Dim PatResults As MatchCollection
    Dim SrvrAddr As String
    Dim SrvrPort As Integer
    Dim SrvrTLSPort As Integer
    Dim SrvrVals As SERVER_VALS
    Dim PatObj As Regex

    Try
      RetVal = True
      ServerVals = New List(Of SERVER_VALS)

      'Get Server Addresses and remote proxy ports
      StrPattern = "^backupproxyaddress=(?<addrvalue>[^\r\n]*)\r*\nbackupproxyport=(?<portvalue>[0-9]+)\r*\n"
      ' The address line must be immediately followed by its port line; an address with no
      ' adjacent numeric port line produces no entry.
      PatObj = New Regex(StrPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
      PatResults = PatObj.Matches(FileText)
      If PatResults.Count > 0 Then
        For Each Result As Match In PatResults
          SrvrAddr = Trim(Result.Groups("addrvalue").Value)
          SrvrPort = CInt(Val(Trim(Result.Groups("portvalue").Value)))
          ' Blocks whose address is blank after trimming are ignored in both passes.
          If Not String.IsNullOrWhiteSpace(SrvrAddr) Then
            SrvrVals = New SERVER_VALS()
            SrvrVals.ServerAddress = SrvrAddr
            SrvrVals.ServerPort = SrvrPort
            SrvrVals.ServerPortTLS = 0
            ServerVals.Add(SrvrVals)
          End If
        Next
      End If

      'Get remote tls port
      StrPattern &= "backupproxyporttls=(?<tlsportvalue>[0-9]+)\r*\n"
      ' The pattern now also requires a third, backupproxyporttls line, so this pass only matches
      ' blocks that carry a TLS port. For example, host1/5070/5071 sets TLS 5071 on the host1:5070
      ' entry created in the first pass.
      PatObj = New Regex(StrPattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
      PatResults = PatObj.Matches(FileText)
      If PatResults.Count > 0 Then
        For Each Result As Match In PatResults
          SrvrAddr = Trim(Result.Groups("addrvalue").Value)
          SrvrPort = CInt(Val(Trim(Result.Groups("portvalue").Value)))
          SrvrTLSPort = CInt(Val(Trim(Result.Groups("tlsportvalue").Value)))
          If Not String.IsNullOrWhiteSpace(SrvrAddr) Then
            For Each ServerItem As SERVER_VALS In ServerVals
              ' Only the first matching entry whose TLS port is still 0 is updated, and then the
              ' search stops. Two identical address/port blocks therefore take their TLS ports in
              ' file order.
              If (ServerItem.ServerPortTLS = 0) AndAlso _
                 ((ServerItem.ServerAddress = SrvrAddr) And _
                 (ServerItem.ServerPort = SrvrPort)) Then
                ServerItem.ServerPortTLS = SrvrTLSPort
                Exit For
              End If
            Next
          End If
        Next
      End If

      'Check for default udp/tls ports
      For Each ServerItem As SERVER_VALS In ServerVals
        ' A port of 0, whether read from the file or never set, becomes the standard SIP port
        ' 5060, and a TLS port of 0 becomes 5061.
        If ServerItem.ServerPort = 0 Then ServerItem.ServerPort = 5060
        If ServerItem.ServerPortTLS = 0 Then ServerItem.ServerPortTLS = 5061
      Next

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString())
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Returns False with FileText empty when the file is missing or reading it throws. On success,
  ''' FileText holds the entire file, line breaks included, as GetItemValue's patterns expect.
  ''' </summary>
  Private Function ReadCompleteFile(ByVal FileName As String, ByRef FileText As String) As Boolean
    Dim RetVal As Boolean
    Try
      RetVal = True
      FileText = String.Empty
      If Not IO.File.Exists(FileName) Then
        RetVal = False
      Else
        Using Reader As IO.StreamReader = System.IO.File.OpenText(FileName)
          FileText = Reader.ReadToEnd()
          Reader.Close()
        End Using
      End If
    Catch ex As Exception
      RetVal = False
      FileText = String.Empty
      Trace.WriteLine(ex.ToString())
    End Try
    Return RetVal
  End Function

  Private Function SplitVideoParamTag(ByVal LineTag As String, ByRef PrefixStr As String, ByRef StreamID As Integer) As Boolean
    Dim PatObj As Regex
    Dim PatResult As Match
    Dim Success As Boolean
    Try
      ' The greedy \w+ gives back only the last character, so the final single digit is the stream
      ' id and any earlier digits stay in the prefix. For example, "bitrate12" yields prefix
      ' "bitrate1" and StreamID 2. A tag of just "5" fails because the prefix needs at least one
      ' character.
      PatObj = New Regex("\A(?<prefix>\w+)(?<streamid>\d{1})\z", RegexOptions.IgnoreCase)
      PatResult = PatObj.Match(LineTag)
      If PatResult.Success Then
        PrefixStr = Trim(PatResult.Groups("prefix").Value)
        StreamID = CInt(PatResult.Groups("streamid").Value)
        Success = True
      End If
    Catch ex As Exception
    Finally
      ' Clears both outputs whenever Success was not set, including after an exception, so callers
      ' never see partial values.
      If Not Success Then
        PrefixStr = String.Empty
        StreamID = 0
      End If
    End Try

    Return Success
  End Function

  ''' <summary>
  ''' A blank ExpectedMac accepts any non-blank FoundMac. Otherwise, the two strings must be equal
  ''' ignoring case, so "aabbcc" matches "AABBCC".
  ''' </summary>
  Private Function ValidFactoryMac(ByVal ExpectedMac As String, ByVal FoundMac As String) As Boolean
    Dim RetVal As Boolean = False
    Try
      If String.IsNullOrWhiteSpace(ExpectedMac) Then
        If Not String.IsNullOrWhiteSpace(FoundMac) Then
          RetVal = True
        End If
      Else
        If StrComp(ExpectedMac, FoundMac, vbTextCompare) = 0 Then
          RetVal = True
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
    End Try
    Return RetVal
  End Function

#End Region

#Region "Master Read Functions"
  Public Function CheckFactoryMac(ByVal MacNum As String, ByVal FilePath As String, ByRef FoundMac As String) As Boolean
    Try
      Dim Success As Boolean = False
      FoundMac = String.Empty
      ' FoundMac keeps whatever ReadFactoryMac produced even when the validation below fails, so
      ' callers can report the mismatch.
      If ReadFactoryMac(FilePath, FoundMac) Then
        If ValidFactoryMac(MacNum, FoundMac) Then Success = True
      End If
      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return False
    End Try
  End Function


  Public Function CheckFactoryInfo(ByVal MacNum As String, ByVal FilePath As String, ByVal DevType As Integer, ByVal VersObj As Version, ByRef FactoryVals As dbFactory) As Boolean
    Try
      Dim Success As Boolean = False
      Dim ReadVals As clsReadVals = New clsReadVals()
      ' The flags make this a read-only pass: no database changes and no use of the defaults
      ' folder for reading.
      ReadVals.Locked = False 'don't default the subnet mask or gateway
      ReadVals.ChangeDB = False 'don't set any db values
      ReadVals.MissingOnly = False 'don't check for existing values
      ReadVals.SynchData = False
      ReadVals.UseDefaults = False 'don't use the defaults path
      ReadVals.MacNum = MacNum
      ReadVals.FilePath = FilePath
      ReadVals.DefaultsPath = GetDefaultsPath(DevType)
      ReadVals.DevType = DevType
      ReadVals.VersObj = VersObj

      ' This overrides the False set above, so ReadBaseFactoryInfo receives Locked = True.
      ReadVals.Locked = True
      If ReadBaseFactoryInfo(ReadVals, FactoryVals) Then
        ' Success requires both a successful read and a MAC accepted by ValidFactoryMac against
        ' the MAC found in FactoryVals.
        If ValidFactoryMac(MacNum, FactoryVals.MacNum) Then Success = True
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return False
    End Try
  End Function


  Public Function CheckForDHCP(ByVal FilePath As String, ByRef DHCPFlag As Boolean) As Boolean
    Dim RetVal As Boolean
    Dim FullPath As String
    Dim FileText As String = ""
    Try
      RetVal = True
      DHCPFlag = False

      FullPath = DataFiles.GetFileName(VoipFiles.Network)
      ' Joined by concatenation rather than Path.Combine, so FilePath needs a trailing separator
      ' here.
      FullPath = FilePath & FullPath

      If Not ReadCompleteFile(FullPath, FileText) Then
        RetVal = False
      Else
        ' True only means the network file was read; the flag comes from the "dhcp" key via
        ' StringToBool.
        DHCPFlag = StringToBool(GetItemValue(FileText, "dhcp"))
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return False
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Reads only the first line of the beacon file. It returns True with an empty BeaconString when
  ''' the file is missing, empty or blank, and returns False only when an exception occurs.
  ''' </summary>
  Public Function ReadBeaconString(ByVal FilePath As String, ByRef BeaconString As String) As Boolean
    Dim FileName As String
    Dim Reader As IO.StreamReader = Nothing
    Dim strLine As String = ""
    Try
      Dim Retval As Boolean = True
      BeaconString = String.Empty

      FileName = DataFiles.GetFileName(VoipFiles.BeaconString)
      FileName = IO.Path.Combine(FilePath, FileName)
      If IO.File.Exists(FileName) Then
        Reader = IO.File.OpenText(FileName)
        If Reader.Peek() <> -1 Then
          strLine = Trim(Reader.ReadLine())
          If Not String.IsNullOrWhiteSpace(strLine) Then
            strLine = TrimToNull(strLine)
            If Not String.IsNullOrWhiteSpace(strLine) Then
              BeaconString = strLine
            End If
          End If
        End If
      End If

      Return Retval

    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return False
    Finally
      If (Reader IsNot Nothing) Then
        Reader.Close()
        Reader = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Turns tag lines of the form filenameN=, descN= and sizeN= into one dbManagedFile per slot N.
  ''' For each field of a slot, the first value wins. Returns False when ManFileType has no
  ''' table-of-contents file or that file is missing. FileData is filled only after the whole file
  ''' is parsed, so a failure leaves it empty.
  ''' </summary>
  Public Function ReadManagedFilesTOC(ByVal MacNum As String, ByVal FilePath As String, ByVal ManFileType As ManagedFileTypes, ByRef FileData As List(Of dbManagedFile)) As Boolean
    Dim Reader As IO.StreamReader = Nothing
    Dim NewFileRec As dbManagedFile = Nothing
    Dim FileName As String

    Try
      Dim Retval As Boolean = True
      FileData = New List(Of dbManagedFile)

      'check for file path
      Dim TOCType As VoipFiles = DataFiles.GetManagedFilesTOC(ManFileType)
      If TOCType = 0 Then Return False
      FileName = DataFiles.GetFileName(TOCType)
      FileName = IO.Path.Combine(FilePath, FileName)
      If Not IO.File.Exists(FileName) Then Return False

      'read and parse the contents - assumes that the file was written alphabetically
      Dim ItemDict As Dictionary(Of Integer, dbManagedFile)
      Dim StrFullItem As String
      Dim StrDataType As String
      Dim StrDataVal As String
      Dim StrLine As String
      Dim EqualSign As Integer
      Dim SlotNum As Integer
      Dim strTagPrefix As String
      Dim strSlotNum As String

      Reader = IO.File.OpenText(FileName)
      ItemDict = New Dictionary(Of Integer, dbManagedFile)()

      Do While Reader.Peek() <> -1
        'default the values before we start
        StrFullItem = ""
        StrDataVal = ""

        'read the line and see if the format looks correct
        StrLine = Reader.ReadLine()
        If StrLine.Length > 0 Then
          EqualSign = InStr(StrLine, "=")
          ' InStr is 1-based, so EqualSign > 1 requires at least one character before "=". A line
          ' such as "=x" is skipped.
          If EqualSign > 1 Then
            'if the format is correct, decode the two portions of the line
            StrFullItem = LCase(Mid(StrLine, 1, EqualSign - 1))
            If EqualSign < StrLine.Length Then StrDataVal = Trim(Mid(StrLine, EqualSign + 1))
            If Not String.IsNullOrWhiteSpace(StrDataVal) Then
              'determine the type of data
              For i As Integer = 1 To 3
                Select Case i
                  Case 1
                    strTagPrefix = "filename"
                  Case 2
                    strTagPrefix = "desc"
                  Case 3
                    strTagPrefix = "size"
                  Case Else
                    strTagPrefix = String.Empty
                End Select

                If (Not String.IsNullOrWhiteSpace(strTagPrefix)) AndAlso StrFullItem.StartsWith(strTagPrefix) Then
                  'determine the slot number for the field
                  If CheckForBaseNameTag(StrFullItem, strTagPrefix) = True Then
                    ' Everything after the prefix is the slot text, so "filename07" and
                    ' "filename7" both land in slot 7 and share one record.
                    strSlotNum = Mid(StrFullItem, strTagPrefix.Length + 1)
                    If IsDigitString(strSlotNum) Then
                      'make sure we don't overwrite an existing item
                      NewFileRec = Nothing
                      ' A slot number too large for Integer makes CInt throw, which fails the
                      ' whole read with False.
                      SlotNum = CInt(strSlotNum)
                      If Not ItemDict.TryGetValue(SlotNum, NewFileRec) Then
                        NewFileRec = New dbManagedFile()
                        NewFileRec.MacNum = MacNum
                        NewFileRec.FileType = ManFileType
                        NewFileRec.SlotNum = SlotNum
                        ItemDict.Add(SlotNum, NewFileRec)
                      End If

                      'set the appropriate field in the object
                      Select Case i
                        Case 1  'filename
                          'if the filename has already been read from the file, don't read it again
                          If Not String.IsNullOrWhiteSpace(NewFileRec.FileName) Then Continue Do
                          NewFileRec.FileName = StrDataVal
                        Case 2  'description
                          'if the description has already been read from the file, don't read it again
                          If Not String.IsNullOrWhiteSpace(NewFileRec.Description) Then Continue Do
                          NewFileRec.Description = StrDataVal
                        Case 3  'file size
                          'if the file size has already been read from the file, don't read it again
                          If NewFileRec.FileSize Then Continue Do
                          ' A non-numeric size leaves FileSize unchanged.
                          If IsDigitString(StrDataVal) Then NewFileRec.FileSize = CInt(StrDataVal)
                      End Select
                      ' Once a line has been assigned to a prefix, the remaining prefixes are not
                      ' checked.
                      Exit For
                    End If
                  End If
                End If
              Next
            End If
          End If
        End If
      Loop

      'make sure the new list of objects is in the correct order before we return them
      If ItemDict.Count > 0 Then
        Dim SlotList As List(Of Integer)
        ' The slots are sorted explicitly so that the output is in ascending slot order, whatever
        ' order the lines appeared in.
        SlotList = ItemDict.Keys.ToList()
        SlotList.Sort()

        For Each Slot As Integer In SlotList
          ' Slots that collected only a description or a size, with no file name, are dropped. For
          ' example, "desc1=x" alone produces nothing for slot 1.
          If (ItemDict.TryGetValue(Slot, NewFileRec)) AndAlso (Not String.IsNullOrWhiteSpace(NewFileRec.FileName)) Then
            FileData.Add(NewFileRec)
          End If
        Next
      End If

      Return Retval

    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return False
    Finally
      If (Reader IsNot Nothing) Then
        Reader.Close()
        Reader = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Reads the first line of a channel's registration status file, with the same empty-on-missing
  ''' and False-on-exception rules as ReadBeaconString.
  ''' </summary>
  Public Function ReadSIPRegStatusFile(ByVal FilePath As String, ByVal ChannelNum As Integer, ByRef StatusInfo As String) As Boolean
    Dim FileName As String
    Dim Reader As IO.StreamReader = Nothing
    Dim strLine As String = ""
    Try
      Dim Retval As Boolean = True
      StatusInfo = String.Empty

      FileName = DataFiles.GetFileName(VoipFiles.SIPRegStatus)
      ' The DataFiles name is used as a format string numbered from 1, so ChannelNum 0 reads the
      ' file for channel 1.
      FileName = String.Format(FileName, ChannelNum + 1)
      FileName = IO.Path.Combine(FilePath, FileName)
      If IO.File.Exists(FileName) Then
        Reader = IO.File.OpenText(FileName)
        If Reader.Peek() <> -1 Then
          strLine = Trim(Reader.ReadLine())
          If Not String.IsNullOrWhiteSpace(strLine) Then
            strLine = TrimToNull(strLine)
            If Not String.IsNullOrWhiteSpace(strLine) Then
              StatusInfo = strLine
            End If
          End If
        End If
      End If

      Return Retval

    Catch ex As Exception
      Trace.WriteLine(ex.ToString())
      Return False
    Finally
      If (Reader IsNot Nothing) Then
        Reader.Close()
        Reader = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Collects each non-blank line, trimmed, in file order. A missing file returns False with an
  ''' empty list. An exception part-way through returns False but keeps the lines already added.
  ''' </summary>
  Public Function ReadTimeZoneList(ByVal FileName As String, ByRef TimeZones As List(Of String)) As Boolean
    Dim RetVal As Boolean
    Dim Reader As IO.StreamReader = Nothing
    Dim ZoneItem As String
    Try
      RetVal = True
      TimeZones = New List(Of String)
      If Not IO.File.Exists(FileName) Then
        RetVal = False
      Else
        Reader = IO.File.OpenText(FileName)
        Do While Reader.Peek() <> -1
          ZoneItem = Reader.ReadLine()
          ZoneItem = Trim(ZoneItem)
          If Not String.IsNullOrWhiteSpace(ZoneItem) Then
            TimeZones.Add(ZoneItem)
          End If
        Loop
      End If
    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString())
    Finally
      If Reader IsNot Nothing Then
        Reader.Close()
        Reader.Dispose()
        Reader = Nothing
      End If
    End Try
    Return RetVal
  End Function

#End Region

#End Region

End Class
