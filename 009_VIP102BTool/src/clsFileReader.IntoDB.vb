' Reads a device's configuration files into the database. It starts from the stored box record
' and, when requested, refreshes factory info and features from the files. It then runs a fixed
' chain of ReadBase steps that all share one clsReadVals object carrying the MAC, file path,
' flags, device counts and feature set. Each step clears ReadVals.NeedsUpdate, may set it, and
' writes its results to the DB when ChangeDB is set. The caller merges that flag into its own
' ByRef NeedsUpdate. A step runs only while every earlier step has succeeded, so the order
' matters: the box record, factory counts and features are set into ReadVals before the steps that
' read them. Some steps also pass their output to a later step, such as ComRec into the network
' step and GroupList into the flashers step.
Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common.BaseCommon

Partial Friend Class clsFileReader

#Region "Reading data into DB"

    ''' <summary>
    ''' Returns True only when every step that ran succeeded. NeedsUpdate ends True if defaults are
    ''' applied on a full read of a non-sample device, if any step leaves ReadVals.NeedsUpdate set
    ''' and its result is merged, or if relay supervision migration creates a new record. Most local
    ''' record variables are only filled for the step's own use; GroupList and ComRec are also
    ''' handed to later steps.
    ''' </summary>
    Public Function ReadAllFilesIntoDB(MacNum As String, FilePath As String, MissingOnly As Boolean, ReadFactory As Boolean, SynchData As Boolean, _
                                       UseDefaults As Boolean, SavedItems As DEFAULT_ITEMS_SAVED, ByRef NeedsUpdate As Boolean) As Boolean

        Dim Success As Boolean
        Dim TimeRev As String = ""
        Dim SampleDevice As Boolean
        Dim ReadVals As clsReadVals
        Dim CommSatus As CommStates
        Dim DevType As Integer
        Dim VersObj As Version
        Dim WasNew As Boolean
        ' Stays Nothing if the box record cannot be read. Otherwise it holds either the file-read
        ' features or the features already in the DB, and it is used again in the final relay
        ' supervision check.
        Dim Features As FeatureSet = Nothing
        Dim BoxRec As dbBox = Nothing
        Dim NetRec As dbNetwork = Nothing
        Dim CpuRec As dbFileStore = Nothing
        Dim SacRec As dbFileStore = Nothing
        Dim VersInfoRec As dbVersionInfo = Nothing
        Dim FailRec As dbFailover = Nothing
        Dim HWRec As dbHWSettings = Nothing
        Dim VlanRec As dbVLAN = Nothing
        Dim WiFiRec As dbWiFi = Nothing
        Dim ComRec As dbEncryptComms = Nothing
        Dim FacRec As dbFactory = Nothing
        Dim ToolRec As dbToolData = Nothing
        ' Shared by both serial card reads. ReadBaseSerialCards resets it to Nothing on each call,
        ' so afterwards it holds only the second read's list.
        Dim SerialCardList As List(Of Integer) = Nothing
        ' Filled by ReadBaseGroups and then passed into ReadBaseFlashers. The groups step must
        ' therefore run first.
        Dim GroupList As List(Of String) = Nothing
        Dim VmList As List(Of dbVMInfo) = Nothing
        Dim CertList As List(Of dbManagedFile) = Nothing
        Dim DaemonList As HashSet(Of String) = Nothing

        Try
            ' Every block below is guarded by Success, so the first failing step skips all later
            ' ones. DB writes already made by earlier steps are not rolled back by this method.
            Success = True
            NeedsUpdate = False
            ' Each batch of assignments to ReadVals is bracketed by Locked = False and Locked =
            ' True, both here and in the blocks below. Keep that pattern when adding fields.
            ReadVals = New clsReadVals()
            ReadVals.Locked = False
            ' ChangeDB is set True here and nothing in this method clears it, so the steps that
            ' check it write their results to the DB.
            ReadVals.ChangeDB = True
            ReadVals.MissingOnly = MissingOnly
            ReadVals.SynchData = SynchData
            ReadVals.UseDefaults = UseDefaults
            ReadVals.SavedItems = SavedItems
            ReadVals.MacNum = MacNum
            ReadVals.FilePath = FilePath
            ReadVals.Locked = True

            ' Evaluated once and reused by the feature, comm state and needs-update decisions
            ' below.
            SampleDevice = DeviceInfo.IsSampleDevice(MacNum)
            ' VB gives And and AndAlso the same precedence and evaluates them left to right, so
            ' this means UseDefaults, not MissingOnly, and not a sample device. For example,
            ' UseDefaults True, MissingOnly False and a real MAC set NeedsUpdate before any step
            ' runs.
            If UseDefaults And Not MissingOnly AndAlso Not SampleDevice Then NeedsUpdate = True

            'get DB values needed to proceed
            If Success Then
                ' Without a box record there is no device type, version or counts to work from.
                ' Success turns False and every later block is skipped.
                If Not dbAccess.Boxes_GetItem(BoxRec, MacNum) Then
                    Success = False
                Else
                    ' The box record supplies the baseline counts and platform tag. On a full
                    ' factory read, the block at 86 overwrites the counts with factory values.
                    ReadVals.Locked = False
                    ReadVals.PlatformTag = BoxRec.PlatformTag
                    ReadVals.DevType = BoxRec.DevType
                    ReadVals.IPAddr = BoxRec.IPAddr
                    ReadVals.VersObj = BoxRec.GetVersion()
                    ReadVals.Channels = BoxRec.Channels
                    ReadVals.Inputs = BoxRec.Inputs
                    ReadVals.Relays = BoxRec.Relays
                    ReadVals.VirtRelays = BoxRec.VirtRelays
                    ReadVals.AuxInputs = BoxRec.AuxInputs
                    ReadVals.SerialPorts = BoxRec.SerialPorts
                    ReadVals.Flashers = BoxRec.Flashers
                    ReadVals.InputChannels = BoxRec.InputChannels
                    ReadVals.InputConfig = BoxRec.InputConfig
                    ' The defaults location depends on the device type from the box record.
                    ReadVals.DefaultsPath = GetDefaultsPath(BoxRec.DevType)
                    ReadVals.Locked = True
                End If
            End If
            ' Captured for the relay supervision check at the end. The factory block below changes
            ' counts and the platform tag but not DevType or VersObj.
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj

            'update factory records if necessary
            If Success AndAlso ReadFactory And Not MissingOnly Then
                If Not ReadBaseFactoryInfo(ReadVals, FacRec) Then
                    Success = False
                ElseIf (StrComp(MacNum, FacRec.MacNum, CompareMethod.Text) <> 0) Then
                    Success = False
                ElseIf Not dbAccess.Boxes_SetFactoryInfo(FacRec) Then
                    Success = False
                Else
                    ' From here on, all steps see the factory counts. When ReadBaseFactoryInfo has
                    ' cleared them for devices that ignore property values, they are Nothing and
                    ' InputConfig is 255.
                    ReadVals.Locked = False
                    ReadVals.Channels = FacRec.Channels
                    ReadVals.Inputs = FacRec.Inputs
                    ReadVals.Relays = FacRec.Relays
                    ReadVals.VirtRelays = FacRec.VirtRelays
                    ReadVals.AuxInputs = FacRec.AuxInputs
                    ReadVals.SerialPorts = FacRec.SerialPorts
                    ReadVals.Flashers = FacRec.Flashers
                    ReadVals.InputChannels = FacRec.InputChannels
                    ReadVals.InputConfig = FacRec.InputConfig
                    ' A blank factory platform tag keeps the tag from the box record rather than
                    ' clearing it.
                    If Not String.IsNullOrWhiteSpace(FacRec.PlatformTag) Then ReadVals.PlatformTag = FacRec.PlatformTag
                    ReadVals.Locked = True
                    ' ReadBaseFactoryInfo clears ReadVals.NeedsUpdate first, so this picks up only
                    ' what the factory read itself flagged.
                    If ReadVals.NeedsUpdate Then NeedsUpdate = True
                End If
            End If

            'get features...base on known settings or factory features file
            If Success Then
                ' A full read of a real device parses the features file through ReadBaseFeatures,
                ' which also saves it. Sample devices and missing-only reads instead take the
                ' feature set already stored for the MAC.
                If ReadFactory And Not MissingOnly And Not SampleDevice Then
                    'get all
                    If Not ReadBaseFeatures(ReadVals, Features) Then
                        Success = False
                    End If
                Else
                    'get whatever DB has already
                    If Not dbAccess.Features_GetDeviceSet(Features, MacNum, Nothing, False) Then
                        Success = False
                    End If
                End If
                ' The feature set must be in ReadVals before the later steps. ReadBaseToolData,
                ' for example, tests security against it.
                If Success Then
                    ReadVals.Locked = False
                    ReadVals.FeatSet = Features
                    ReadVals.Locked = True
                End If
            End If

            'update comm state
            If Success AndAlso ReadFactory And Not MissingOnly And Not SampleDevice _
               AndAlso ReadVals.ChangeDB Then
                If Not ReadInetDaemons(FilePath, DaemonList) Then
                    Success = False
                Else
                    CommSatus = DEVINFO.GetCommState(ReadVals.DevType, ReadVals.PlatformTag, ScanStates.StateLoaded, DaemonList)
                    If Not dbAccess.Boxes_SetCommState(MacNum, CommSatus) Then Success = False
                End If
            End If

            ' The encryption record is read before the network step because ComRec is passed into
            ' ReadBaseNetwork at 222.
            If Success Then
                If Not ReadBaseEncryptInfo(ReadVals, ComRec) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' TimeRev is written to the DB inside the step and is not used again in this
                ' method.
                If Not ReadBaseTimeRev(ReadVals, TimeRev) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' This is the one step whose NeedsUpdate flag is not merged into the caller's
                ' NeedsUpdate. Any flag it leaves is ignored here.
                If Not ReadBaseVersionInfo(ReadVals, VersInfoRec) Then Success = False
            End If
            If Success Then
                ' Needs the feature set stored at 125, since it compares a stored secure stamp
                ' against the device's security support.
                If Not ReadBaseToolData(ReadVals, ToolRec) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseFailover(ReadVals, FailRec) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseVMInfo(ReadVals, VmList) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' First serial card pass: ForDetected False with the file required. The card types
                ' are stored under that flag.
                If Not ReadBaseSerialCards(ReadVals, SerialCardList, False, True) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' Second pass: ForDetected True without requiring the file. It is stored
                ' separately from the first pass because SerialCards_SetTypes receives the flag.
                If Not ReadBaseSerialCards(ReadVals, SerialCardList, True, False) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            ' Skipped when SynchData is set, so a synch read leaves the stored dial code length
            ' unchanged.
            If Success AndAlso Not SynchData Then
                If Not ReadBaseDialCodeLength(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' From here to the static cache step, each step follows the same pattern: it runs
                ' only while Success holds, a failure ends the chain, and a set
                ' ReadVals.NeedsUpdate is merged into the caller's NeedsUpdate.
                If Not ReadBaseBoxNames(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseBoxProperties(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseVolumeOffsets(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' Receives the encryption record read at 142, along with the network, VLAN and
                ' WiFi records it fills.
                If Not ReadBaseNetwork(ReadVals, NetRec, VlanRec, WiFiRec, ComRec) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseInformaCast(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseICData(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSynApps(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseAdminProps(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseClockGW(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseHybridProps(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseRCAProps(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSerialChannels(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSerialInputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseChannels(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseComboInputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseStndInputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseHybridInputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseAuxInputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseVirtRelays(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseLedCtrl(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseScopeDefs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' GroupList filled here is what ReadBaseFlashers receives next. Moving either step
                ' breaks that hand-off.
                If Not ReadBaseGroups(ReadVals, GroupList) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseFlashers(ReadVals, GroupList) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseCIDRinging(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseCodeTrans(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseComments(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseControlGroups(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBase848Inputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBase848Relays(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBase848Syslog(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseAdvNetwork(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseBroadSubnets(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSIPChannels(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseRelays(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseGroupDTMF(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseTimeZones(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseBoxList(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseCodeList(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseLockdownList(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseExtSuperList(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseGroupMemList(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseNortel(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseNortelMaps(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSIPTrunk(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSIPAddressList(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseRouterInputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseRouterOutputs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseVideoDefs(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseVideoConfig(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSerialProps(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseStrobe(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBasePolycom(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseCistera(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseClockInfo(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSignDisplay(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseCountdown(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSNMP(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseThreatLevels(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseMQTT(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' HWRec, CertList, SacRec and CpuRec below are filled by their steps but not used
                ' again in this method.
                If Not ReadBaseHWSettings(ReadVals, HWRec) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseUPIProps(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseWebInterface(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseDevSuper(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseRelaySchedule(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseVoipPhone(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSIPIntercom(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseDevCerts(ReadVals, CertList) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseSacFile(ReadVals, SacRec) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                If Not ReadBaseCpuInfo(ReadVals, CpuRec) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If
            If Success Then
                ' Last step of the chain; after it, only the relay supervision migration remains.
                If Not ReadBaseStaticCache(ReadVals) Then
                    Success = False
                ElseIf ReadVals.NeedsUpdate Then
                    NeedsUpdate = True
                End If
            End If

            ' Migration runs only on a full read with ChangeDB set, without MissingOnly or
            ' UseDefaults, and only when the device type supports both the main and IP-mode
            ' supervision features for the current feature set and version. It uses the DevType
            ' and VersObj captured at 82 and the Features chosen at 112.
            If Success AndAlso ReadVals.ChangeDB And Not ReadVals.MissingOnly And Not ReadVals.UseDefaults _
               AndAlso DEVINFO(DevType).DevSuper_Main.HasFeature(Features, VersObj) _
               AndAlso DEVINFO(DevType).DevSuper_IPMode.HasFeature(Features, VersObj) Then
                ' WasNew True means the migration created a new record. That counts as needing an
                ' update even though every read step succeeded.
                If Not dbAccess.RelaySupervise_Migrate(MacNum, DevType, VersObj, -1, True, WasNew) Then
                    Success = False
                ElseIf WasNew Then
                    NeedsUpdate = True
                End If
            End If

            Return Success
        Catch ex As Exception
            ' Any exception ends the read and is reported only through the trace. NeedsUpdate
            ' keeps whatever value it had reached before the exception.
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a fresh factory record with defaults, then fills it from the files. It returns True
    ''' even when the MAC does not match or the device type is invalid; in that case the record is
    ''' returned without the per-type adjustments, and the caller rejects the MAC mismatch.
    ''' </summary>
    Private Function ReadBaseFactoryInfo(ByRef ReadVals As clsReadVals, ByRef FactoryVals As dbFactory) As Boolean
        Dim Success As Boolean
        Dim MacNum As String
        Dim DevType As Integer

        Try
            Success = True
            ' Cleared so the caller at 106 sees only what this read flags.
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType

            FactoryVals = New dbFactory()
            ' Defaults are set before reading so that fields the files do not supply keep known
            ' values.
            Call InitDefaults(FactoryVals)

            If Not ReadMultiFactoryInfo(ReadVals, FactoryVals) Then
                Success = False
            ElseIf FactoryVals Is Nothing Then
                Success = False
            ElseIf Not String.IsNullOrWhiteSpace(MacNum) AndAlso StrComp(MacNum, FactoryVals.MacNum, CompareMethod.Text) = 0 _
                   AndAlso DEVINFO.IsValidDevice(DevType) Then
                'can sometimes get weird values from older old versions
                If DEVINFO(DevType).IgnoresPropVals Then
                    ' For these device types the counts are cleared to Nothing and InputConfig set
                    ' to 255. The caller then copies these into ReadVals in place of the box
                    ' values.
                    FactoryVals.Channels = Nothing
                    FactoryVals.Inputs = Nothing
                    FactoryVals.Relays = Nothing
                    FactoryVals.VirtRelays = Nothing
                    FactoryVals.AuxInputs = Nothing
                    FactoryVals.InputChannels = Nothing
                    FactoryVals.InputConfig = 255
                End If
                ' Devices with no flash style are forced to 0 flashers, whatever the factory data
                ' held.
                If DEVINFO(DevType).FlashStyle = FlashStyles.None Then
                    'was being set to null by default install, BUT some units were storing original version?? (was 102-34-001)
                    FactoryVals.Flashers = 0
                End If
                If DEVINFO(DevType).HasSerialProps Then
                    ' Devices with serial properties keep at least one port. For example, a
                    ' factory value of 0 becomes 1, while 2 stays 2. All other device types get 0.
                    FactoryVals.SerialPorts = Math.Max(FactoryVals.SerialPorts, 1)
                Else
                    FactoryVals.SerialPorts = 0
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Always replaces FeatSet with a new set for the MAC. For missing-only reads or sample devices
    ''' it returns that empty set with True and touches neither files nor the DB. Otherwise the set
    ''' is filled from the features file (unless the device type ignores it), passed through legacy
    ''' security conversion, and saved.
    ''' </summary>
    Private Function ReadBaseFeatures(ByRef ReadVals As clsReadVals, ByRef FeatSet As FeatureSet) As Boolean
        Dim Success As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim PlatTag As String
        Dim VersObj As Version

        Try
            Success = True
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            PlatTag = ReadVals.PlatformTag
            VersObj = ReadVals.VersObj

            FeatSet = New FeatureSet(MacNum)
            If ReadVals.MissingOnly OrElse DeviceInfo.IsSampleDevice(MacNum) Then Return True

            If Not DEVINFO(DevType).IgnoresFeatFile Then
                If Not ReadFeaturesFile(MacNum, ReadVals.FilePath, FeatSet) Then Success = False
            End If
            ' Conversion runs even when the device ignores the features file, so it then works on
            ' the empty set. Its result replaces FeatSet.
            If Success Then FeatSet = DEVINFO.ConvertLegacySecurity(DevType, FeatSet, VersObj, PlatTag)

            'NOTE: do not delete these yet
            If Success And ReadVals.ChangeDB Then
                ' Both saves are attempted even if the first fails, since the second is not
                ' guarded. Either failure makes the result False.
                If Not dbAccess.Features_SetForDevice(FeatSet, Nothing, Nothing) Then Success = False
                If Not dbAccess.FeatureDefs_SetForDevice(MacNum, FeatSet.ExtraDefs) Then Success = False
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' TimeRev is "" whenever the step is skipped. When the device type cannot have the
    ''' time-by-revision feature, it returns True without writing, so the stored value is left
    ''' unchanged.
    ''' </summary>
    Private Function ReadBaseTimeRev(ByRef ReadVals As clsReadVals, ByRef TimeRev As String) As Boolean
        Dim Success As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim TimeRevNum As Version

        Try
            TimeRev = ""
            Success = True
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType

            If ReadVals.MissingOnly Then Return True
            If Not DEVINFO(DevType).TimePosixByRev.FeaturePossible() Then Return True

            If DeviceInfo.IsSampleDevice(MacNum) Then
                ' Sample devices have no files, so the revision comes from the feature's own
                ' version, keeping major and minor only. A version of 3.2.1 gives "3.2".
                TimeRevNum = DEVINFO(DevType).TimePosixByRev.GetVersion()
                TimeRev = String.Format("{0}.{1}", TimeRevNum.Major, TimeRevNum.Minor)
            Else
                If Not ReadMultiTimeRev(ReadVals, TimeRev) Then Success = False
            End If

            ' Only a successful read reaches the write. Otherwise the stored time revision is left
            ' as it was.
            If Success AndAlso ReadVals.ChangeDB Then
                If Not dbAccess.Boxes_SetTimeRev(MacNum, TimeRev) Then Success = False
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CardList is cleared on entry, so it is Nothing when the step is skipped for missing-only
    ''' reads or device types without serial cards. ForDetected picks which stored card list is
    ''' replaced, and FileRequired is passed through to the read.
    ''' </summary>
    Private Function ReadBaseSerialCards(ByRef ReadVals As clsReadVals, ByRef CardList As List(Of Integer), ForDetected As Boolean, FileRequired As Boolean) As Boolean
        Dim Success As Boolean
        Dim MacNum As String
        Dim DevType As Integer

        Try
            Success = True
            CardList = Nothing
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType

            If ReadVals.MissingOnly Then Return True
            If Not DEVINFO(DevType).HasSerialCards Then Return True

            If Not ReadMultiSerialCards(ReadVals, CardList, ForDetected, FileRequired) Then
                Success = False
            ElseIf ReadVals.ChangeDB AndAlso Not dbAccess.SerialCards_SetTypes(MacNum, CardList, ForDetected) Then
                Success = False
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ToolData is always a new record, even when MissingOnly skips the read. The last-update,
    ''' reset-required and secure-stamp writes are each attempted independently, and any failure
    ''' makes the result False.
    ''' </summary>
    Private Function ReadBaseToolData(ByRef ReadVals As clsReadVals, ByRef ToolData As dbToolData) As Boolean
        Dim Success As Boolean
        Dim MacNum As String = ""
        Dim DevType As Integer
        Dim VersObj As Version
        Dim FeatSet As FeatureSet
        Dim OutVal As Boolean

        Try
            Success = True
            ToolData = New dbToolData()
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum
            DevType = ReadVals.DevType
            VersObj = ReadVals.VersObj
            FeatSet = ReadVals.FeatSet

            If Not ReadVals.MissingOnly Then
                If Not ReadMultiToolData(ReadVals, ToolData) Then
                    Success = False
                ElseIf ReadVals.ChangeDB Then
                    If Not dbAccess.Boxes_SetLastUpdate(MacNum, ToolData.LastUpdateName, ToolData.LastUpdateTime) Then Success = False
                    If Not dbAccess.Boxes_SetResetRequired(ToolData.ResetRequired, MacNum) Then Success = False
                    If Not dbAccess.Boxes_SetSecureMainActiveStamp(MacNum, ToolData.SecureStamp) Then
                        Success = False
                    ElseIf Not String.IsNullOrWhiteSpace(ToolData.SecureStamp) Then
                        ' The flag is set when the device lacks security for its features and
                        ' version. It is also set when the system-wide security setting is read
                        ' successfully and is off. If that setting cannot be read, nothing is
                        ' flagged.
                        If Not DEVINFO(DevType).HasSecurity(FeatSet, VersObj) Then
                            ReadVals.NeedsUpdate = True
                        ElseIf dbAccess.SecureSystem_GetUseSecurity(OutVal) AndAlso Not OutVal Then
                            ReadVals.NeedsUpdate = True
                        End If
                    End If
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' FailRec stays Nothing for missing-only reads and for device types without failover, and the
    ''' DB is then left unchanged.
    ''' </summary>
    Private Function ReadBaseFailover(ByRef ReadVals As clsReadVals, ByRef FailRec As dbFailover) As Boolean
        Dim Success As Boolean
        Dim MacNum As String
        Dim DevType As Integer

        Try
            Success = True
            FailRec = Nothing
            ReadVals.NeedsUpdate = False

            If Not ReadVals.MissingOnly Then
                MacNum = ReadVals.MacNum
                DevType = ReadVals.DevType
                If DEVINFO(DevType).HasFailover Then
                    If Not ReadMultiFailover(ReadVals, FailRec) Then
                        Success = False
                    ElseIf ReadVals.ChangeDB Then
                        ' A read that succeeds but yields no record removes any stored failover
                        ' settings for the MAC. A returned record is added or updated instead.
                        If FailRec Is Nothing Then
                            If Not dbAccess.Failover_Delete(MacNum) Then Success = False
                        ElseIf Not dbAccess.Failover_AddEdit(FailRec) Then
                            Success = False
                        End If
                    End If
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Skipped entirely on missing-only reads. Otherwise the length read from the files is written
    ''' to the box record when ChangeDB is set, and a failed read leaves the stored length
    ''' unchanged.
    ''' </summary>
    Private Function ReadBaseDialCodeLength(ByRef ReadVals As clsReadVals) As Boolean
        Dim Success As Boolean
        Dim CodeLen As Integer
        Dim MacNum As String = ""

        Try
            Success = True
            ReadVals.NeedsUpdate = False
            MacNum = ReadVals.MacNum

            If Not ReadVals.MissingOnly Then
                If Not ReadMultiCodeLength(ReadVals, CodeLen) Then
                    Success = False
                ElseIf ReadVals.ChangeDB AndAlso Not dbAccess.Boxes_SetDialCodeLength(MacNum, CodeLen) Then
                    Success = False
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

#End Region

End Class
