' Loads the per-device sections of a base box (names, properties, volume offsets, encryption,
' network, admin, clock/gateway, hybrid and RCA settings) into the database. Every method follows
' the same path: it copies the MAC number, device type, version and feature set out of the shared
' clsReadVals, asks DEVINFO for that device type whether the section applies, and decides from
' MissingOnly and existing database rows whether to read at all. A ReadMulti* call then fills
' records, and only when ChangeDB is True are they written through dbAccess. SynchData lets
' several sections overlay values taken from the active configuration. Each method returns False
' on any failed read or write, or on an exception, which is traced rather than rethrown.
#Region "Imports"
Imports System.IO
Imports VoipDataAccess.DataItems
Imports VIP102BTool.DataFiles
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

#End Region

Partial Friend Class clsFileReader

#Region "Base Box Info"

#Region "Names"
    ''' <summary>
    ''' Reads the box, host and domain names and stores them, but only in a full read, never in
    ''' missing-only mode. Host and domain are shaped by device features before saving, and
    ''' NeedsUpdate reports a shortened box name back to the caller.
    ''' </summary>
    Private Function ReadBaseBoxNames(ByRef ReadVals As clsReadVals) As Boolean

        ' function reads the data for box names

        Dim sBoxName As String = ""
        Dim sHostName As String = ""
        Dim sDomName As String = ""
        Dim sHostYN As String = ""
        Dim iMacNum As String
        Dim iDevType As Integer
        Dim cDevVers As Version
        Dim bOK As Boolean
        Dim iBoxLen As Integer

        Try

            ' When MissingOnly is True the whole block below is skipped, so the method returns
            ' True with NeedsUpdate still False and leaves stored names untouched.
            bOK = True
            ReadVals.NeedsUpdate = False

            iMacNum = ReadVals.MacNum
            iDevType = ReadVals.DevType
            cDevVers = ReadVals.VersObj

            ' do we need to do anything
            If ReadVals.MissingOnly = False Then

                ' read the values
                If ReadMultiBoxNames(ReadVals, sBoxName, sHostName, sDomName) = False Then
                    ' A failed read leaves all three names empty and skips every database write.
                    bOK = False

                Else


                    ' doing the box name different for some devices
                    If DEVINFO(iDevType).SeparateHost.HasFeature(cDevVers) = False Then
                        ' Without the separate-host feature at this version the host name simply
                        ' mirrors the box name, and the box name is neither cleaned nor shortened
                        ' on this path.
                        sHostName = sBoxName

                    Else
                        ' fix the host name if need be
                        If DEVINFO(iDevType).BoxNameAsHost = False Then

                            ' The box name is cleaned and then cut to the device's length limit;
                            ' for example, a 20 character name with a limit of 16 keeps its first
                            ' 16 characters, trimmed of edge spaces.
                            sBoxName = modUtility.FixStringForTool(sBoxName)
                            iBoxLen = DEVINFO(iDevType).BoxNameLen()

                            If sBoxName.Length > iBoxLen Then
                                sBoxName = Trim(Mid(sBoxName, 1, iBoxLen))
                                ' Tells the caller that the stored box name now differs from what
                                ' the file held.
                                ReadVals.NeedsUpdate = True
                            End If

                        End If

                        ' if in range mode, clear out all but box name
                        If Equals(DEVINFO(iDevType).FixedNetwork, True) Then
                            ' Fixed-network devices keep only the box name; host and domain are
                            ' blanked.
                            sHostName = ""
                            sDomName = ""
                        End If

                    End If

                    ' fix the settings
                    If Equals(sHostName.Length, 0) AndAlso sDomName.Length > 0 Then
                        ' A domain is only meaningful with a host, so a domain with an empty host
                        ' is dropped before saving.
                        sDomName = ""
                    End If

                    ' write to database if need be
                    If Equals(ReadVals.ChangeDB, True) Then
                        ' Both writes are attempted separately, so a failed name write does not
                        ' stop the host/domain write; either failure makes the result False.
                        If dbAccess.Boxes_SetName(iMacNum, sBoxName) = False Then
                            bOK = False
                        End If

                        If dbAccess.Boxes_SetHostNames(iMacNum, sHostName, sDomName) = False Then
                            bOK = False
                        End If
                    End If

                End If

            End If

            ' True also covers missing-only mode and ChangeDB False, where nothing is written.
            ReadBaseBoxNames = bOK

        Catch ex As Exception
            ' Exceptions are only traced; the caller sees False.
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

#End Region

#Region "Properties"

    '============================================================================================================
    ' this function handles getting the box properties
    '   returns boolean value of TRUE for success
    '   and FALSE if error occured 
    '============================================================================================================
    Private Function ReadBaseBoxProperties(ByRef ReadVals As clsReadVals) As Boolean

        ' Reads the box properties record and, with ChangeDB, adds it to the database. In
        ' missing-only mode the file is read only when no properties row exists for this MAC
        ' number.
        Dim bReadFile As Boolean
        Dim sMacNum As String = ""
        Dim OneProp As dbProperties = Nothing

        Try

            Dim bOK As Boolean = True
            ' Only ReadBaseBoxNames in this file ever sets NeedsUpdate back to True; every other
            ' method just clears it.
            ReadVals.NeedsUpdate = False
            sMacNum = ReadVals.MacNum

            ' do we need to do anything
            If Equals(ReadVals.MissingOnly, False) Then
                ' then yes, always do it
                bReadFile = True

            Else
                ' yes only do if missing
                If Equals(dbAccess.Properties_Exists(sMacNum), False) Then
                    ' bReadFile defaults to False, so an existing row in missing-only mode means
                    ' nothing is read and True is returned.
                    bReadFile = True
                End If

            End If

            If Equals(bReadFile, True) Then
                ' OneProp is filled only by a successful read; on failure nothing is written.
                If Equals(ReadMultiBoxProperties(ReadVals, OneProp), False) Then
                    bOK = False
                Else
                    ' we need to get rid of the properties and add in the new ones
                    If Equals(ReadVals.ChangeDB, True) Then
                        ' Properties_Add receives the whole record read from the file.
                        If Equals(dbAccess.Properties_Add(OneProp), False) Then
                            bOK = False
                        End If
                    End If

                End If
            End If

            Return bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "Volume Offsets"

    ''' <summary>
    ''' Reads volume offsets for devices whose DEVINFO enables them and writes them with ChangeDB.
    ''' In missing-only or synch mode, offsets already stored for five volume types override the
    ''' matching fields of the record read from the file before it is saved.
    ''' </summary>
    Private Function ReadBaseVolumeOffsets(ByRef ReadVals As clsReadVals) As Boolean

        Dim bReadFile As Boolean
        Dim sMacNum As String = ""
        Dim iDevType As Integer
        Dim OneOffsetRec As dbVolumeOffsets = Nothing

        Try

            Dim bOK As Boolean = True
            ReadVals.NeedsUpdate = False
            ' Devices without UseVolumeOffsets skip everything and return True.
            iDevType = ReadVals.DevType
            sMacNum = ReadVals.MacNum

            ' only needed on a V2
            If DEVINFO(iDevType).UseVolumeOffsets Then

                ' do we need to do anything
                If Equals(ReadVals.MissingOnly, False) Then
                    ' then yes, always do it
                    bReadFile = True

                Else
                    ' yes only do if missing
                    If Equals(dbAccess.VolumeOffsets_Exists(sMacNum), False) Then
                        ' In missing-only mode an existing offsets row for this MAC number
                        ' suppresses the read.
                        bReadFile = True
                    End If

                End If

                ' do we do it?
                If Equals(bReadFile, True) Then
                    ' A failed read leaves OneOffsetRec as Nothing and skips the database steps.
                    If Equals(ReadMultiVolOffsets(ReadVals, OneOffsetRec), False) Then
                        bOK = False
                    Else
                        ' we need to get rid of the properties and add in the new ones
                        If ReadVals.ChangeDB = True Then

                            ' try to get secondary volumes, only way through synchronizing from active config
                            If (ReadVals.MissingOnly Or ReadVals.SynchData) Then

                                ' we always set all the secondary volumes to be the same
                                ' so we need to get them and set them in primary
                                For i As Integer = 1 To 5
                                    ' The five passes each query one volume type and, if one valid
                                    ' row comes back, copy its volume into the matching offset
                                    ' field of OneOffsetRec.
                                    Dim iVolType As Integer
                                    Dim iVolVals(,) As Integer = Nothing
                                    Dim iFoundItems As Integer = 0
                                    Dim iVolume As Integer
                                    Dim iValue As Integer

                                    ' Pass number i is mapped to type codes 10, 20, 30, 40 and 50
                                    ' in that order; the second Select below maps the same i to
                                    ' Low, Med, High, Emerg and Abs.
                                    Select Case i
                                        Case 1
                                            iVolType = 10
                                        Case 2
                                            iVolType = 20
                                        Case 3
                                            iVolType = 30
                                        Case 4
                                            iVolType = 40
                                        Case 5
                                            iVolType = 50
                                    End Select

                                    ' get info
                                    If dbAccess.VolumeOffsets_GetInfo(iVolType, iVolVals, iFoundItems) Then
                                        ' Exactly one row is required; zero or several rows are
                                        ' ignored, so the file value stays.
                                        If iFoundItems = 1 And Not iVolVals Is Nothing Then
                                            iVolume = iVolVals(0, 0)
                                            iValue = iVolVals(0, 1)
                                            ' The row's second column must be positive and its
                                            ' volume inside -12..12; for example, pass 3 returning
                                            ' volume -3 with value 5 sets VolOffHigh to -3, while
                                            ' volume 15 is rejected.
                                            If (iValue > 0 And iVolume >= -12 And iVolume <= 12) Then
                                                Select Case i
                                                    Case 1
                                                        OneOffsetRec.VolOffLow = iVolume
                                                    Case 2
                                                        OneOffsetRec.VolOffMed = iVolume
                                                    Case 3
                                                        OneOffsetRec.VolOffHigh = iVolume
                                                    Case 4
                                                        OneOffsetRec.VolOffEmerg = iVolume
                                                    Case 5
                                                        OneOffsetRec.VolOffAbs = iVolume
                                                End Select
                                            End If
                                        End If
                                    End If

                                Next

                            End If

                            ' bOK is still True here because a read failure never reaches this
                            ' branch.
                            If bOK Then

                                ' The record, possibly overlaid with stored volumes, is added as
                                ' one row.
                                If Equals(dbAccess.VolumeOffsets_Add(OneOffsetRec), False) Then
                                    bOK = False
                                End If
                            End If
                        End If

                    End If
                End If

            End If

            ' Devices without volume offsets, or existing rows in missing-only mode, end here with
            ' True.
            Return bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "Encrypt Info"

    ''' <summary>
    ''' Reads the encryption settings into EncryptRec and, with ChangeDB, saves them with AddEdit
    ''' and caches the key. Nothing is read in missing-only mode, and devices lacking the feature
    ''' for this version and feature set are skipped.
    ''' </summary>
    Private Function ReadBaseEncryptInfo(ByRef ReadVals As clsReadVals, ByRef EncryptRec As dbEncryptComms) As Boolean

        Dim bReadFile As Boolean
        Dim sMacNum As String

        Dim iDevType As Integer
        Dim cDevVers As Version
        Dim cFeatSet As FeatureSet

        Try
            Dim bOK As Boolean

            ' The result starts as True and EncryptRec as Nothing, so any skipped path returns
            ' True with no record.
            ReadBaseEncryptInfo = True
            EncryptRec = Nothing
            ReadVals.NeedsUpdate = False

            ' do we need to do anything
            If Not ReadVals.MissingOnly Then
                ' yes always do it
                bReadFile = True
            End If

            ' do we do it?
            If bReadFile Then

                ' Device details are taken only when a read is going to happen.
                sMacNum = ReadVals.MacNum
                ' get what we need
                iDevType = ReadVals.DevType
                cFeatSet = ReadVals.FeatSet
                cDevVers = ReadVals.VersObj

                ' Do we have this?
                If DEVINFO(iDevType).EncryptComms.HasFeature(cFeatSet, cDevVers) Then

                    ' A failed read sets the result to False and skips the save and the key cache.
                    bOK = ReadMultiEncryptInfo(ReadVals, EncryptRec)

                    If Not bOK Then
                        ReadBaseEncryptInfo = False
                    Else
                        If ReadVals.ChangeDB Then

                            ' AddEdit either adds or replaces the record for this MAC number.
                            If dbAccess.EncryptComms_AddEdit(EncryptRec) = False Then
                                ReadBaseEncryptInfo = False
                            Else
                                ' The key goes into the cache only after a successful save.
                                EncryptSupport.AddFoundKeyToCache(EncryptRec.EncryptKey)
                            End If

                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            ' Exceptions set False through the function name and are traced.
            ReadBaseEncryptInfo = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

#End Region

#Region "Network Connect"

    ''' <summary>
    ''' Reads the network section together with its VLAN, WiFi, encryption, IGMP and time-server
    ''' parts from a single ReadMultiNetwork call, then adjusts and saves them. Each optional part
    ''' has its own flag from device features and, in missing-only mode, from whether its row
    ''' already exists; the main network row and time servers are saved only in a full read.
    ''' </summary>
    Private Function ReadBaseNetwork(ByRef ReadVals As clsReadVals,
                                     ByRef NetRec As dbNetwork,
                                     ByRef VlanRec As dbVLAN,
                                     ByRef WiFiRec As dbWiFi,
                                     ByRef EncryptRec As dbEncryptComms) As Boolean

        Dim sMacNum As String
        Dim iDevType As Integer
        Dim cDevVers As Version
        Dim cFeatSet As FeatureSet

        Dim bHasEncryption, bReadVLANFile, bReadWiFiFile As Boolean
        Dim bReadEncryptionFile As Boolean
        Dim bReadIGMPFile As Boolean

        Dim IGMPRec As dbIGMP

        Try
            Dim bOK As Boolean
            Dim iBits As Integer
            Dim GoodDB As dbNetwork
            Dim GoodTypes As List(Of NetAddrTypes)

            Dim AudioEncrypt As dbEncryptComms = Nothing
            Dim IntercomEncrypt As dbEncryptComms = Nothing
            Dim TServList As List(Of dbTimeServer) = Nothing

            ' set base value to OK
            bOK = True

            ' clear the structures for VLAN, WiFi and NTP server
            NetRec = Nothing
            ' All outputs are cleared first, so callers get Nothing for every record when no read
            ' happens or it fails.
            VlanRec = Nothing
            WiFiRec = Nothing
            EncryptRec = Nothing
            IGMPRec = Nothing

            ReadVals.NeedsUpdate = False
            sMacNum = ReadVals.MacNum
            iDevType = ReadVals.DevType
            cFeatSet = ReadVals.FeatSet
            cDevVers = ReadVals.VersObj

            ' any VLANs for this platform?
            If DEVINFO(iDevType).VLAN_Main.HasFeature(cFeatSet, cDevVers) Then
                ' VLAN is read in a full read, or in missing-only mode only when no VLAN row
                ' exists.
                If Not ReadVals.MissingOnly Then
                    bReadVLANFile = True

                Else
                    If Not dbAccess.VLAN_Exists(sMacNum) Then
                        bReadVLANFile = True
                    End If

                End If

            End If

            ' are we changing the WiFi, need to force the WiFi to be removed
            If DEVINFO(iDevType).WiFi_Main.HasFeature(cFeatSet, cDevVers) Then
                ' WiFi follows the same rule as VLAN.
                If Not ReadVals.MissingOnly Then
                    bReadWiFiFile = True

                Else
                    If Not dbAccess.WiFi_Exists(sMacNum) Then
                        bReadWiFiFile = True
                    End If

                End If

            End If

            ' are we changing the encryption, need to force the encryption info to be removed
            If DEVINFO(iDevType).EncryptComms.HasFeature(cFeatSet, cDevVers) Then
                ' bHasEncryption records the feature alone and decides the intercom/audio
                ' comparison below, while the read flag is set only in a full read.
                bHasEncryption = True
                If Not ReadVals.MissingOnly Then
                    bReadEncryptionFile = True
                End If

            End If

            ' are you reading the IGMP
            If DEVINFO(iDevType).IGMPKeepAlive.HasFeature(cFeatSet, cDevVers) Then
                ' IGMP follows the same missing-row rule as VLAN and WiFi.
                If Not ReadVals.MissingOnly Then
                    bReadIGMPFile = True

                Else
                    If Not dbAccess.IGMP_Exists(sMacNum) Then
                        bReadIGMPFile = True
                    End If

                End If

            End If

            ' In missing-only mode the file is read only when at least one optional part is
            ' flagged; otherwise nothing is read and True is returned.
            If (Not ReadVals.MissingOnly) Or bReadVLANFile Or bReadWiFiFile Or bReadEncryptionFile Or bReadIGMPFile Then

                ' One call fills every record at once; a failure skips every adjustment and write
                ' below.
                If ReadMultiNetwork(ReadVals, NetRec, VlanRec, WiFiRec, EncryptRec, IGMPRec, TServList) = False Then
                    bOK = False
                Else
                    ' save this as is
                    If DEVINFO(iDevType).FixedNetwork Then
                        ' if in range mode, set the network mode to DHCP, IP to 0.0.0.0 and clear gateway
                        NetRec.FileDHCP = True
                        ' Fixed-network devices are forced to DHCP with a zero address and blank
                        ' gateway, DNS and defaults; forcing FileDHCP also makes the following
                        ' merge replace these blanks with runtime values where the device has
                        ' them.
                        NetRec.OrigDHCP = True
                        NetRec.EditDHCP = True
                        NetRec.FileIP = "0.0.0.0"
                        NetRec.EditIP = "0.0.0.0"
                        NetRec.NetMask = "0.0.0.0"
                        NetRec.Gateway = ""
                        NetRec.DNS1 = ""
                        NetRec.DNS2 = ""
                        NetRec.DefaultIP = ""
                        NetRec.DefaultNM = ""
                        NetRec.DefaultGW = ""
                    End If

                    ' after we have the data, get any DHCP runtime values
                    MergeDHCPRuntime(ReadVals, NetRec)

                    ' in the interest of time, lets just not do the cleanup when missing only
                    If ReadVals.ChangeDB And Not ReadVals.MissingOnly Then

                        ' reset to database values
                        If ReadVals.SynchData Then

                            ' grab the default tos bits
                            iBits = dbAccess.Network_GetActiveTOS()
                            ' The active TOS value replaces the file value only if it lies in
                            ' 0..255 and is a defined DSCP_Bytes member; for example, 300 fails
                            ' the range check and the file value stays.
                            If (iBits >= 0 And iBits <= 255) AndAlso [Enum].IsDefined(GetType(DSCP_Bytes), iBits) Then
                                NetRec.TOSBits = iBits
                            End If

                            ' grab the default Global multicasts
                            GoodDB = Nothing
                            ' A clone receives the active global values, so NetRec is only touched
                            ' once the copy passes the uniqueness checks.
                            GoodDB = NetRec.Clone
                            If GoodDB IsNot Nothing Then
                                ' This first pass covers the V1 control, setup and debug address
                                ' types.
                                GoodTypes = New List(Of NetAddrTypes)
                                GoodTypes.Add(NetAddrTypes.V1Ctl)
                                GoodTypes.Add(NetAddrTypes.Setup)
                                GoodTypes.Add(NetAddrTypes.Debug)

                                If dbAccess.Network_GetActiveGlobal(GoodDB, GoodTypes) Then
                                    ' verify no conflicts
                                    If GoodDB.AllMulticastUnique AndAlso GoodDB.AllPortsUnique Then
                                        ' All nine port and multicast fields are copied together
                                        ' only when the clone has no duplicate multicast addresses
                                        ' or ports, so a conflicting active configuration leaves
                                        ' the file values.
                                        NetRec.V1CtlPort = GoodDB.V1CtlPort
                                        NetRec.V1Mcast = GoodDB.V1Mcast
                                        NetRec.SetupPort = GoodDB.SetupPort
                                        NetRec.SecSetupPort = GoodDB.SecSetupPort
                                        NetRec.RouterPort = GoodDB.RouterPort
                                        NetRec.SetupMcast = GoodDB.SetupMcast
                                        NetRec.DebugPort = GoodDB.DebugPort
                                        NetRec.DebugSecPort = GoodDB.DebugSecPort
                                        NetRec.DebugMcast = GoodDB.DebugMcast
                                    End If
                                End If
                            End If

                            ' grab the default Gateway multicasts
                            GoodDB = Nothing
                            ' A fresh clone is taken from NetRec, which already holds any
                            ' V1/setup/debug values copied above, so the uniqueness check covers
                            ' both groups.
                            GoodDB = NetRec.Clone
                            If GoodDB IsNot Nothing Then
                                GoodTypes = New List(Of NetAddrTypes)
                                GoodTypes.Add(NetAddrTypes.V2Ctl)
                                GoodTypes.Add(NetAddrTypes.V2Audio)
                                If dbAccess.Network_GetActiveGlobal(GoodDB, GoodTypes) Then
                                    ' verify no conflicts
                                    If GoodDB.AllMulticastUnique AndAlso GoodDB.AllPortsUnique Then
                                        ' The V2 control and audio values are copied under the
                                        ' same no-conflict rule.
                                        NetRec.V2CtlPort = GoodDB.V2CtlPort
                                        NetRec.V2CtlMcast = GoodDB.V2CtlMcast
                                        NetRec.V2AudioPort = GoodDB.V2AudioPort
                                        NetRec.V2AudioMcast = GoodDB.V2AudioMcast
                                    End If
                                End If
                            End If

                        End If

                    End If

                    If ReadVals.ChangeDB And Not ReadVals.MissingOnly Then
                        ' The main network row is saved only in a full read; missing-only mode
                        ' never rewrites it.
                        If dbAccess.Network_Add(NetRec) = False Then bOK = False
                    End If

                    ' do we need to add any time server records
                    If ReadVals.ChangeDB And Not ReadVals.MissingOnly Then
                        ' Time servers are added only when none are stored for this MAC number,
                        ' even in a full read.
                        If dbAccess.TimeServers_Exists(sMacNum) = False Then
                            If dbAccess.TimeServers_Add(TServList) = False Then bOK = False
                        End If
                    End If

                    ' do we need to force the add of VLAN or it was added and enabled
                    If ReadVals.ChangeDB Then
                        ' VLAN is added when it was flagged for reading or comes back enabled, and
                        ' only if no VLAN row exists yet, so an existing row is never replaced
                        ' here.
                        If bReadVLANFile Or VlanRec.IsEnabled Then
                            If dbAccess.VLAN_Exists(sMacNum) = False Then
                                If dbAccess.VLAN_Add(VlanRec) = False Then bOK = False
                            End If
                        End If

                    End If

                    ' do we need to force the add of WiFi
                    If ReadVals.ChangeDB Then
                        ' WiFi is added when flagged or when its settings differ from defaults,
                        ' and again only if no row exists.
                        If bReadWiFiFile OrElse HasDefaultSettings(WiFiRec) = False Then
                            If dbAccess.WiFi_Exists(sMacNum) = False Then
                                If dbAccess.WiFi_Add(WiFiRec) = False Then bOK = False
                            End If

                        End If

                    End If

                    ' do we need to force the add of encryption keys
                    If (ReadVals.ChangeDB) Then
                        ' Encryption is handled when it was read in a full read or the record
                        ' reports configured settings.
                        If bReadEncryptionFile OrElse EncryptRec.IsConfigured Then

                            ' The record read from the file is stored as the Edit record.
                            EncryptRec.RecType = EncryptRecTypes.Edit

                            If bHasEncryption Then
                                ' get any saved info
                                If (dbAccess.EncryptComms_GetItem(sMacNum, EncryptRecTypes.Active, AudioEncrypt) = False) Then
                                    ' With no saved Active record, a default Active record for
                                    ' this MAC number is used for the comparison. The Edit record
                                    ' is saved only when its settings differ from the Active ones.
                                    AudioEncrypt = New dbEncryptComms
                                    InitDefaults(AudioEncrypt, sMacNum, EncryptRecTypes.Active)
                                End If

                                ' if intercom settings match audio, then go to default
                                If EncryptRec.SettingsMatch(AudioEncrypt) = False Then

                                    ' add intercom to database
                                    If dbAccess.EncryptComms_AddEdit(EncryptRec) = False Then bOK = False
                                End If
                            End If

                            ' The File record is either defaults or a clone of the Edit record
                            ' retyped as File.
                            If ReadVals.UseDefaults Then
                                IntercomEncrypt = New dbEncryptComms
                                InitDefaults(IntercomEncrypt, sMacNum, EncryptRecTypes.File)
                            Else
                                ' copy into default
                                IntercomEncrypt = EncryptRec.Clone
                                IntercomEncrypt.RecType = EncryptRecTypes.File
                            End If

                            ' The File record is saved when the device has the feature or the
                            ' record is configured; the Edit key is then cached regardless of the
                            ' save results.
                            If bHasEncryption OrElse IntercomEncrypt.IsConfigured Then
                                If dbAccess.EncryptComms_AddEdit(IntercomEncrypt) = False Then bOK = False
                            End If

                            ' add the intercom key to cache
                            EncryptSupport.AddFoundKeyToCache(EncryptRec.EncryptKey)

                        End If

                    End If

                    ' do we need to add the IGMP settings
                    If ReadVals.ChangeDB Then
                        ' IGMP is added when flagged or when keep-alive is enabled, and only if no
                        ' IGMP row exists.
                        If bReadIGMPFile Or IGMPRec.KAEnabled Then
                            If dbAccess.IGMP_Exists(sMacNum) = False Then
                                If dbAccess.IGMP_Add(IGMPRec) = False Then bOK = False
                            End If

                        End If
                    End If

                End If
            End If

            ' bOK collects every failed read or write but does not stop later writes.
            ReadBaseNetwork = bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Replaces the IP, mask, gateway and DNS fields of a DHCP network record with addresses the
    ''' device actually got at runtime, falling back to fixed defaults. It returns False only for a
    ''' missing record or an exception; non-DHCP records and devices without runtime data return
    ''' True unchanged.
    ''' </summary>
    Private Function MergeDHCPRuntime(ByRef ReadVals As clsReadVals,
                                      ByRef NetRec As dbNetwork) As Boolean

        Try
            Dim iDevType As Integer
            Dim bReturn As Boolean
            Dim sFile As String
            Dim sItemName As String
            Dim sItemVal As String
            Dim sValue As String
            Dim sDefault As String

            bReturn = True
            iDevType = ReadVals.DevType

            ' exit if no net object
            If NetRec Is Nothing Then
                ' A missing record is the only case reported as False before any work.
                bReturn = False

            ElseIf Not NetRec.FileDHCP Then
                'exit if no dhcp
            Else


                ' Both earlier branches leave the record untouched and still return True.
                If Not DEVINFO(iDevType).HasDHCPRuntime Then
                    ' exit if no runtime

                Else

                    Dim sValNetFile As String = String.Empty
                    ' Devices using ValNetInfo keep all runtime values in one file, read once
                    ' here; the others use one file per item.
                    Dim bUseValNet As Boolean = DEVINFO(iDevType).UseValNetInfo

                    If (bUseValNet) Then
                        sFile = DataFiles.GetFileName(VoipFiles.ValNetInfo)
                        sFile = GetFullPath(ReadVals, sFile, False)
                        ' A failed read empties the text, so every item except the IP falls back
                        ' to its default.
                        If Not ReadCompleteFile(sFile, sValNetFile) Then
                            sValNetFile = String.Empty
                        End If
                    End If


                    ' Each pass sets up one item: its key in the ValNetInfo file, its separate
                    ' file name and its default. The second Select stores the result in the
                    ' matching field.
                    For i As Integer = 1 To 5
                        sItemName = ""
                        sFile = ""
                        sItemVal = ""
                        sValue = ""
                        sDefault = ""


                        Select Case i

                            Case 1 ' ip address
                                sItemVal = "IP"
                                sDefault = "0.0.0.0"


                                ' The IP is taken from ReadVals when its syntax is valid; the IP
                                ' pass has no separate file, so on devices without ValNetInfo an
                                ' invalid ReadVals address ends as 0.0.0.0.
                                If (ValidIPSyntax(ReadVals.IPAddr)) Then
                                    sItemName = ReadVals.IPAddr
                                End If


                            Case 2 ' subnet mask
                                sItemVal = "MASK"
                                sDefault = "0.0.0.0"
                                sFile = DataFiles.GetFileName(VoipFiles.SubnetMask)


                            Case 3 ' gateway
                                sItemVal = "GATEWAY"
                                sFile = DataFiles.GetFileName(VoipFiles.Gateway)

                            Case 4 ' DNS1
                                sItemVal = "DNS1"
                                sFile = DataFiles.GetFileName(VoipFiles.DNS1)


                            Case 5 ' DNS2
                                sItemVal = "DNS2"
                                sFile = DataFiles.GetFileName(VoipFiles.DNS2)

                        End Select

                        ' A value already found, which can only be the IP from ReadVals, is never
                        ' overridden by runtime files.
                        If String.IsNullOrWhiteSpace(sItemName) Then

                            If (bUseValNet) Then
                                If (Not (String.IsNullOrWhiteSpace(sValNetFile)) And (Not (String.IsNullOrWhiteSpace(sItemVal)))) Then

                                    ' A value found under the item's key is used only if it passes
                                    ' the IP syntax check.
                                    sValue = GetItemValue(sValNetFile, sItemVal)

                                    If ValidIPSyntax(sValue) Then
                                        sItemName = sValue
                                    End If

                                End If
                            Else
                                If Not String.IsNullOrWhiteSpace(sFile) Then

                                    ' The file name is made into a full path; the helper below
                                    ' accepts only a valid address on the file's first line.
                                    sFile = GetFullPath(ReadVals, sFile, False)
                                    If ReadDHCPRuntimeAddress(sFile, sValue) Then
                                        sItemName = sValue
                                    End If


                                End If
                            End If
                        End If

                        ' use the default if not found or no dhcp runtime

                        If String.IsNullOrWhiteSpace(sItemName) Then
                            ' For example, a missing DNS2 file leaves DNS2 empty, while a missing
                            ' mask file gives 0.0.0.0.
                            sItemName = sDefault
                        End If


                        Select Case i

                            Case 1 ' ip address
                                ' The IP goes into both the file and edit fields so both show the
                                ' runtime address.
                                NetRec.FileIP = sItemName
                                NetRec.EditIP = sItemName

                            Case 2 ' subnet mask
                                NetRec.NetMask = sItemName

                            Case 3 ' gateway
                                NetRec.Gateway = sItemName

                            Case 4 ' DNS1
                                NetRec.DNS1 = sItemName

                            Case 5 ' DNS2
                                NetRec.DNS2 = sItemName

                        End Select

                    Next
                End If
            End If

            ' Runtime values that were not found still overwrite the record with defaults, and
            ' this still returns True.
            Return bReturn

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns True with the trimmed first line of the file when that line is a valid IP address; a
    ''' missing file, empty file, blank line or invalid address gives False and an empty value.
    ''' </summary>
    Private Function ReadDHCPRuntimeAddress(ByVal FileName As String,
                                            ByRef AddrValue As String) As Boolean

        Dim srRead As StreamReader = Nothing
        Dim sLine As String
        Dim bOK As Boolean

        Try

            AddrValue = ""
            bOK = False

            ' verify file exists
            If Not IO.File.Exists(FileName) Then
                ' AddrValue was already cleared, so callers never see an old value on failure.
                Return bOK
            End If

            ' open the file
            srRead = File.OpenText(FileName)


            If Not srRead.EndOfStream Then
                ' Only the first line is examined; later lines are ignored.
                sLine = Trim(srRead.ReadLine)
                If sLine.Length > 0 Then

                    ' make sure the value is valid
                    If ValidIPSyntax(sLine) Then
                        AddrValue = sLine
                        bOK = True
                    End If

                End If
            End If

            ' close the file
            srRead.Close()
            ' Clearing the reader after closing keeps the Finally block from closing it a second
            ' time.
            srRead = Nothing

            Return bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bOK

        Finally
            ' Closes the reader when an exception skipped the normal close.
            If Not srRead Is Nothing Then
                srRead.Close()
                srRead = Nothing
            End If
        End Try

    End Function

#End Region

#Region "Admin Properties"

    '============================================================================================================
    ' this function handles getting the admin properties
    '   returns boolean value of TRUE for success
    '   and FALSE if error occured 
    '============================================================================================================
    Private Function ReadBaseAdminProps(ByRef ReadVals As clsReadVals) As Boolean

        ' Reads admin properties and, for versions with the IODialCode feature, a misc code
        ' record, for Admin-type devices only. A single ReadMultiAdminProps call serves both; only
        ' the parts flagged for reading are checked and saved.
        Dim sMacNum As String
        Dim iDevType As Integer
        Dim cDevVers As Version
        Dim bReadFile As Boolean = False
        Dim bReadMisc As Boolean = False
        Dim bReadMiscFromFile As Boolean
        Dim AdminMisc As dbCodeMisc = Nothing
        Dim ReadAdmin As dbAdminProps = Nothing
        Dim OneMiscRec As dbCodeMisc = Nothing
        Dim ReadAdminRec As dbAdminProps = Nothing

        Try

            Dim bOK As Boolean = True
            ReadVals.NeedsUpdate = False
            sMacNum = ReadVals.MacNum
            iDevType = ReadVals.DevType
            cDevVers = ReadVals.VersObj

            ' Non-Admin devices leave every flag False, so the method returns True without
            ' reading.
            If DEVINFO(iDevType).PropType <> PropTypes.Admin Then
                bReadMiscFromFile = False
                bReadMisc = False
            Else

                ' The misc record can only be read when this device version has the IODialCode
                ' feature.
                bReadMiscFromFile = DEVINFO(iDevType).IODialCode.HasFeature(cDevVers)

                ' check whether to update admin or not
                If Not ReadVals.MissingOnly Then
                    bReadFile = True
                    If bReadMiscFromFile Then bReadMisc = True

                Else
                    ' yes only do if missing
                    If Not dbAccess.AdminProps_GetItem(sMacNum, ReadAdminRec) Then
                        ' A failed lookup or a Nothing record both count as missing in
                        ' missing-only mode.
                        bReadFile = True
                    Else
                        If ReadAdminRec Is Nothing Then bReadFile = True
                    End If
                    If bReadMiscFromFile Then
                        ' The misc lookup passes fixed arguments 0 and 5; a failed lookup or a
                        ' Nothing record means the misc record must be read.
                        If Not dbAccess.CodeMisc_GetItem(sMacNum, 0, 5, AdminMisc) Then
                            ' no code or other found for specific camera
                            bReadMisc = True

                        ElseIf AdminMisc Is Nothing Then
                            bReadMisc = True

                        End If
                    End If

                End If
            End If

            ' do we do it?
            If bReadFile Or bReadMisc Then
                ' The file is read once even when only one of the two parts is needed.
                If ReadMultiAdminProps(ReadVals, ReadAdmin, OneMiscRec) = False Then
                    bOK = False
                Else
                    If bReadFile Then
                        If ReadAdmin Is Nothing Then
                            ' A flagged part that comes back Nothing counts as a failure even
                            ' without ChangeDB.
                            bOK = False

                        ElseIf ReadVals.ChangeDB Then
                            If Equals(dbAccess.AdminProps_AddEdit(ReadAdmin), False) Then
                                bOK = False
                            End If
                        End If
                    End If

                    If bReadMisc Then
                        If OneMiscRec Is Nothing Then
                            ' The misc part follows the same rule, independently of the admin
                            ' result.
                            bOK = False

                        ElseIf ReadVals.ChangeDB Then
                            If dbAccess.CodeMisc_AddEdit(OneMiscRec) = False Then
                                bOK = False
                            End If
                        End If
                    End If
                End If
            End If

            ' Admin and misc failures both end up in the same False.
            Return bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "Clock Gateway"

    '============================================================================================================
    ' this function handles getting the clock/gateway settings
    '   returns boolean value of TRUE for success
    '   and FALSE if error occured 
    '============================================================================================================
    Private Function ReadBaseClockGW(ByRef ReadVals As clsReadVals) As Boolean

        ' Reads clock/gateway settings, email settings, an optional misc code record and time
        ' servers for ClockGW-type devices. Each part gets its own read flag and save, following
        ' the admin method's pattern, and one ReadMultiClockGW call fills them all.
        Dim sMacNum As String
        Dim iDevType As Integer
        Dim cDevVers As Version
        Dim bReadGWFile As Boolean = False
        Dim bReadEmailFile As Boolean = False
        Dim bReadMisc As Boolean = False
        Dim bReadMiscFromFile As Boolean
        Dim AdminMisc As dbCodeMisc = Nothing
        Dim ReadEmail As dbEmail = Nothing
        Dim ReadGW As dbClockGateway = Nothing
        Dim TSList As List(Of dbTimeServer) = Nothing
        Dim ReadMisc As dbCodeMisc = Nothing

        Try

            Dim bOK As Boolean = True
            ReadVals.NeedsUpdate = False
            sMacNum = ReadVals.MacNum
            iDevType = ReadVals.DevType
            cDevVers = ReadVals.VersObj

            If DEVINFO(iDevType).PropType <> PropTypes.ClockGW Then
                bReadMiscFromFile = False
                bReadMisc = False
            Else

                ' The misc record depends on the IODialCode feature, as in the admin method.
                bReadMiscFromFile = DEVINFO(iDevType).IODialCode.HasFeature(cDevVers)

                ' check whether to update the clock/gateway or not
                If Not ReadVals.MissingOnly Then
                    bReadGWFile = True
                    bReadEmailFile = True
                    If bReadMiscFromFile Then bReadMisc = True

                Else
                    ' yes only do if missing
                    If Not dbAccess.ClockGateway_Exists(sMacNum) Then
                        ' In missing-only mode, gateway and email are each flagged only when their
                        ' own row is missing.
                        bReadGWFile = True
                    End If
                    If Not dbAccess.Email_Exists(sMacNum) Then
                        bReadEmailFile = True
                    End If
                    If bReadMiscFromFile Then
                        If Not dbAccess.CodeMisc_GetItem(sMacNum, 0, 5, AdminMisc) Then
                            ' no code or other found for specific camera
                            bReadMisc = True

                        ElseIf AdminMisc Is Nothing Then
                            bReadMisc = True

                        End If
                    End If

                End If
            End If

            ' do we do it?
            If bReadGWFile Or bReadEmailFile Or bReadMisc Then
                ' One read fills gateway, email, misc and the time-server list together.
                If ReadMultiClockGW(ReadVals, ReadGW, ReadEmail, ReadMisc, TSList) = False Then
                    bOK = False
                Else
                    If bReadGWFile Then
                        If ReadGW Is Nothing Then
                            ' A flagged part returned as Nothing fails the result even when
                            ' ChangeDB is False.
                            bOK = False

                        ElseIf ReadVals.ChangeDB Then
                            If Equals(dbAccess.ClockGateway_Add(ReadGW), False) Then
                                bOK = False
                            End If
                        End If
                    End If

                    If bReadEmailFile Then
                        If ReadEmail Is Nothing Then
                            bOK = False

                        ElseIf ReadVals.ChangeDB Then
                            If Equals(dbAccess.Email_Add(ReadEmail), False) Then
                                bOK = False
                            End If
                        End If
                    End If

                    If bReadMisc Then
                        If ReadMisc Is Nothing Then
                            bOK = False

                        ElseIf ReadVals.ChangeDB Then
                            If dbAccess.CodeMisc_AddEdit(ReadMisc) = False Then
                                bOK = False
                            End If
                        End If
                    End If

                    ' since the space is the same, check time servers
                    If Not ReadVals.MissingOnly Then
                        If ReadVals.ChangeDB Then
                            ' only do it if not already there
                            If Not dbAccess.TimeServers_Exists(sMacNum) Then
                                ' Time servers are added only in a full read with ChangeDB, and
                                ' only when none exist for this MAC number.
                                If dbAccess.TimeServers_Add(TSList) = False Then bOK = False
                            End If

                        End If
                    End If

                End If
            End If

            Return bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
#End Region

#Region "Hybrid Properties"

    '============================================================================================================
    ' this function handles getting the hybrid properties
    '   returns boolean value of TRUE for success
    '   and FALSE if error occured 
    '============================================================================================================
    Private Function ReadBaseHybridProps(ByRef ReadVals As clsReadVals) As Boolean

        ' Reads hybrid properties and the seven day/night time records for devices using the
        ' hybrid record. In missing-only mode it reads when the properties row or any weekday's
        ' times are missing, then adds the properties only if none were stored and adds only the
        ' days absent from the database.
        Dim sMacNum As String
        Dim iDevType As Integer
        Dim bReadFile As Boolean = False

        Dim HPRec As dbHybridProps = Nothing
        Dim ReadHPRec As dbHybridProps = Nothing
        Dim dbDayRec As dbDayNightTime
        Dim RVList As List(Of dbDayNightTime)
        Dim dbDayTimes As Dictionary(Of Integer, dbDayNightTime) = Nothing
        Dim dbDayObj As Dictionary(Of DayOfWeek, dbDayNightTime) = Nothing
        Dim eDayTime As DayOfWeek

        Try

            Dim bOK As Boolean = True
            ReadVals.NeedsUpdate = False
            sMacNum = ReadVals.MacNum
            iDevType = ReadVals.DevType

            ' Devices without the hybrid record return True without reading.
            If DEVINFO(iDevType).UseHybridPropsRec = False Then
                bReadFile = False

            Else

                ' check whether to update the hybrid properties or not
                If Not ReadVals.MissingOnly Then
                    bReadFile = True

                Else
                    ' yes only do if missing
                    If Not dbAccess.HybridProps_GetItem(sMacNum, HPRec) Then
                        ' A failed lookup or a Nothing record means the hybrid properties must be
                        ' read.
                        bReadFile = True
                    Else
                        If HPRec Is Nothing Then bReadFile = True
                    End If
                    ' see if missing any day/night time
                    If Not dbAccess.DayNightTimes_GetItems(sMacNum, dbDayTimes) Then
                        ' A failed day/night lookup stops the whole read, since the later
                        ' bReadFile And bOK test then fails.
                        bOK = False

                    ElseIf bReadFile = False Then
                        If dbDayTimes Is Nothing Then
                            bReadFile = True

                        Else

                            ' go through and see if any missing
                            For eDayTime = DayOfWeek.Sunday To DayOfWeek.Saturday
                                ' The dictionary is keyed by Integer, so each DayOfWeek is checked
                                ' by its number, Sunday 0 to Saturday 6; one missing day is enough
                                ' to read the file.
                                If Not dbDayTimes.ContainsKey(eDayTime) Then
                                    bReadFile = True
                                    Exit For
                                End If
                            Next

                        End If

                    End If
                End If

            End If

            ' do we do it?
            If bReadFile And bOK Then
                ' make sure we have lists
                If dbDayTimes Is Nothing Then dbDayTimes = New Dictionary(Of Integer, dbDayNightTime)

                ' In a full read dbDayTimes was never loaded and becomes an empty dictionary
                ' above, so all seven days count as missing below. Either output being Nothing
                ' counts as a failure.
                If Equals(ReadMultiHybridProps(ReadVals, ReadHPRec, dbDayObj), False) Then
                    bOK = False
                ElseIf ReadHPRec Is Nothing Or dbDayObj Is Nothing Then
                    bOK = False
                Else
                    If ReadVals.ChangeDB Then

                        ' add the hybrid props record if none was in the database
                        If HPRec Is Nothing Then
                            ' HPRec is still Nothing after a full read, so the properties from the
                            ' file are always saved then; in missing-only mode they are saved only
                            ' if no record existed.
                            If dbAccess.HybridProps_AddEdit(ReadHPRec) = False Then bOK = False
                        End If

                        ' go through and add any missing day/times
                        RVList = New List(Of dbDayNightTime)

                        For eDayTime = DayOfWeek.Sunday To DayOfWeek.Saturday

                            dbDayRec = Nothing

                            ' Days already stored are left alone; only absent days get a record.
                            If Not dbDayTimes.ContainsKey(eDayTime) Then

                                ' were times read in from file ?
                                If (dbDayObj.ContainsKey(eDayTime) AndAlso dbDayObj(eDayTime).ValidTimes) Then
                                    ' yes so save it
                                    dbDayRec = dbDayObj(eDayTime)

                                End If

                                ' if no record, create a default one
                                If dbDayRec Is Nothing Then
                                    ' A day missing from the file or without valid times gets a
                                    ' default record for that weekday, tagged with this MAC
                                    ' number.
                                    dbDayRec = New dbDayNightTime
                                    InitDefaults(dbDayRec, eDayTime)
                                    dbDayRec.MacNum = sMacNum
                                End If

                                RVList.Add(dbDayRec)
                            End If

                        Next

                        ' write new records to database
                        If RVList.Count > 0 Then
                            ' All new days are written in one call, and the call is skipped when
                            ' every day already existed.
                            If dbAccess.DayNightTimes_AddEdit(sMacNum, RVList) = False Then bOK = False
                        End If

                    End If
                End If
            End If

            Return bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
#End Region

#Region "RCA Properties"

    '============================================================================================================
    ' this function handles getting RCA properties
    '   returns boolean value of TRUE for success
    '   and FALSE if error occured 
    '============================================================================================================
    Private Function ReadBaseRCAProps(ByRef ReadVals As clsReadVals) As Boolean

        ' Reads RCA properties for RCA-type devices, reading in missing-only mode only when no
        ' record is stored, and saves them with AddEdit. With SynchData, the active control
        ' multicast address and port replace the file values before saving.
        Dim sMacNum As String
        Dim iDevType As Integer
        Dim cDevVers As Version
        Dim bReadFile As Boolean = False
        Dim ReadRecord As dbRCAProps = Nothing
        Dim sMCast As String = ""
        Dim iPort As Integer = 0

        Dim RCARec As dbRCAProps = Nothing

        Try

            Dim bOK As Boolean = True
            ReadVals.NeedsUpdate = False
            sMacNum = ReadVals.MacNum
            iDevType = ReadVals.DevType
            cDevVers = ReadVals.VersObj


            ' Non-RCA devices return True without reading.
            If DEVINFO(iDevType).PropType <> PropTypes.RCA Then
                bReadFile = False

            Else

                ' check whether to update the RCA properties or not
                If Not ReadVals.MissingOnly Then
                    bReadFile = True

                Else
                    ' yes only do if missing
                    If Not dbAccess.RCAProps_GetItem(sMacNum, ReadRecord) Then
                        ' A failed lookup or a Nothing record both trigger the read.
                        bReadFile = True
                    Else
                        If ReadRecord Is Nothing Then bReadFile = True
                    End If

                End If
            End If

            ' do we do it?
            If bReadFile Then

                ' A failed read or a Nothing record both give False with nothing saved.
                If Equals(ReadMultiRCAProps(ReadVals, RCARec), False) Then
                    bOK = False

                ElseIf RCARec Is Nothing Then
                    bOK = False

                Else

                    If ReadVals.ChangeDB Then

                        ' do we want the original or the active configuration
                        If ReadVals.SynchData Then

                            ' get what is active in camera right now
                            If dbAccess.RCAProps_GetActiveCtl(sMCast, iPort) Then
                                ' The active values are used only when the address is not blank
                                ' and the port is positive; for example, an active port of 0 keeps
                                ' the file's multicast address and port.
                                If Not String.IsNullOrWhiteSpace(sMCast) And iPort > 0 Then
                                    RCARec.RCACtlMcast = sMCast
                                    RCARec.RCACtlPort = iPort
                                End If
                            End If
                        End If

                        ' AddEdit adds or replaces the RCA record, so a full read overwrites a
                        ' stored record.
                        If Not dbAccess.RCAProps_AddEdit(RCARec) Then bOK = False

                    End If
                End If
            End If

            Return bOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#End Region

End Class
