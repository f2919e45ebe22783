' Builds one device's configuration text files from database records looked up by MAC number, one
' method per file. Each writer appends a file name to FilePath with plain concatenation, so
' FilePath must already end with a directory separator. It fetches its rows through dbAccess and
' creates the file only when every fetch it needs succeeds. It then writes key=value lines
' (comma-separated lines for router outputs), flushes, closes and clears the writer so the Finally
' block knows the file is already closed. The device type, feature set and firmware version passed
' to some writers, checked through DEVINFO, decide which optional keys are written, and stored
' values are sometimes corrected before writing. Failures are traced rather than thrown and
' surface as a False result.
Option Explicit On

Imports System.IO
Imports System.Text
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileWriter

#Region "write data files part 2"

#Region "routeroutput.cfg"

  'note: the table result set must be ordered as 1,X,Y,Z
  'outputNum, addr, port
  Private Function WriteRouterOutputs(MacNum As String, FilePath As String) As Boolean
    ' Writes one "OutputList,Addr,Port" line per row, in the order the query returns them. It
    ' returns True only when the fetch succeeded and the file was closed normally. When the fetch
    ' fails, this method never opens the file.
    Dim Result As Boolean = False
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim RowData As List(Of dbRouterOutput) = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.RouterOutputs)

      If dbAccess.RouterOutputs_GetAll(MacNum, RowData) Then
        TxtWriter = CreateTextFile(filnam)
        ' An empty result set still goes through CreateTextFile and is closed with no lines
        ' written, and the method reports success.
        If RowData.Count > 0 Then
          ' 25 is only the starting capacity; the builder grows if a row needs a longer line.
          Dim NewLine As New StringBuilder(25)

          For ix = 0 To RowData.Count - 1
            ' The same builder is reused for every row, so it must be cleared before each row's
            ' fields are appended.
            NewLine.Clear()
            ' Example: OutputList 2, Addr "A", Port 5000 produces the line "2,A,5000".
            NewLine.Append(CStr(RowData(ix).OutputList))
            NewLine.Append(",")
            NewLine.Append(RowData(ix).Addr)
            NewLine.Append(",")
            NewLine.Append(CStr(RowData(ix).Port))
            TxtWriter.WriteLine(NewLine.ToString)
          Next
        End If
        '
        TxtWriter.Flush()
        TxtWriter.Close()
        ' Clearing the reference tells the Finally block that the writer is already closed, so it
        ' is not flushed or closed a second time.
        TxtWriter = Nothing
        '
        Result = True
      End If

      Return Result
    Catch ex As Exception
      ' Any exception from the lookup, file creation or writing is only traced. The method returns
      ' False, because Result is set True only after the close.
      Trace.WriteLine(ex.ToString)
      Return Result
    Finally
      ' Reached with a live writer only when an exception interrupted writing, so the partly
      ' written file is flushed and closed.
      If TxtWriter IsNot Nothing Then
        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "videoconfig.cfg"
  Private Function WriteVideoConfig(MacNum As String, FilePath As String) As Boolean
    ' Needs both the main video record and the per-parameter rows. Because AndAlso short-circuits,
    ' the parameter rows are not fetched when the main record is missing, and no file is written
    ' in either failure case.
    Dim result As Boolean = False
    Dim filnam, ParamName As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim rowVMain As dbVideoMain = Nothing
    Dim rows As List(Of dbVideoConfig) = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.VideoCfg)

      If dbAccess.VideoMain_GetItem(MacNum, rowVMain) AndAlso dbAccess.VideoConfig_GetItems(MacNum, rows) Then
        TxtWriter = CreateTextFile(filnam)
        TxtWriter.WriteLine("dvrStrm=" & CStr(rowVMain.DvrStream))
        ' A zero or negative port is written as an empty value rather than a number; for example,
        ' DvrPort 0 gives "dvrVidStrmPort=".
        If rowVMain.DvrPort > 0 Then
          TxtWriter.WriteLine("dvrVidStrmPort=" & CStr(rowVMain.DvrPort))
        Else
          TxtWriter.WriteLine("dvrVidStrmPort=")
        End If
        TxtWriter.WriteLine("dvrVidStrmDest=" & rowVMain.DvrDest)
        TxtWriter.WriteLine("dvrVidStrmRtpPload=" & CStr(rowVMain.DvrRtpPload))
        TxtWriter.WriteLine("phoneSystem=" & CStr(rowVMain.PhoneSystem))

        '
        If rows.Count > 0 Then
          For Each r In rows
            ' Maps each row's ParamType to a key name. Types 4 to 7 append StreamID; for example,
            ' type 6 with StreamID 1 writes "targetBitRate1=<ItemValue>". Types 2 and 3 carry no
            ' stream suffix.
            Select Case r.ParamType
              Case 2 'videoconfig param 2 is the only param that uses rowindex 0 </paramid/paramtype/1/paramtype/2>
                ParamName = "videoResolution"
              Case 3
                ParamName = "sipStrm"
              Case 4
                ParamName = "profile" & CStr(r.StreamID)
              Case 5
                ParamName = "level" & CStr(r.StreamID)
              Case 6
                ParamName = "targetBitRate" & CStr(r.StreamID)
              Case 7
                ParamName = "rateControl" & CStr(r.StreamID)
              ' Every other type, including 1, gets an empty name, and the length check below
              ' skips that row.
              Case Else
                ParamName = ""
            End Select
            If ParamName.Length > 0 Then
              TxtWriter.WriteLine(ParamName & "=" & CStr(r.ItemValue))
            End If
          Next
        End If
        '
        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      ' This Finally only closes the writer. StreamWriter.Close flushes buffered text itself, so
      ' no separate Flush is needed here.
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "serial-N-props.cfg"

  Private Function WriteSerialProps(MacNum As String, FilePath As String, NumSerial As Integer) As Boolean
    ' The result starts True and stays True only if every port's record is found. A missing record
    ' sets it False, but the loop goes on, so the remaining ports still get their files.
    Dim result As Boolean
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbSerialProps = Nothing

    Try
      result = True
      ' A zero or negative port count writes no files and reports success.
      If NumSerial <= 0 Then Return result
      ' File numbers start at 1 while the database index starts at 0, so port 1 reads index 0 and
      ' writes the file name formatted with 1.
      For idxRow As Integer = 1 To NumSerial
        Dim fileIndex = idxRow - 1

        ' The stored file name is used as a composite format string, and the 1-based port number
        ' is inserted wherever its placeholder sits.
        filnam = DataFiles.GetFileName(VoipFiles.SerialProps)
        filnam = FilePath & String.Format(filnam, idxRow)

        ' When the lookup fails, nothing from row is written for this port and the loop moves to
        ' the next one.
        If Not dbAccess.SerialProps_GetItem(MacNum, fileIndex, row) Then
          result = False
        Else
          TxtWriter = CreateTextFile(filnam)

          ' All nine keys are written unconditionally. The & operator converts non-string fields
          ' to text, as CStr does in the other writers.
          TxtWriter.WriteLine("baudrate=" & row.BaudRate)
          TxtWriter.WriteLine("stopbits=" & row.StopBits)
          TxtWriter.WriteLine("parity=" & row.Parity)
          TxtWriter.WriteLine("databits=" & row.DataBits)
          TxtWriter.WriteLine("flowcontrol=" & row.FlowControl)
          TxtWriter.WriteLine("tcpctrlport=" & row.TcpCtrlPort)
          TxtWriter.WriteLine("tcpdataport=" & row.TcpDataPort)
          TxtWriter.WriteLine("maxconnections=" & row.MaxConnections)
          TxtWriter.WriteLine("connectiontimeout=" & row.ConnectionTimeout)

          TxtWriter.Flush()
          TxtWriter.Close()
          TxtWriter = Nothing
        End If

      Next

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      ' An exception ends the loop, so later ports get no file, and the whole call reports False.
      result = False
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "strobe.cfg"

  Private Function WriteStrobe(MacNum As String, FilePath As String, DevType As Integer, FeatSet As FeatureSet, VersObj As Version, UsedGroups As HashSet(Of String)) As Boolean
    Dim result As Boolean = False
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbStrobe = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.Strobe)

      ' Writes the sync master flag, strobe group, send-audio flag and, when allowed, the
      ' priority. The method returns False with no file when no strobe record exists.
      If dbAccess.Strobe_GetItem(MacNum, row) Then
        TxtWriter = CreateTextFile(filnam)

        'v2
        'bug 2823
        If DEVINFO(DevType).StrobeAdvanced.HasFeature(VersObj) Then row.SyncMaster = False
        ' When the device's advanced-strobe feature applies to this version, row.SyncMaster is
        ' overwritten before writing. Such devices therefore always get "syncmaster" written as
        ' false, whatever was stored.
        TxtWriter.WriteLine("syncmaster=" & BoolToString(row.SyncMaster))

        'v6
        'some regressions: if the group ID value is saved in tblStrobe, but does not appear in strobegroup.cfg then we have a conflict
        'when that happens, then we need to revert this value to an empty string
        Dim GroupID As String = ""
        If Not String.IsNullOrWhiteSpace(row.StrobeGroup) Then
          ' A Nothing UsedGroups is treated as an empty set, so any stored group is dropped. For
          ' example, stored "G1" with UsedGroups {"G2"} writes "strobegroup=".
          If UsedGroups IsNot Nothing AndAlso UsedGroups.Contains(row.StrobeGroup) Then
            GroupID = row.StrobeGroup
          End If
        End If
        TxtWriter.WriteLine("strobegroup=" & GroupID)

        TxtWriter.WriteLine("sendaudio=" & BoolToString(row.SendAudio))
        ' The priority key appears when the stored value is positive or the device supports strobe
        ' priority for this feature set and version. A zero priority on a device without the
        ' feature omits the key entirely.
        If row.StrobePriority > 0 OrElse DEVINFO(DevType).StrobePriority.HasFeature(FeatSet, VersObj) Then
          TxtWriter.WriteLine("strobepriority=" & CStr(row.StrobePriority))
        End If

        'note: the file strobegroup.cfg is written with a "grand compile"

        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        '
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "polycom.cfg"

  Private Function WritePolycom(MacNum As String, FilePath As String) As Boolean
    ' Writes the multicast address, port and enabled flag from a single record. The method returns
    ' False and creates no file when the record is not found.
    Dim result As Boolean = False
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbPolycom = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.Polycom)

      If dbAccess.Polycom_GetItem(MacNum, row) Then
        TxtWriter = CreateTextFile(filnam)

        TxtWriter.WriteLine("mcast=" & row.PolyMCast)
        TxtWriter.WriteLine("port=" & CStr(row.PolyPort))
        TxtWriter.WriteLine("enabled=" & BoolToString(row.PolyEnabled))

        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        '
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "cistera.cfg"

  Private Function WriteCistera(MacNum As String, FilePath As String) As Boolean
    Dim result As Boolean = False
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbCistera = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.Cistera)

      If dbAccess.Cistera_GetItem(MacNum, row) Then

        ' A zero or negative stored port is replaced with DEF_CISTERA_PORT, so the written port is
        ' always positive.
        If row.CistPort <= 0 Then row.CistPort = DEF_CISTERA_PORT

        'bug 2409 TIP
        If row.CistEnabled AndAlso String.IsNullOrWhiteSpace(row.CistServer) Then
          ' The enabled flag is forced off when the server is blank, so "enabled=" is written true
          ' only alongside a non-blank server.
          row.CistEnabled = False
        End If

        TxtWriter = CreateTextFile(filnam)

        TxtWriter.WriteLine("enabled=" & BoolToString(row.CistEnabled))
        TxtWriter.WriteLine("server=" & row.CistServer)
        TxtWriter.WriteLine("port=" & CStr(row.CistPort))
        TxtWriter.WriteLine("volume=" & CStr(row.CistVolume))

        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        '
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "clock.cfg"

  Private Function WriteClockInfo(MacNum As String, FilePath As String) As Boolean
    ' Writes eight keys in a fixed order from one record, with booleans passed through
    ' BoolToString and numbers through CStr.
    Dim result As Boolean = False
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbClockInfo = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.Clock)

      If dbAccess.ClockInfo_GetItem(MacNum, row) Then
        TxtWriter = CreateTextFile(filnam)

        TxtWriter.WriteLine("servermode=" & BoolToString(row.ServerMode))
        TxtWriter.WriteLine("ntprate=" & CStr(row.NTPRate))
        TxtWriter.WriteLine("ntperrorrate=" & CStr(row.NTPErrorRate))
        TxtWriter.WriteLine("mcastCtlAddr=" & row.MCastCtlAddr)
        TxtWriter.WriteLine("mcastCtlPort=" & CStr(row.MCastCtlPort))
        TxtWriter.WriteLine("monitorAddr=" & row.MonitorAddr)
        TxtWriter.WriteLine("monitorPort=" & CStr(row.MonitorPort))
        TxtWriter.WriteLine("dynNtpSetting=" & BoolToString(row.DynNtpSetting))

        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        '
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "informacast.cfg"

  Private Function WriteInformaCast(MacNum As String, FilePath As String, DevType As Integer, FeatSet As FeatureSet, VersObj As Version) As Boolean
    ' The result starts True and is set False by either fetch failure or by an exception. The
    ' single Return after Try gives every path one exit.
    Dim result As Boolean = True
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim rowMain As dbICMain = Nothing
    Dim rowServers As List(Of dbICServer) = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.InformaCast)

      If Not dbAccess.ICMain_GetItem(MacNum, rowMain) Then
        result = False
      ElseIf Not dbAccess.ICServers_GetAll(MacNum, rowServers) Then
        result = False
      Else
        '
        If result Then

          'bug 2865
          'note: rowServers: if we have nothing, then set the Registration Override to false
          '#1972: Question about field manager moduels
          ' I have added conditions to the Registration override, SLP Override, Dns even not enabled all are get saving 
          If rowServers Is Nothing Then
            ' With no server rows, the registration override is cleared, so "regOverride" is never
            ' written true alongside an empty server list.
            rowMain.RegOverride = False
          ElseIf rowServers.Count = 0 Then
            rowMain.RegOverride = False
          End If
          If String.IsNullOrWhiteSpace(rowMain.SlpSrvr) AndAlso String.IsNullOrWhiteSpace(rowMain.TftpSrvr) Then
            ' The SLP override is cleared only when both the SLP and TFTP servers are blank;
            ' either one being set keeps the stored flag.
            rowMain.SlpOverride = False
          End If
          If String.IsNullOrWhiteSpace(rowMain.DNSPrimarySrvr) Then
            ' The DNS SRV flag is cleared when the primary DNS server is blank. The DNS block
            ' below also tests this flag, so the change affects whether that block is written.
            rowMain.DNSSrvSelected = False
          End If

          '
          TxtWriter = CreateTextFile(filnam)
          TxtWriter.WriteLine("enabled=" & BoolToString(rowMain.ICEnabled))
          TxtWriter.WriteLine("regOverride=" & BoolToString(rowMain.RegOverride))

          If rowServers IsNot Nothing Then
            ' IcPort is the zero-based key suffix, not a network port. The first server writes
            ' serverIp0, serverPort0 and serverPrefix0.
            Dim IcPort As Integer = 0
            For Each rw In rowServers
              TxtWriter.WriteLine(String.Format("serverIp{0}={1}", IcPort, rw.ServerAddress))
              TxtWriter.WriteLine(String.Format("serverPort{0}={1}", IcPort, rw.ServerPort))
              TxtWriter.WriteLine(String.Format("serverPrefix{0}={1}", IcPort, rw.Prefix))
              IcPort += 1 'Increase the index by 1 for next server information
              ' The loop exits after 12 servers have been written, using suffixes 0 through 11.
              ' Any further rows are ignored.
              If IcPort >= 12 Then Exit For 'Because max server is 11 for informacast
            Next
          End If

          TxtWriter.WriteLine("slpOverride=" & BoolToString(rowMain.SlpOverride))
          TxtWriter.WriteLine("slpSrvr0=" & rowMain.SlpSrvr) 'note rowMain.TftpSrvr=informacast.cfg tftpSrvr; rowMain.SlpSrvr=informacast.cfg slpSrvr0
          TxtWriter.WriteLine("tftpSrvr=" & rowMain.TftpSrvr)
          TxtWriter.WriteLine("regIntervalSec=" & CStr(rowMain.RegIntervalSec))
          TxtWriter.WriteLine("capKeepAlive=" & CStr(rowMain.CapKeepAlive))


          ' When the NTP-only feature applies, useServerTime is always written false, regardless
          ' of the stored value.
          If DEVINFO(DevType).IC_NtpOnly.HasFeature(FeatSet, VersObj) Then
            TxtWriter.WriteLine("useServerTime=" & BoolToString(False))
          Else
            TxtWriter.WriteLine("useServerTime=" & BoolToString(rowMain.UseServerTime))
          End If

          TxtWriter.WriteLine("configsip=" & BoolToString(rowMain.ConfigSIP))

          'v4
          If DEVINFO(DevType).IC_RtpTimeout.HasFeature(FeatSet, VersObj) Or Not (rowMain.RtpTimeout = 5) Then 'bug 2695
            TxtWriter.WriteLine("rtpTimeout=" & CStr(rowMain.RtpTimeout))
          End If

          'v5 bug 2404
          If DEVINFO(DevType).IC_SignFontColor.HasFeature(FeatSet, VersObj) Or Not (rowMain.ICFont = 1) Or Not (rowMain.ICColor = 1) Then
            TxtWriter.WriteLine("informacastFont=" & CStr(rowMain.ICFont))
            TxtWriter.WriteLine("informacastColor=" & CStr(rowMain.ICColor))
          End If
          'v6
          If DEVINFO(DevType).IC_ColorPriority.HasFeature(FeatSet, VersObj) Or rowMain.UsePriorityColor Then
            TxtWriter.WriteLine("usePriorityColor=" & BoolToString(rowMain.UsePriorityColor))
            TxtWriter.WriteLine("highPriorityLevel=" & CStr(rowMain.HighPriorityLevel))
          End If
          'V7 
          If DEVINFO(DevType).IC_DNSSrv.HasFeature(FeatSet, VersObj) Or rowMain.DNSSrvSelected Then 'bug 2695
            TxtWriter.WriteLine("dnssrvselected=" & BoolToString(rowMain.DNSSrvSelected))
            TxtWriter.WriteLine("dnsprimarysrvr=" & rowMain.DNSPrimarySrvr)
          End If

          TxtWriter.Flush()
          TxtWriter.Close()
          TxtWriter = Nothing
          '
        End If
      End If


    Catch ex As Exception
      ' An exception reports False. The Finally block closes any partly written file, and the file
      ' is not deleted here.
      result = False
      Trace.WriteLine(ex.ToString)
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try

    Return result
  End Function

#End Region

#Region "syn_apps.cfg"

  Private Function WriteSynApps(MacNum As String, FilePath As String) As Boolean
    Dim result As Boolean = False
    Dim filnam, strSrvIx, ParamVal As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbSynAppsMain = Nothing
    Dim rowServer As List(Of dbSynAppsServer) = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.SynApps)

      ' Both the main record and the server list must load; otherwise no file is written and the
      ' method returns False.
      If dbAccess.SynAppsMain_GetItem(MacNum, row) AndAlso dbAccess.SynAppsServers_GetAll(MacNum, rowServer) Then
        If rowServer Is Nothing Then
          ' Static servers are switched off when there are no server rows, so the file never asks
          ' for static servers with none listed.
          row.StaticServers = False
        ElseIf rowServer.Count = 0 Then
          row.StaticServers = False
        End If

        TxtWriter = CreateTextFile(filnam)

        TxtWriter.WriteLine("enabled=" & BoolToString(row.SynAppsEnabled))
        TxtWriter.WriteLine("usestaticserver=" & BoolToString(row.StaticServers))

        ' 1 to 4
        For idxServer As Integer = 1 To 4
          Dim arrIx = idxServer - 1
          ParamVal = ""
          ' The If mixes an empty string with an Integer, so CStr turns the result into the suffix
          ' text: an empty suffix for the first server and the number for the others.
          strSrvIx = CStr(If(idxServer = 1, "", idxServer))
          If rowServer IsNot Nothing AndAlso rowServer.Count > 0 AndAlso arrIx < rowServer.Count Then
            ParamVal = rowServer(arrIx).ServerAddress
          End If
          TxtWriter.WriteLine(String.Format("server{0}={1}", strSrvIx, ParamVal))
        Next

        TxtWriter.WriteLine("controlport=" & CStr(row.SynAppsPort))

        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        '
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "sign_display.cfg"

  Private Function WriteSignDisplay(MacNum As String, FilePath As String, DevType As Integer, FeatSet As FeatureSet, VersObj As Version) As Boolean
    ' The result starts True and becomes False if either lookup fails or an exception occurs. The
    ' timed-brightness feature is checked once, before the lookups.
    Dim result As Boolean = True
    Dim filnam, nam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbSign = Nothing
    Dim rowsBright As List(Of dbSignBrightness) = Nothing
    Dim strHourName As String
    Dim idHour As Integer

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.Sign)


      Dim HasTimedBright As Boolean = DEVINFO(DevType).Sign_TimedBrightness.HasFeature(FeatSet, VersObj)

      If Not dbAccess.Signs_GetItem(MacNum, row) Then
        result = False
      ElseIf Not dbAccess.SignBrightness_GetAll(MacNum, rowsBright) Then
        result = False
      Else

        If result Then
          TxtWriter = CreateTextFile(filnam)

          TxtWriter.WriteLine("brightness=" & CStr(row.MaxBrightness))
          TxtWriter.WriteLine("minBrightness=" & CStr(row.MinBrightness))
          TxtWriter.WriteLine("clockColor=" & CStr(row.ClockColor))
          TxtWriter.WriteLine("lowRaw=" & CStr(row.LowRaw))
          TxtWriter.WriteLine("highRaw=" & CStr(row.HighRaw))
          TxtWriter.WriteLine("ignoreLight=" & BoolToString(row.IgnoreLight))
          TxtWriter.WriteLine("ecoMode=" & BoolToString(row.EcoMode))
          TxtWriter.WriteLine("clockFormat=" & CStr(row.ClockFormat))
          TxtWriter.WriteLine("textColor=" & CStr(row.TextColor))
          TxtWriter.WriteLine("ecoMinutes=" & CStr(row.EcoMinutes))

          ' The language key is written when the stored value is not 1 or when the device supports
          ' the language setting.
          If row.Language <> 1 OrElse DEVINFO(DevType).Sign_Language.HasFeature(FeatSet, VersObj) Then
            TxtWriter.WriteLine("language=" & CStr(row.Language))
          End If

          'brightness values
          'firm v1 and v:7, 8, 9 = timeBrightness=47287 WAV = 50 AVS = 34
          'so don't write timedbright value if we are WAV or AVS
          'notes: we have removed from WAV= 2109 and AVs= 2050 and now we set back to original so we need to check file name while writing because
          'from v1, we are writing timed brightness values.
          ' so WAV and AVS will not get these values.
          If HasTimedBright Or row.TimedBrightness Or rowsBright.Count > 0 Then 'bug 2763

            ' This block is written when the device supports timed brightness, the stored flag is
            ' on, or any hourly rows exist. When none of these holds, neither the flag nor any
            ' hourly keys appear.
            TxtWriter.WriteLine("timedBrightness=" & BoolToString(row.TimedBrightness))

            For Each rw In rowsBright
              idHour = rw.HourID
              '
              If [Enum].IsDefined(GetType(SignHours), idHour) Then
                strHourName = [Enum].GetName(GetType(SignHours), idHour)
                If Not String.IsNullOrWhiteSpace(strHourName) Then
                  nam = String.Format("{0}={1}", strHourName, rw.BrightLevel)
                  TxtWriter.WriteLine(nam)
                End If
              End If
              '
            Next
          End If

          TxtWriter.Flush()
          TxtWriter.Close()
          TxtWriter = Nothing
        End If

      End If
    Catch ex As Exception
      result = False
      Trace.WriteLine(ex.ToString)
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try

    Return result
  End Function

#End Region

#Region "countdown.cfg"

  Private Function WriteCountdown(MacNum As String, FilePath As String) As Boolean
    ' Writes twelve keys from one record: ten countdown settings followed by the count-up maximum
    ' and roll flag. The method returns False with no file when the record is missing.
    Dim result As Boolean = False
    Dim filnam As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbCountdown = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.Countdown)

      If dbAccess.Countdown_GetItem(MacNum, row) Then
        TxtWriter = CreateTextFile(filnam)

        TxtWriter.WriteLine("countdownSeconds=" & CStr(row.DownSeconds))
        TxtWriter.WriteLine("countdownIncrement=" & CStr(row.DownIncrement))
        TxtWriter.WriteLine("countdownMinimum=" & CStr(row.DownMinimum))
        TxtWriter.WriteLine("countdownMaximum=" & CStr(row.DownMaximum))
        TxtWriter.WriteLine("countdownGoNegative=" & BoolToString(row.DownGoNegative))
        TxtWriter.WriteLine("countdownMaxNegative=" & CStr(row.DownMaxNegative))
        TxtWriter.WriteLine("countdownWarn=" & CStr(row.DownWarn))
        TxtWriter.WriteLine("countdownVerbosity=" & CStr(row.DownVerbosity))
        TxtWriter.WriteLine("countdownBuzzZero=" & BoolToString(row.DownBuzzZero))
        TxtWriter.WriteLine("countdownPriority=" & CStr(row.DownPriority))

        TxtWriter.WriteLine("countupMax=" & CStr(row.CountUpMax))
        TxtWriter.WriteLine("countupRoll=" & BoolToString(row.CountUpRoll))

        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        '
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#Region "snmp.cfg"

  'snmpEnabled= boolean
  'snmpPort
  'snmpCommunity
  'sysLocation       base64
  'sysContact        base64

  Private Function WriteSNMP(MacNum As String, FilePath As String) As Boolean
    ' Enabled flag, port and community string are written as stored. The location and contact text
    ' are Base64-encoded first, so those two values appear in encoded form in the file.
    Dim result As Boolean = False
    Dim filnam, currData As String
    Dim TxtWriter As StreamWriter = Nothing
    Dim row As dbSNMP = Nothing

    Try
      filnam = FilePath & DataFiles.GetFileName(VoipFiles.SNMP)

      If dbAccess.SNMP_GetItem(MacNum, row) Then
        TxtWriter = CreateTextFile(filnam)


        TxtWriter.WriteLine("snmpEnabled=" & BoolToString(row.SnmpEnabled))
        TxtWriter.WriteLine("snmpPort=" & CStr(row.SnmpPort))
        TxtWriter.WriteLine("snmpCommunity=" & row.SnmpCommunity)

        currData = DataHelper.EncodeBase64String(row.SysLocation)
        TxtWriter.WriteLine("sysLocation=" & currData)

        currData = DataHelper.EncodeBase64String(row.SysContact)
        TxtWriter.WriteLine("sysContact=" & currData)

        TxtWriter.Flush()
        TxtWriter.Close()
        TxtWriter = Nothing
        '
        result = True
      End If

      Return result
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return result
    Finally
      If TxtWriter IsNot Nothing Then
        TxtWriter.Close()
        TxtWriter = Nothing
      End If
    End Try
  End Function

#End Region

#End Region

End Class
