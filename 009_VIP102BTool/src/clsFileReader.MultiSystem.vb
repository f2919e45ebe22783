' Reads a device's configuration files from disk into typed records: card modes, tool data,
' failover, dial code length, names, page properties, volume offsets and encryption settings. Each
' reader asks DataFiles.GetFileName for a file kind and turns it into a path with GetFullPath. It
' then loads the whole text with ReadCompleteFile and pulls named values out with GetItemValue.
' The one exception is the card reader, which reads comma-separated lines itself. Every reader
' fills a ByRef record and returns a success flag. Most set ReadVals.NeedsUpdate when an expected
' value is missing, and they catch every exception, trace it and return False.
Option Strict Off
Option Explicit On

Imports VoipDeviceInfo
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports Nortavio.Common
Imports Nortavio.LogWriters

Partial Friend Class clsFileReader

#Region "Multicast Serial Numbers Methods"
  ''' <summary>
  ''' Builds the per-port card mode list for a device. The stored SPICards file is read, or the
  ''' SPIActive file when ForDetected is True. If the file is absent, the initialised list is
  ''' returned as it stands, and this only counts as failure when FileRequired is True.
  ''' </summary>
  Private Function ReadMultiSerialCards(ByRef ReadVals As clsReadVals, ByRef CardList As List(Of Integer), ByVal ForDetected As Boolean, ByVal FileRequired As Boolean) As Boolean
    Dim Success As Boolean = True
    Dim FileName As String = ""
    Dim DestMac As String
    Dim DestType As Integer
    Dim Textline As String
    Dim isr As System.IO.StreamReader = Nothing
    Dim CardModes() As String
    Dim Port As Integer
    Dim Value As Integer
    Dim NumChannels As Integer

    Try
      ' CardList starts as Nothing, so the checks below reject the call unless InitCardList hands
      ' back a non-empty list.
      CardList = Nothing
      DestMac = ReadVals.MacNum
      DestType = ReadVals.DevType
      NumChannels = ReadVals.Channels
      'Init the Cards() array to all 255
      If DEVINFO.InitCardList(DestType, NumChannels, CardList) = False Then
        Success = False
        Exit Try
      End If
      If (CardList Is Nothing) = True Then
        Success = False
        Exit Try
      End If
      If CardList.Count = 0 Then
        Success = False
        Exit Try
      End If
      If ForDetected Then
        FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.SPIActive)
        FileName = GetFullPath(ReadVals, FileName, False)
      Else
        FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.SPICards)
        FileName = GetFullPath(ReadVals, FileName)
      End If
      If System.IO.File.Exists(FileName) = False Then
        If FileRequired Then Success = False
      Else
        isr = System.IO.File.OpenText(FileName)
        ' Each line is read as "port,value". For example, "3, 1" sets CardList(3) = 1. Lines with
        ' fewer than two fields are skipped, and so are ports outside 0..Count-1. Val turns
        ' non-numeric text into 0, so a garbled port lands on entry 0.
        Do While isr.Peek <> -1
          Textline = isr.ReadLine
          If Textline.Length > 0 Then
            CardModes = Nothing
            CardModes = Split(Textline, ",")
            If CardModes.Length >= 2 Then
              Port = Val(Trim(CardModes(0)))
              Value = Val(Trim(CardModes(1)))
              If Port >= 0 And Port < CardList.Count Then
                CardList(Port) = Value
              End If
            End If
          End If
        Loop
        ' The reader is set to Nothing after closing, so the Finally block closes it only when an
        ' exception left it open.
        isr.Close()
        isr = Nothing
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      ' After an exception the caller gets False, but CardList may already hold some entries
      ' written from the file.
      Return False

    Finally
      If isr Is Nothing = False Then
        isr.Close()
        isr = Nothing
      End If

    End Try
    Return Success
  End Function
#End Region

#Region "Read Multicast Mode Radio Button Methods"
  ''' <summary>
  ''' Fills a new dbToolData from the toolData file. A missing file still returns True with an empty
  ''' record. Only a failed read or an exception returns False.
  ''' </summary>
  Private Function ReadMultiToolData(ByRef ReadVals As clsReadVals, ByRef ToolData As dbToolData) As Boolean
    Dim Success As Boolean = True
    Dim FileName As String
    Dim strErr As String = ""

    Try
      ToolData = New dbToolData
      FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.toolData)
      FileName = GetFullPath(ReadVals, FileName, False)
      If System.IO.File.Exists(FileName) = True Then
        If Me.ReadCompleteFile(FileName, strErr) = False Then
          Success = False
        Else
          ToolData.LastUpdateName = GetItemValue(strErr, "lastupdatename")
          ToolData.LastUpdateTime = GetItemValue(strErr, "lastupdatetime")
          ' Any value that Val reads as nonzero sets ResetRequired; 0, or text Val reads as 0,
          ' leaves it False.
          ToolData.ResetRequired = Not (Val(GetItemValue(strErr, "resetrequired")) = 0)
        End If
      End If
      Return Success

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False

    End Try
  End Function

  ''' <summary>
  ''' FailRec stays Nothing unless the Failover file exists and reads cleanly, so callers must check
  ''' for Nothing even when True comes back. An absent file is not an error.
  ''' </summary>
  Private Function ReadMultiFailover(ByRef ReadVals As clsReadVals, ByRef FailRec As dbFailover) As Boolean
    Dim Success As Boolean = True
    Dim FileName As String
    Dim strErr As String = ""
    Dim blnFound As Boolean

    Try
      FailRec = Nothing
      FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Failover)
      FileName = Me.GetFullPath(ReadVals, FileName, False)
      If System.IO.File.Exists(FileName) = True Then
        If Me.ReadCompleteFile(FileName, strErr) = False Then
          Success = False
        Else
          Dim VirIp As String
          FailRec = New dbFailover
          FailRec.MacNum = ReadVals.MacNum
          FailRec.DevType = ReadVals.DevType
          FailRec.IsPrimary = Not (Val(GetItemValue(strErr, "primary")) = 0)
          ' CInt(Val(...)) keeps only the leading number, so "12x" gives a VHID of 12 and text
          ' with no number gives 0.
          FailRec.VHID = CInt(Val(GetItemValue(strErr, "vhid")))
          FailRec.PeerIP = GetItemValue(strErr, "peerip")
          FailRec.PeerHost = GetItemValue(strErr, "peerhost")
          'Virtual IP was misspelt in the past...
          VirIp = GetItemValue(strErr, "virtualip", blnFound)
          ' The "virtual_ip" key is tried only when "virtualip" was not found and its value is
          ' blank. A present but empty "virtualip" wins when blnFound is True.
          If blnFound = False AndAlso String.IsNullOrWhiteSpace(VirIp) Then VirIp = GetItemValue(strErr, "virtual_ip", blnFound)
          FailRec.VirtualIP = VirIp
        End If
      End If
      Return Success

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False

    End Try
  End Function

  ''' <summary>
  ''' Gets the dial code length from the System file. The function-name assignment makes a normal
  ''' finish return True. The length stays 0 unless the key is present and holds only digits.
  ''' </summary>
  Private Function ReadMultiCodeLength(ByRef ReadVals As clsReadVals, ByRef DialCodeLength As Integer) As Boolean
    Dim FileName As String
    Dim strErr As String = ""
    Dim Value As String
    Dim Found As Boolean

    Try
      ReadMultiCodeLength = True
      DialCodeLength = 0
      FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.System)
      FileName = GetFullPath(ReadVals, FileName)
      ' An unreadable System file returns False with DialCodeLength left at 0.
      If ReadCompleteFile(FileName, strErr) = False Then
        Return False
      End If
      Value = GetItemValue(strErr, "dialcodelength", Found)
      If Found AndAlso (String.IsNullOrWhiteSpace(Value) = False) AndAlso (IsDigitString(Value) = True) Then
        ' "4" gives 4, while "4a" or " " leaves 0. A digit string too large for Integer makes CInt
        ' throw, which the Catch turns into False.
        DialCodeLength = CInt(Value)
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False

    End Try
  End Function

  ''' <summary>
  ''' Chooses between two GetFullPath variants of the System file for each of the box name and the
  ''' host/domain pair. When UseDefaults is False, both come from the False-flag path and the second
  ''' block is skipped. When UseDefaults is True, an item comes from that path only if its
  ''' SavedItems flag is set. Otherwise it comes from the True-flag path, so both reads can run.
  ''' </summary>
  Private Function ReadMultiBoxNames(ByRef ReadVals As clsReadVals, ByRef BoxName As String, ByRef HostName As String, ByRef DomainName As String) As Boolean
    Dim Success As Boolean = True
    Dim FileName As String
    Dim strErr As String = ""
    Dim GetBoxName As Boolean
    Dim GetHostData As Boolean
    Dim UseDefaults As Boolean

    Try
      BoxName = "" : HostName = "" : DomainName = ""
      UseDefaults = ReadVals.UseDefaults
      If UseDefaults = False Or (UseDefaults = True And ReadVals.SavedItems.BoxName = True) Then
        GetBoxName = True
      Else
        GetBoxName = False
      End If
      If UseDefaults = False Or (UseDefaults = True And ReadVals.SavedItems.HostName = True) Then
        GetHostData = True
      Else
        GetHostData = False
      End If
      If GetBoxName Or GetHostData Then
        FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.System)
        FileName = Me.GetFullPath(ReadVals, FileName, False)
        ' A failed read clears Success but does not stop the second block, so values from the
        ' other file are still returned.
        If Me.ReadCompleteFile(FileName, strErr) = False Then
          Success = False
        Else
          If GetBoxName Then
            BoxName = GetItemValue(strErr, "boxname")
          End If
          If GetHostData Then
            HostName = GetItemValue(strErr, "hostname")
            DomainName = GetItemValue(strErr, "domainname")
          End If
        End If
      End If
      If GetBoxName = False Or GetHostData = False Then
        FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.System)
        FileName = Me.GetFullPath(ReadVals, FileName, True)
        If Me.ReadCompleteFile(FileName, strErr) = False Then
          Success = False
        Else
          If GetBoxName = False Then
            BoxName = GetItemValue(strErr, "boxname")
          End If
          If GetHostData = False Then
            HostName = GetItemValue(strErr, "hostname")
            DomainName = GetItemValue(strErr, "domainname")
          End If
        End If
      End If

      Return Success

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False

    End Try
  End Function

  ''' <summary>
  ''' Starts from InitDefaults and overwrites each property found in the System file. Most missing
  ''' keys get a fixed fallback and set ReadVals.NeedsUpdate when the device feature that uses them
  ''' is present (JustZ). The order matters. OrigPageText must be loaded before the
  ''' DisablePageOverride fallback, and the SchedInfo file is read only if everything before it
  ''' succeeded.
  ''' </summary>
  Private Function ReadMultiBoxProperties(ByRef ReadVals As clsReadVals, ByRef PropsRec As dbProperties) As Boolean
    'This subroutine is different to the ReadSingleBoxProperties subroutine...
    ' Individual values can be missing, in which case we fill in a default setting
    Dim Success As Boolean = True
    Dim FileName As String
    Dim PageProps As String = ""
    Dim BoxProps As String = ""
    Dim DestMac As String
    Dim DestType As Integer
    Dim Vers As System.Version
    Dim Feats As FeatureSet
    Dim strTimeOffset As String
    Dim JustZ As Boolean
    Dim TmpVal As String, strProp As String
    Dim ConfigDefined As Boolean, UseToolFlag As Boolean, DefinedByDefault As Boolean
    Dim OrigPageText As String
    Dim TempBoxRec As dbBox = Nothing

    Try
      OrigPageText = String.Empty
      DestMac = ReadVals.MacNum
      DestType = ReadVals.DevType
      Vers = ReadVals.VersObj
      Feats = ReadVals.FeatSet

      PropsRec = New dbProperties
      Call InitDefaults(PropsRec)
      PropsRec.MacNum = DestMac

      'Get original page props from the unit
      If Success Then
        ' This file's text is used only by the DisablePageOverride fallback further down. Its read
        ' result is not checked, so a failed read just leaves OrigPageText empty.
        If DEVINFO(DestType).OverrideOrigPage.HasFeature(Feats, Vers) Then
          FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.EngineerDebug)
          FileName = GetFullPath(ReadVals, FileName)
          If System.IO.File.Exists(FileName) Then
            ReadCompleteFile(FileName, OrigPageText)
          End If
        End If

        FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.System)
        FileName = GetFullPath(ReadVals, FileName)
        ' Without the System file nothing else can be read, so Exit Try returns False with
        ' PropsRec still at its InitDefaults values.
        If Me.ReadCompleteFile(FileName, PageProps) = False Then
          Success = False
          Exit Try
        End If

        PropsRec.LogLevel = CInt(Val(GetItemValue(PageProps, "loglevel")))
        PropsRec.BoxTimeZone = CInt(Val(GetItemValue(PageProps, "timezone")))

        'Get the time offset
        JustZ = (DEVINFO(DestType).TimeLevel = VoipDeviceInfo.DeviceEnums.TimeLevels.Offsets)
        strTimeOffset = GetItemValue(PageProps, "timeoffset")
        If Len(strTimeOffset) = 0 Then
          If JustZ = True Then ReadVals.NeedsUpdate = True
        Else
          Dim TimeOffset As Integer
          ' Offsets are in minutes. Whole hours split directly: -120 gives HoursOffset -2 and
          ' MinsOffset 0. Otherwise (for example 330, where 330 Mod 60 = 30) the hours and minutes
          ' come from their own keys. If those keys are missing, both stay 0 while TimeOffset
          ' keeps the full value.
          TimeOffset = CInt(Val(strTimeOffset))
          PropsRec.TimeOffset = TimeOffset
          If TimeOffset Mod 60 = 0 Then
            'Cool, it divides evenly into the hour boundary...
            PropsRec.HoursOffset = TimeOffset \ 60
            PropsRec.MinsOffset = 0
          Else
            'Play some games because the mins part could be negative
            'We want the value in #minutes away from a full hour
            PropsRec.HoursOffset = 0
            PropsRec.MinsOffset = 0
            strTimeOffset = GetItemValue(PageProps, "hoursoffset")
            If Len(strTimeOffset) > 0 Then
              PropsRec.HoursOffset = CInt(Val(strTimeOffset))
            End If
            strTimeOffset = GetItemValue(PageProps, "minsoffset")
            If Len(strTimeOffset) > 0 Then
              PropsRec.MinsOffset = CInt(Val(strTimeOffset))
            End If
          End If
        End If

        'Get the DST flag
        strTimeOffset = GetItemValue(PageProps, "usedst")
        If Len(strTimeOffset) > 0 Then
          PropsRec.UseDST = Not (Val(strTimeOffset) = 0)
        Else
          PropsRec.UseDST = True
          If JustZ = True Then ReadVals.NeedsUpdate = True
        End If

        'Get the Posix string
        PropsRec.PosixString = GetItemValue(PageProps, "posix")

        'Get the door time
        JustZ = DEVINFO(DestType).DoorTime.HasFeature(Vers)
        strTimeOffset = GetItemValue(PageProps, "doortime")
        If Len(strTimeOffset) > 0 Then
          PropsRec.DoorTime = CInt(Val(strTimeOffset))
        Else
          PropsRec.DoorTime = 5
          If JustZ = True Then ReadVals.NeedsUpdate = True
        End If

        'Get the hold time and threshold
        JustZ = DEVINFO(DestType).UseTalkbackVals(Feats, Vers)
        strTimeOffset = GetItemValue(PageProps, "holdtime")
        If Len(strTimeOffset) > 0 Then
          PropsRec.HoldTime = CInt(Val(strTimeOffset))
        Else
          PropsRec.HoldTime = 10
          If JustZ = True Then ReadVals.NeedsUpdate = True
        End If

        strTimeOffset = GetItemValue(PageProps, "threshold")
        If Len(strTimeOffset) > 0 Then
          PropsRec.Threshold = CInt(Val(strTimeOffset))
        Else
          PropsRec.Threshold = 1500
          If JustZ = True Then ReadVals.NeedsUpdate = True
        End If

        'Get the transmit delay
        strTimeOffset = GetItemValue(PageProps, "xmtdelay")
        If Len(strTimeOffset) > 0 Then
          PropsRec.XmtDelay = CInt(Val(strTimeOffset))
        Else
          PropsRec.XmtDelay = 10
          If JustZ = True Then ReadVals.NeedsUpdate = True
        End If

        'Get the SIP Trunk mode
        PropsRec.SIPTrunk = False   'Start with it disabled
        ' Here a missing key sets NeedsUpdate whenever the device supports SIP trunk mode, with no
        ' JustZ check. Any value other than 1 leaves trunk mode off.
        If DEVINFO(DestType).SIPModeTrunk.HasFeature(Feats, Vers) Then
          strTimeOffset = GetItemValue(PageProps, "siptrunk")
          If Len(strTimeOffset) > 0 Then
            If Val(strTimeOffset) = 1 Then PropsRec.SIPTrunk = True
          Else
            ReadVals.NeedsUpdate = True
          End If
        End If

        '24 hour format flag
        JustZ = DEVINFO(DestType).Fmt24Hour.HasFeature(Vers)
        strTimeOffset = GetItemValue(PageProps, "fmt24hour")
        If Len(strTimeOffset) > 0 Then
          PropsRec.Fmt24Hour = StringToBool(strTimeOffset)
        Else
          'Absence of the 24 hour flag defaults to False (12 hour mode)
          PropsRec.Fmt24Hour = False
        End If

        'Variable relay control for these products
        JustZ = DEVINFO(DestType).RelayCtl.HasFeature(Vers)
        strTimeOffset = GetItemValue(PageProps, "relayctl")
        If Len(strTimeOffset) > 0 Then
          PropsRec.RelayCtl = CInt(Val(strTimeOffset))
        Else
          PropsRec.RelayCtl = 0
          If JustZ = True Then
            ReadVals.NeedsUpdate = True
          End If
        End If

        'SIP Client flag
        JustZ = (DEVINFO(DestType).SIPActive.HasFeature(Vers))
        strTimeOffset = GetItemValue(PageProps, "sipactive")
        If Len(strTimeOffset) > 0 Then
          PropsRec.SIPActive = StringToBool(strTimeOffset)
        Else
          'This is a very old flag, so default it to true regardless of JustZ
          PropsRec.SIPActive = True
          If JustZ = True Then ReadVals.NeedsUpdate = True
        End If

        'anyGMC
        JustZ = (DEVINFO(DestType).GMCastActive.HasFeature(Vers))
        strTimeOffset = GetItemValue(PageProps, "gmcastactive")
        If Len(strTimeOffset) > 0 Then
          PropsRec.GMCastActive = StringToBool(strTimeOffset)
        Else
          'This is a very old flag, so default it to true regardless of JustZ
          PropsRec.GMCastActive = True
          If JustZ = True Then ReadVals.NeedsUpdate = True
        End If

        'SIP Transport
        strTimeOffset = GetItemValue(PageProps, "siptransport")
        If Len(strTimeOffset) > 0 Then
          PropsRec.SIPTransport = CInt(Val(strTimeOffset))
        Else
          PropsRec.SIPTransport = 0
        End If

        'GF Supervision Flag
        strProp = GetItemValue(PageProps, "gfsupervision")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          PropsRec.GfSupervision = StringToBool(strProp)
        End If
        'GF Supervision Log Message String
        strProp = GetItemValue(PageProps, "gfsuplogmsg")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          PropsRec.GfSupLogMsg = strProp
        End If
        'GF Supervision Repeat Interval
        strProp = GetItemValue(PageProps, "gfsuprptinterval")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          If IsDigitString(strProp) Then
            PropsRec.GfSupRptInterval = CInt(strProp)
          End If
        End If
        'GF Supervision External Dial Code
        strProp = GetItemValue(PageProps, "gfsupextdialcode")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          PropsRec.GfSupExtDialCode = strProp
        End If

        'SIP External Speaker Type
        strProp = GetItemValue(PageProps, "speakertype")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          PropsRec.SpeakerType = CInt(Val(strProp))
        Else
          PropsRec.SpeakerType = 0
        End If

        'Disable Page Override
        strProp = "disablepageoverride"
        TmpVal = GetItemValue(PageProps, strProp, ConfigDefined)
        ' The unit's own value wins. Only when the key is absent or blank, and the device supports
        ' the override, is the same key looked up in OrigPageText. If neither has it, the
        ' InitDefaults value stays.
        If ConfigDefined = True And String.IsNullOrWhiteSpace(TmpVal) = False Then
          PropsRec.DisablePageOverride = StringToBool(TmpVal)
        ElseIf DEVINFO(DestType).OverrideOrigPage.HasFeature(Feats, Vers) Then
          TmpVal = GetItemValue(OrigPageText, strProp, ConfigDefined)
          If ConfigDefined = True And String.IsNullOrWhiteSpace(TmpVal) = False Then
            PropsRec.DisablePageOverride = StringToBool(TmpVal)
          End If
        End If

        'Output filter type
        strProp = GetItemValue(PageProps, "outfiltertype")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          PropsRec.OutputFilter = CInt(Val(strProp))
        Else
          PropsRec.OutputFilter = 0
        End If

        'SIP Client Certificate
        strProp = GetItemValue(PageProps, "sipdevcert")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          PropsRec.SIPDevCert = strProp
        End If

        'IP Phone
        strProp = GetItemValue(PageProps, "extstatusenabled")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          PropsRec.ExtStatusEnabled = StringToBool(strProp)
        End If
        'IP Phone Station Group
        strProp = GetItemValue(PageProps, "extstatusbankid")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          If IsDigitString(strProp) Then
            PropsRec.ExtStatusBankID = CInt(strProp)
          End If
        End If

        'Global Page Volume
        strProp = GetItemValue(PageProps, "pagevolume")
        If Not String.IsNullOrWhiteSpace(strProp) Then
          ' Unlike the digit-only checks above, IsIntString is used here, so the volume value goes
          ' through a different validation.
          If IsIntString(strProp) Then
            PropsRec.GlobalPageVol = CInt(strProp)
          End If
        End If

        '20180223 (bug #9356) MC Loop Loss Determination (subnet route only device)
        If DEVINFO(DestType).RouterVals Then
          strProp = GetItemValue(PageProps, "mcloopblocking")
          If Not String.IsNullOrWhiteSpace(strProp) Then
            PropsRec.MCLoopBlocking = StringToBool(strProp)
          End If
        End If

        'Get the input config
        PropsRec.InputConfig = 255
        If DEVINFO(DestType).GetInputConfigStyle(Feats, Vers) = VoipDeviceInfo.DeviceEnums.InputConfigStyles.SingleConfig Then
          If ReadVals.InputConfig <> 254 Then
            PropsRec.InputConfig = ReadVals.InputConfig
          Else
            UseToolFlag = False
            DefinedByDefault = False
            strTimeOffset = GetItemValue(PageProps, "inputconfiguration", ConfigDefined)
            If ConfigDefined AndAlso Not String.IsNullOrWhiteSpace(strTimeOffset) AndAlso AllDigits(strTimeOffset) Then
              PropsRec.InputConfig = CInt(Val(strTimeOffset))
              UseToolFlag = True
            End If
            ' The fallbacks run only for devices with inputs. With Inputs = 0, InputConfig stays
            ' 255 unless inputconfiguration supplied it.
            If ReadVals.Inputs > 0 And PropsRec.InputConfig = 255 And UseToolFlag = False Then
              If ReadVals.MissingOnly = False And ReadVals.UseDefaults = False Then
                ' WasEverUpdated on the stored box record decides whether a toolflag of 255 is
                ' accepted as is and which input count the final guess uses.
                If dbAccess.Boxes_GetItem(TempBoxRec, DestMac) Then
                  DefinedByDefault = TempBoxRec.WasEverUpdated
                End If
              End If
              If ReadVals.MissingOnly = False And ReadVals.UseDefaults = False Then
                'Here, try to get it from the old default settings file
                FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.Input)
                ' The Input file name is formatted with 1, so only the first input's file is
                ' consulted.
                strProp = GetFullPath(ReadVals, String.Format(FileName, 1))
                If System.IO.File.Exists(strProp) = True Then
                  If ReadCompleteFile(strProp, BoxProps) = False Then
                    Success = False
                  Else
                    strTimeOffset = GetItemValue(BoxProps, "toolflag", ConfigDefined)
                    If ConfigDefined AndAlso Not String.IsNullOrWhiteSpace(strTimeOffset) AndAlso AllDigits(strTimeOffset) Then
                      PropsRec.InputConfig = CInt(Val(strTimeOffset))
                      ' Example: toolflag 255 with WasEverUpdated True keeps 255 as a deliberate
                      ' value. With WasEverUpdated False, UseToolFlag stays False and the guess
                      ' below runs.
                      If PropsRec.InputConfig <> 255 Then
                        UseToolFlag = True
                      ElseIf DefinedByDefault Then
                        UseToolFlag = True
                      End If
                      If UseToolFlag AndAlso DeviceInfo.IsSampleDevice(DestMac) = False Then
                        ReadVals.NeedsUpdate = True
                      End If
                    End If
                  End If
                End If
              End If

              If PropsRec.InputConfig = 255 And UseToolFlag = False Then
                'If it still isn't known, make a best guess
                If DefinedByDefault Then
                  PropsRec.InputConfig = DeviceInfo.GetDefaultInputConfig(DestType, ReadVals.Inputs)
                Else
                  PropsRec.InputConfig = DeviceInfo.GetDefaultInputConfig(DestType, 1)
                End If

                If DeviceInfo.IsSampleDevice(DestMac) = False Then
                  ReadVals.NeedsUpdate = True
                End If
              End If
            End If
          End If
        End If

      End If

      'Now get info from the sched.xml file if applicable
      If Success AndAlso DEVINFO(DestType).UseSchedInfo Then
        FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.SchedInfo)
        FileName = Me.GetFullPath(ReadVals, FileName)
        ' PageProps is reused for the SchedInfo text. A read failure here returns False even
        ' though all the page properties above were already filled.
        If Me.ReadCompleteFile(FileName, PageProps) = False Then
          Success = False
        Else
          PropsRec.PreDelay = CInt(Val(GetItemValue(PageProps, "predelay")))
          PropsRec.PostDelay = CInt(Val(GetItemValue(PageProps, "postdelay")))
        End If
      End If

      Return Success

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False

    End Try
  End Function

  ''' <summary>
  ''' Each missing volume offset key gets a fallback and always sets NeedsUpdate, with no feature
  ''' check. Low, medium and high fall back to 0, while emergency and absolute fall back to 6. An
  ''' unreadable System file returns False with the InitDefaults values in place.
  ''' </summary>
  Private Function ReadMultiVolOffsets(ByRef ReadVals As clsReadVals, ByRef OffRec As dbVolumeOffsets) As Boolean
    Dim Success As Boolean = True
    Dim FileName As String
    Dim strErr As String = ""
    Dim TmpStr As String
    Dim DestMac As String

    Try
      OffRec = New dbVolumeOffsets
      Call InitDefaults(OffRec)
      DestMac = ReadVals.MacNum
      OffRec.MacNum = DestMac
      FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.System)
      FileName = GetFullPath(ReadVals, FileName)
      If Me.ReadCompleteFile(FileName, strErr) = False Then
        Success = False
      Else
        TmpStr = GetItemValue(strErr, "volofflow")
        If Len(TmpStr) > 0 Then
          OffRec.VolOffLow = CInt(Val(TmpStr))
        Else
          OffRec.VolOffLow = 0
          ReadVals.NeedsUpdate = True
        End If
        TmpStr = GetItemValue(strErr, "voloffmed")
        If Len(TmpStr) > 0 Then
          OffRec.VolOffMed = CInt(Val(TmpStr))
        Else
          OffRec.VolOffMed = 0
          ReadVals.NeedsUpdate = True
        End If
        TmpStr = GetItemValue(strErr, "voloffhigh")
        If Len(TmpStr) > 0 Then
          OffRec.VolOffHigh = CInt(Val(TmpStr))
        Else
          OffRec.VolOffHigh = 0
          ReadVals.NeedsUpdate = True
        End If

        TmpStr = GetItemValue(strErr, "voloffemerg")
        If Len(TmpStr) > 0 Then
          OffRec.VolOffEmerg = CInt(Val(TmpStr))
        Else
          OffRec.VolOffEmerg = 6
          ReadVals.NeedsUpdate = True
        End If

        TmpStr = GetItemValue(strErr, "voloffabs")
        If Len(TmpStr) > 0 Then
          OffRec.VolOffAbs = CInt(Val(TmpStr))
        Else
          OffRec.VolOffAbs = 6
          ReadVals.NeedsUpdate = True
        End If
      End If

      Return Success

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False

    End Try
  End Function
#End Region

#Region "Encryption Communications Methods"

  ''' <summary>
  ''' Starts from an InitDefaults record of type EncryptVoip. A missing EncryptInfo file returns
  ''' True with those defaults unchanged, and the function-name assignment supplies the True.
  ''' </summary>
  Private Function ReadMultiEncryptInfo(ByRef ReadVals As clsReadVals, ByRef EncryptRec As dbEncryptComms) As Boolean
    Dim FileName As String
    Dim strErr As String = ""


    Try
      ReadMultiEncryptInfo = True
      Dim tmp As String
      Dim DestMac As String = ReadVals.MacNum
      EncryptRec = New dbEncryptComms
      Call InitDefaults(EncryptRec, DestMac, VoipDeviceInfo.DeviceEnums.EncryptRecTypes.EncryptVoip)

      FileName = DataFiles.GetFileName(VoipDeviceInfo.DeviceEnums.VoipFiles.EncryptInfo)
      FileName = Me.GetFullPath(ReadVals, FileName, False)
      If System.IO.File.Exists(FileName) = True Then
        If Me.ReadCompleteFile(FileName, strErr) = False Then
          Return False
        Else

          tmp = GetItemValue(strErr, "vscenabled")
          ' A blank value switches encryption off, while a blank audio value below switches audio
          ' encryption on.
          If Not String.IsNullOrWhiteSpace(tmp) Then EncryptRec.EncryptFlag = StringToBool(tmp) Else EncryptRec.EncryptFlag = False

          tmp = GetItemValue(strErr, "vscaudioenabled")
          If Not String.IsNullOrWhiteSpace(tmp) Then EncryptRec.EncryptAudio = StringToBool(tmp) Else EncryptRec.EncryptAudio = True

          tmp = GetItemValue(strErr, "vsckey")
          ' The key replaces the default only when present and is passed through FixBase64String
          ' before storing.
          If Not String.IsNullOrWhiteSpace(tmp) Then EncryptRec.EncryptKey = DataHelper.FixBase64String(tmp)

        End If
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False

    End Try
  End Function

#End Region

End Class
