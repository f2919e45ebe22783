' Maps the tool's on-disk layout: fixed folder and file names, per-device data folders under a
' caller-supplied base path, defaults folders chosen by device type, and device file names chosen
' by file enum. The directory creators first build a path, either through GetDeviceDataDir or by
' combining it themselves, and then make sure the folder exists. On any failure they return "", so
' callers test for an empty string instead of catching exceptions. Most methods write exceptions
' to Trace and swallow them; GetFileUploadSettings and GetManagedFilesTOC have no handler.
' GetManagedFilesTOC produces values for GetFileName, and RemoveSecureFiles uses GetFileName to
' find the one file it deletes.
Imports Nortavio.Common
Imports VoipDeviceInfo

''' <summary>
''' Holds only constants and Shared functions, so it is used without an instance; Friend keeps it
''' inside this assembly.
''' </summary>
Friend Class DataFiles
    '*** Directory Constants
    Public Const CONVERT_LOGS_DIR As String = "ConvertLogs"     'Convert logs directory
    ''' <summary>
    ''' Parent folder of every per-device folder built by CreateIPDataDir and GetDeviceDataDir, so
    ''' both kinds of device folder sit side by side here.
    ''' </summary>
    Public Const DATA_DIR As String = "DataFiles"               'Root data file directory
    ''' <summary>
    ''' Parent of the per-family subfolders that GetDefaultsDir chooses by device type.
    ''' </summary>
    Public Const DEFAULTS_DIR As String = "Defaults"            'Default vsl files directory

    '*** Tool file constants
    Public Const TOOL_INFO_FILE As String = "VIP102Info.txt"
    ''' <summary>
    ''' Paired with TOOL_INFO_FILE and TOOL_INFO_CHANGE; the three names differ only by suffix.
    ''' </summary>
    Public Const TOOL_INFO_BACK As String = "VIP102Info_Backup.txt"
    Public Const TOOL_INFO_CHANGE As String = "VIP102Info_Change.txt"
    Public Const SYSLOG_VIEWER_FILE As String = "SyslogViewer.exe"
    Public Const TOOL_LOG_FILE As String = "VIP102Tool.log"
    Public Const EXPORT_LOG_FILE As String = "JobExport.log"
    ''' <summary>
    ''' Contains a {0} placeholder, so it has to go through String.Format before it is usable as a
    ''' file name.
    ''' </summary>
    Public Const TOOL_CONVERT_LOG_FILE As String = "VIP102BTool_DB_Convert_{0}.log"
    ''' <summary>
    ''' Only a name; nothing in this class reads or writes this file.
    ''' </summary>
    Public Const UPLOAD_SETTINGS_FILE As String = "JobSettings.dat"
    Public Const TZ_LIST_FILE As String = "TZ_List.ini"


    '// Creates the directory for database conversion logs
    Public Shared Function CreateConvertLogsDir(ByVal BasePath As String) As String
        Dim TempPath As String      'Temporary path
        ' Starting at "" means an empty or whitespace BasePath, a False from EnsurePathExists, or
        ' an exception all return "".
        Dim DirPath As String = ""

        Try

            '*** Ensure we have a root path
            If Not String.IsNullOrWhiteSpace(BasePath) Then
                '*** We have a root path - build temp path and create the directory
                TempPath = IO.Path.Combine(BasePath, DataFiles.CONVERT_LOGS_DIR)
                ' A True result is taken to mean the folder now exists, whether it was already
                ' there or was just created; only then is the path handed back.
                If FileControl.EnsurePathExists(TempPath) Then
                    '*** We have the directory (it already existed or was created)
                    DirPath = TempPath
                End If
            End If
        Catch ex As Exception
            ' The exception is logged and dropped; the caller sees only the "" still held in
            ' DirPath.
            Trace.WriteLine(ex.ToString)
        End Try

        ' The returned path has no trailing backslash, unlike the paths from CreateDeviceDataDir
        ' and CreateIPDataDir.
        Return DirPath
    End Function

    '// Creates the directory for a device and returns the storage root
    Public Shared Function CreateDeviceDataDir(ByVal BasePath As String, ByVal MacNum As String) As String
        '*** Note that MacNum can also be an IP address
        '*** Folder name should be an IP address

        Dim DirPath As String

        Try

            '*** Get the target device directory path
            DirPath = GetDeviceDataDir(BasePath, MacNum)

            '*** Create and/or return the directory
            If FileControl.EnsurePathExists(DirPath) Then
                ' The path comes from GetDeviceDataDir and so keeps its trailing backslash;
                ' callers can append a file name directly.
                Return DirPath
            Else
                '*** Something went wrong
                Return ""
            End If

        Catch ex As Exception
            ' An exception from GetDeviceDataDir or EnsurePathExists ends up here, and the caller
            ' gets "".
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function


    '// Same as above but uses IP address for the directory
    Public Shared Function CreateIPDataDir(ByVal BasePath As String, ByVal IPAddr As String) As String
        '*** Folder name should be an IP address

        Dim IPAddress As System.Net.IPAddress = Nothing
        ' Built up octet by octet into the dotted folder name.
        Dim TempDirName As String
        Dim i As Integer
        ' Pieces of the caller's original string, not of the parsed address, so the folder name
        ' keeps the text as typed before padding.
        Dim OctetNums() As String
        Dim DirPath As String

        Try
            ' Reset first so every rejected input (a parse failure, the wrong octet count, or the
            ' wrong length) falls through to return "".
            DirPath = ""
            ' TryParse also accepts strings that are not four dotted parts, such as IPv6 text, so
            ' the octet count is checked separately below.
            If System.Net.IPAddress.TryParse(IPAddr, IPAddress) Then
                '*** We have an IP address
                OctetNums = Split(IPAddr, ".")
                '*** Make sure we have four octets
                If OctetNums.Length = 4 Then
                    '*** We have four octets - now get the leading zero version
                    TempDirName = ""
                    ' Runs for exactly four pieces and puts a dot after each of the first three.
                    ' The length test that follows passes only when every padded piece is three
                    ' characters long, because 4 × 3 + 3 dots = 15.
                    For i = 0 To 3
                        '*** Bulid the dir name
                        TempDirName &= LeadingZeros(OctetNums(i), 3)
                        '*** Separate the octets
                        If i < 3 Then TempDirName &= "."
                    Next i
                    '*** Make sure the name length is correct
                    If TempDirName.Length = 15 Then
                        '*** We have a properly formated dir name
                        DirPath = IO.Path.Combine(BasePath, DataFiles.DATA_DIR, TempDirName) & "\"
                        '*** Now create the directory
                        If Not IO.Directory.Exists(DirPath) Then
                            '*** Directory is missing!! - create it
                            IO.Directory.CreateDirectory(DirPath)
                            ' Checks again after CreateDirectory. If the folder still does not
                            ' exist, "" is returned, the same result as for a rejected address.
                            If Not IO.Directory.Exists(DirPath) Then
                                '*** Directory was not built!
                                DirPath = ""
                            End If
                        End If
                    End If
                End If
            End If

            '*** Pass back the directory path
            Return DirPath

        Catch ex As Exception
            ' Logged and swallowed. A failure while creating the folder therefore gives "", just
            ' as invalid input does.
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try

    End Function


    '// Just returns the path as a string
    Public Shared Function GetDeviceDataDir(ByVal BasePath As String, ByVal MacNum As String) As String
        '*** Note that MacNum can also be an IP address
        '*** Folder name should be an IP address

        Try

            '*** Just return the directory name
            Return IO.Path.Combine(BasePath, DataFiles.DATA_DIR, MacNum) & "\"

        Catch ex As Exception
            ' Path.Combine throws on a Nothing argument, which ends up here and returns "". There
            ' is no existence check, so the path that is returned may not exist yet.
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try

    End Function


    '// Returns the VSL file defaults path for a specific device type
    Public Shared Function GetDefaultsDir(ByVal BasePath As String, ByVal DevType As DeviceEnums.DeviceTypes) As String
        ' Relative subfolder under DEFAULTS_DIR; it is set by every branch of the Select below.
        Dim TempPath As String = ""
        ' Set only from FixPath's return value. An exception before or inside that call leaves it
        ' at "", and that "" is what the Catch returns.
        Dim Result As String = ""

        Try

            ' Groups device types into five defaults subfolders. Case Else sends any type not
            ' listed to VIPDevices, the same folder used by DevPage and DevPageAmped, so a new
            ' device type silently shares that folder.
            Select Case DevType
                Case DeviceEnums.DeviceTypes.DevSerialGW, DeviceEnums.DeviceTypes.DevNortelStn, DeviceEnums.DeviceTypes.DevNortelTrunk, DeviceEnums.DeviceTypes.DevAppServerPro, DeviceEnums.DeviceTypes.DevCisco, DeviceEnums.DeviceTypes.DevSiteManager, DeviceEnums.DeviceTypes.DevFeatureServer, DeviceEnums.DeviceTypes.DevAppServer, DeviceEnums.DeviceTypes.DevSipCtl, DeviceEnums.DeviceTypes.DevTrunk, DeviceEnums.DeviceTypes.DevPagingServer
                    ' Produces a relative path such as "Defaults\AppServer", which is then joined
                    ' under BasePath.
                    TempPath = String.Format("{0}\AppServer", DataFiles.DEFAULTS_DIR)

                Case DeviceEnums.DeviceTypes.DevVCSAdmin, DeviceEnums.DeviceTypes.DevVCSHybrid, DeviceEnums.DeviceTypes.DevEmergTower, DeviceEnums.DeviceTypes.DevVCSExpand
                    TempPath = String.Format("{0}\VCS", DataFiles.DEFAULTS_DIR)

                Case DeviceEnums.DeviceTypes.DevIOUnit
                    TempPath = String.Format("{0}\IOUnit", DataFiles.DEFAULTS_DIR)

                Case DeviceEnums.DeviceTypes.DevPage, DeviceEnums.DeviceTypes.DevPageAmped
                    TempPath = String.Format("{0}\VIPDevices", DataFiles.DEFAULTS_DIR)

                Case DeviceEnums.DeviceTypes.DevClockCtrl
                    TempPath = String.Format("{0}\MasterClock", DataFiles.DEFAULTS_DIR)

                Case Else
                    TempPath = String.Format("{0}\VIPDevices", DataFiles.DEFAULTS_DIR)
            End Select

            ' Path.Combine joins BasePath with the relative folder, and FixPath's output becomes
            ' the result.
            Result = FileControl.FixPath(IO.Path.Combine(BasePath, TempPath))
            Return Result
        Catch ex As Exception
            ' The exception is logged, and the Result value is returned.
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    '// Returns the name of the file or the path for the file
    Public Shared Function GetFileName(ByVal FileNum As DeviceEnums.VoipFiles) As String
        ' A single lookup from file enum to device file name. The Try matters only for logging,
        ' because the Select itself only assigns string literals.
        Try

            '*** Build the VSL file name
            Dim FileName As String = ""
            ' Some names hold a {0} index placeholder (chan, input, relay, sip, serial,
            ' registration), and callers must fill it with String.Format. Others, such as subnet,
            ' router and cpuinfo, have no extension.
            Select Case FileNum
                Case DeviceEnums.VoipFiles.Unknown
                    FileName = ""
                Case DeviceEnums.VoipFiles.Factory
                    FileName = "factory.ini"
                Case DeviceEnums.VoipFiles.ToolData
                    FileName = "tooldata.ini"
                Case DeviceEnums.VoipFiles.Channel
                    ' Indexed per channel: String.Format(name, 3) gives "chan3.ini".
                    FileName = "chan{0}.ini"
                Case DeviceEnums.VoipFiles.Input
                    FileName = "input{0}.ini"
                Case DeviceEnums.VoipFiles.Relay
                    FileName = "relay{0}.ini"
                Case DeviceEnums.VoipFiles.Groups
                    FileName = "groups.ini"
                Case DeviceEnums.VoipFiles.Cache
                    FileName = "cache.ini"
                Case DeviceEnums.VoipFiles.Network
                    FileName = "network.ini"
                Case DeviceEnums.VoipFiles.System
                    FileName = "system.ini"
                Case DeviceEnums.VoipFiles.CIDRinging
                    FileName = "ringing.ini"
                Case DeviceEnums.VoipFiles.CodeTrans
                    FileName = "translate.ini"
                Case DeviceEnums.VoipFiles.Comments
                    FileName = "comments.ini"
                Case DeviceEnums.VoipFiles.Dev848
                    FileName = "vip848.ini"
                Case DeviceEnums.VoipFiles.Sys848
                    FileName = "vip848_sys.ini"
                Case DeviceEnums.VoipFiles.Group848
                    FileName = "vip848_groups.ini"
                Case DeviceEnums.VoipFiles.SIP
                    FileName = "sip{0}.ini"
                Case DeviceEnums.VoipFiles.GroupDTMF
                    FileName = "groupdtmf.ini"
                Case DeviceEnums.VoipFiles.GroupNames
                    FileName = "groupnames.ini"
                Case DeviceEnums.VoipFiles.Password
                    FileName = "password.ini"
                Case DeviceEnums.VoipFiles.CodeList
                    FileName = "codelist.ini"
                Case DeviceEnums.VoipFiles.SchedInfo
                    FileName = "schedinfo.ini"
                Case DeviceEnums.VoipFiles.TimeZones
                    FileName = "timezones.ini"
                Case DeviceEnums.VoipFiles.GroupMems
                    FileName = "groupmems.ini"
                Case DeviceEnums.VoipFiles.BoxList
                    FileName = "boxlist.ini"
                Case DeviceEnums.VoipFiles.Nortel
                    FileName = "nortel.ini"
                Case DeviceEnums.VoipFiles.NortelMaps
                    FileName = "nortelmaps.ini"
                Case DeviceEnums.VoipFiles.SIPTrunk
                    FileName = "siptrunk.ini"
                Case DeviceEnums.VoipFiles.SIPList
                    FileName = "sipaddresslist.ini"
                Case DeviceEnums.VoipFiles.Users
                    FileName = "users.ini"
                Case DeviceEnums.VoipFiles.SecureGroups
                    FileName = "securegroups.ini"
                Case DeviceEnums.VoipFiles.Failover
                    FileName = "failover.ini"
                Case DeviceEnums.VoipFiles.ScopeDefs
                    FileName = "scopedefs.ini"
                Case DeviceEnums.VoipFiles.GroupScope
                    FileName = "groupscope.ini"
                Case DeviceEnums.VoipFiles.RouterInputs
                    FileName = "inputlist.ini"
                Case DeviceEnums.VoipFiles.RouterOutputs
                    FileName = "outputlist.ini"
                Case DeviceEnums.VoipFiles.LSS_VEM
                    FileName = "vem.ini"
                Case DeviceEnums.VoipFiles.LSS_RGM
                    FileName = "rgm.ini"
                Case DeviceEnums.VoipFiles.LSS_Accessory
                    FileName = "accessory.ini"
                Case DeviceEnums.VoipFiles.LSS_Inputs
                    FileName = "lssinputs.ini"
                Case DeviceEnums.VoipFiles.LSS_Relays
                    FileName = "lssrelays.ini"
                Case DeviceEnums.VoipFiles.LSS_AudioInputs
                    FileName = "lssaudioinputs.ini"
                Case DeviceEnums.VoipFiles.LSS_AudioOutputs
                    FileName = "lssaudiooutputs.ini"
                Case DeviceEnums.VoipFiles.LSS_Nacs
                    FileName = "nacs.ini"
                Case DeviceEnums.VoipFiles.LSS_ZoneAnnunciators
                    FileName = "zoneannunciators.ini"
                Case DeviceEnums.VoipFiles.SpiCards
                    FileName = "spicards.ini"
                Case DeviceEnums.VoipFiles.SpiActive
                    ' The only entry with a .tmp extension; all the other entries here are .ini,
                    ' .txt, .ver, .conf, .csr or have no extension.
                    FileName = "spiactive.tmp"
                Case DeviceEnums.VoipFiles.SpiChannels
                    FileName = "spichannels.ini"
                Case DeviceEnums.VoipFiles.SpiInputs
                    FileName = "spiinputs.ini"
                Case DeviceEnums.VoipFiles.HybridProps
                    FileName = "vcsh.ini"
                Case DeviceEnums.VoipFiles.HybridInputs
                    FileName = "cpuinputs.ini"
                Case DeviceEnums.VoipFiles.HybridRelays
                    FileName = "cpurelays.ini"
                Case DeviceEnums.VoipFiles.AdminProps
                    FileName = "vip806.ini"
                Case DeviceEnums.VoipFiles.Flashers
                    FileName = "flashers.ini"
                Case DeviceEnums.VoipFiles.LedCtrl
                    FileName = "leds.ini"
                Case DeviceEnums.VoipFiles.VirtRelays
                    FileName = "virtrelays.ini"
                Case DeviceEnums.VoipFiles.VideoDef
                    FileName = "videoDef.ini"
                Case DeviceEnums.VoipFiles.VideoCfg
                    FileName = "videoCfg.ini"
                Case DeviceEnums.VoipFiles.SerialProps
                    FileName = "serial{0}.ini"
                Case DeviceEnums.VoipFiles.Strobe
                    FileName = "strobe.ini"
                Case DeviceEnums.VoipFiles.Polycom
                    FileName = "polycom.ini"
                Case DeviceEnums.VoipFiles.Clock
                    FileName = "clock.ini"
                Case DeviceEnums.VoipFiles.VipRunStp
                    FileName = "viprunstp.ver"
                Case DeviceEnums.VoipFiles.SubnetMask
                    ' This and the next few names have no extension, so callers must not assume
                    ' ".ini" when matching files.
                    FileName = "subnet"
                Case DeviceEnums.VoipFiles.Gateway
                    FileName = "router"
                Case DeviceEnums.VoipFiles.DNS1
                    FileName = "dns1"
                Case DeviceEnums.VoipFiles.DNS2
                    FileName = "dns2"
                Case DeviceEnums.VoipFiles.VersionInfo
                    FileName = "versioninfo"
                Case DeviceEnums.VoipFiles.Cistera
                    FileName = "cistera.ini"
                Case DeviceEnums.VoipFiles.EngrInfo
                    FileName = "engrinfo.txt"
                Case DeviceEnums.VoipFiles.BeaconString
                    FileName = "beaconstring.ini"
                Case DeviceEnums.VoipFiles.EngineerDebug
                    FileName = "engineerdebug.ini"
                Case DeviceEnums.VoipFiles.ScanData
                    FileName = "scandata.ini"
                Case DeviceEnums.VoipFiles.RecoveryData
                    FileName = "recoverydata.ini"
                Case DeviceEnums.VoipFiles.AuxInputs
                    FileName = "auxinputs.ini"
                Case DeviceEnums.VoipFiles.InformaCast
                    FileName = "informacast.ini"
                Case DeviceEnums.VoipFiles.ICServerCfg
                    FileName = "serverCfg.ini"
                Case DeviceEnums.VoipFiles.Features
                    FileName = "features.ini"
                Case DeviceEnums.VoipFiles.Synapps
                    FileName = "synapps.ini"
                Case DeviceEnums.VoipFiles.Sign
                    FileName = "sign.ini"
                Case DeviceEnums.VoipFiles.SystemAccess
                    FileName = "sac.ini"
                Case DeviceEnums.VoipFiles.RCAProps
                    FileName = "cpu6_rca_remote.ini"
                ' ComboInputs maps to inputs.ini, a different file from the indexed input{0}.ini
                ' used by Input.
                Case DeviceEnums.VoipFiles.ComboInputs
                    FileName = "inputs.ini"
                Case DeviceEnums.VoipFiles.Snmp
                    FileName = "snmp.ini"
                Case DeviceEnums.VoipFiles.ThreatLevels
                    FileName = "tli.ini"
                Case DeviceEnums.VoipFiles.SIPRegStatus
                    FileName = "registration{0}.txt"    '*** Indexed off Output index value
                Case DeviceEnums.VoipFiles.Countdown
                    FileName = "countdown.ini"
                Case DeviceEnums.VoipFiles.Mqtt
                    FileName = "mqtt.ini"
                Case DeviceEnums.VoipFiles.HWSettings
                    FileName = "hwsettings"
                Case DeviceEnums.VoipFiles.UPIProps
                    FileName = "9970.ini"
                Case DeviceEnums.VoipFiles.WebInterface
                    FileName = "web.ini"
                Case DeviceEnums.VoipFiles.ClockGW
                    FileName = "vccg.ini"
                Case DeviceEnums.VoipFiles.DevSuper
                    FileName = "devsuper.ini"
                Case DeviceEnums.VoipFiles.CaCert
                    FileName = "cacert.ini"
                Case DeviceEnums.VoipFiles.DevCert
                    FileName = "devicecert.ini"
                Case DeviceEnums.VoipFiles.CpuInfo
                    FileName = "cpuinfo"
                Case DeviceEnums.VoipFiles.ValnetInfo
                    FileName = "valnetinfo.ini"
                Case DeviceEnums.VoipFiles.VmInfo
                    FileName = "vminfo.ini"
                Case DeviceEnums.VoipFiles.SIPGroupDTMF
                    FileName = "sipgroupdtmf.ini"
                Case DeviceEnums.VoipFiles.EncryptInfo
                    FileName = "encinfo.txt"
                Case DeviceEnums.VoipFiles.UsedCodes
                    FileName = "usedcodes.ini"
                Case DeviceEnums.VoipFiles.RelaySchedule
                    FileName = "relaySchedule.ini"
                Case DeviceEnums.VoipFiles.LockdownList
                    FileName = "lockdown.ini"
                Case DeviceEnums.VoipFiles.Inetd
                    FileName = "inetd.conf"
                Case DeviceEnums.VoipFiles.CSR_Gen
                    FileName = "csr_gen.ini"
                Case DeviceEnums.VoipFiles.DeviceCSR
                    FileName = "devicecert.csr"
                Case DeviceEnums.VoipFiles.VPH
                    FileName = "vph.ini"
                Case DeviceEnums.VoipFiles.SIPIntercom
                    FileName = "sipintercom.ini"
                Case DeviceEnums.VoipFiles.SshVersion
                    FileName = "ssh_version"
                Case DeviceEnums.VoipFiles.ExtSuperList
                    FileName = "extsuperlist.ini"
                ' Unknown and unrecognized values both give "", so callers cannot tell them apart;
                ' "" means there is no file to use.
                Case Else
                    '*** Not a recognized file - return nothing
                    FileName = ""
            End Select

            '*** Pass back the file name
            Return FileName

        Catch ex As Exception
            ' Logged, and "" is returned, which is the same value as Unknown and unrecognized
            ' enums.
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try

    End Function


    '** Returns proper upload file settings given the destination file type
    Public Shared Function GetFileUploadSettings(ByVal StorageDir As String, ByVal FileType As DeviceEnums.UploadFileTypes, ByVal HasULawFiles As Boolean) As UploadFileSettings
        ' Unlike most functions here, this one has no Try block, so any exception reaches the
        ' caller.
        Dim Settings As New UploadFileSettings
        Select Case FileType
            Case DeviceEnums.UploadFileTypes.IncompleteMsg
                ' HasULawFiles chooses the extension: True gives "911.ulaw" and False gives
                ' "911.raw". StorageDir is passed through unchanged.
                Settings.DestName = If(HasULawFiles, "911.ulaw", "911.raw")
                Settings.StorageDir = StorageDir
                ' KeepUpload and ResetRequired are set in opposite ways for the two known types:
                ' IncompleteMsg is kept with no reset, and CustomPageAlert is not kept but
                ' requires a reset.
                Settings.KeepUpload = True
                Settings.ResetRequired = False
            Case DeviceEnums.UploadFileTypes.CustomPageAlert
                Settings.DestName = "pagealert.wav"
                Settings.StorageDir = StorageDir
                Settings.KeepUpload = False
                Settings.ResetRequired = True
            ' Any other upload type gets an empty DestName and StorageDir, so callers can spot it
            ' by testing DestName for "".
            Case Else
                Settings.DestName = ""
                Settings.StorageDir = ""
                Settings.KeepUpload = False
                Settings.ResetRequired = False
        End Select
        Return Settings
    End Function

    '** Simple function to return the proper TOC file entry given the file type description
    Public Shared Function GetManagedFilesTOC(ByVal FileType As DeviceEnums.ManagedFileTypes) As DeviceEnums.VoipFiles
        ' Only the two certificate types have a TOC entry. Everything else maps to Unknown, for
        ' which GetFileName returns "".
        Select Case FileType
            ' This result is meant to be passed to GetFileName: CACert gives "cacert.ini" and
            ' DevCert gives "devicecert.ini".
            Case DeviceEnums.ManagedFileTypes.CACert : Return DeviceEnums.VoipFiles.CaCert
            Case DeviceEnums.ManagedFileTypes.DevCert : Return DeviceEnums.VoipFiles.DevCert
            Case Else
                Return DeviceEnums.VoipFiles.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Returns True when there is nothing to do: DataPath is Nothing, DataPath is empty, or the
    ''' folder does not exist. It returns False only when RemoveFile reports failure or an exception
    ''' is thrown. Only the Users file is removed.
    ''' </summary>
    Public Shared Function RemoveSecureFiles(ByVal DataPath As String) As Boolean
        Try
            Dim Result As Boolean = True
            ' Unlike the other path checks in this class, a whitespace-only DataPath passes this
            ' test and then goes on to the Directory.Exists check.
            If DataPath IsNot Nothing AndAlso DataPath.Length > 0 Then
                If IO.Directory.Exists(DataPath) Then
                    ' The file name comes from GetFileName, so it follows any change to the Users
                    ' mapping, which is currently "users.ini".
                    If Not FileControl.RemoveFile(IO.Path.Combine(DataPath, DataFiles.GetFileName(DeviceEnums.VoipFiles.Users))) Then
                        Result = False
                    End If
                End If
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An exception gives False, the same as a failed RemoveFile, so callers cannot tell
            ' the two cases apart.
            Return False
        End Try
    End Function
End Class
