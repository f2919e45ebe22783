' Reads per-device configuration records from files under a device's folder and, when asked,
' writes them to the database through dbAccess. Each ReadBase function follows the same path: it
' clears ReadVals.NeedsUpdate and checks whether the device type, feature set and version support
' the feature. It then decides whether to read, calls the matching ReadMulti parser, and stores
' the result. ReadVals.MissingOnly limits a pass to records the database does not yet hold, and
' ReadVals.ChangeDB decides whether anything is written. An unsupported feature counts as success,
' and an exception is traced and returns False. The last three functions parse the factory file,
' the SSH version file and the timestamp revision line.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Nortavio.Common

Partial Friend Class clsFileReader

    ''' <summary>
    ''' Reads the SynApps main record and its server list through ReadMultiSynApps and stores them.
    ''' On a missing-only pass the read is skipped when the main record already exists, and only the
    ''' main record is added.
    ''' </summary>
    Private Function ReadBaseSynApps(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim GotSynApps As Boolean

            Dim Rec As dbSynAppsMain = Nothing
            Dim RecT As List(Of dbSynAppsServer) = Nothing

            ' NeedsUpdate is cleared before any early return, so a skipped or unsupported feature
            ' still leaves it False.
            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            Dim HasFeature As Boolean
            ' The feature check combines the device type's table entry with the device's feature
            ' set and firmware version. If the device does not support the feature, the function
            ' returns True, because there is nothing to read and that is not an error.
            HasFeature = DEVINFO(Devtype).SynApps_Main.HasFeature(FeatSet, Vers)
            If Not HasFeature Then
                Return True
            End If

            ' A full pass always reads. A missing-only pass reads only when the database has no
            ' SynApps record for this MAC.
            If Not ReadVals.MissingOnly Then
                GotSynApps = True
            Else
                GotSynApps = Not dbAccess.SynAppsMain_Exists(MacNum)
            End If

            If GotSynApps Then
                ' A parser that reports success but yields no record is still treated as a
                ' failure, so a missing file section cannot be stored as an empty row.
                If Not ReadMultiSynApps(ReadVals, Rec, RecT) Then
                    result = False
                ElseIf Rec Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    If Not dbAccess.SynAppsMain_Add(Rec) Then result = False
                    ' The server add is attempted even if the main add failed, and either failure
                    ' makes the result False. Servers are never written on a missing-only pass.
                    If ReadVals.MissingOnly = False Then
                        If Not dbAccess.SynAppsServers_Add(RecT) Then result = False
                    End If
                End If
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the sign record and its per-hour brightness rows through ReadMultiSignDisplay. Unlike
    ''' the other readers, a missing-only pass can still read the file when the sign record exists
    ''' but some brightness hours were never stored.
    ''' </summary>
    Private Function ReadBaseSignDisplay(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim GotSignDisplay As Boolean

            Dim Rec As dbSign = Nothing
            Dim Hours As HashSet(Of Integer) = Nothing
            Dim RecT As List(Of dbSignBrightness) = Nothing

            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            Dim HasFeature As Boolean = DEVINFO(Devtype).Sign_Main.HasFeature(FeatSet, Vers)
            If Not HasFeature Then
                Return True
            End If

            Dim NeedSignDisplay As Boolean
            Dim HasTimedBrightness As Boolean
            ' Timed brightness is a separate feature, so a device can have a sign without per-hour
            ' brightness.
            HasTimedBrightness = DEVINFO(Devtype).Sign_TimedBrightness.HasFeature(FeatSet, Vers)

            If Not ReadVals.MissingOnly Then
                GotSignDisplay = True
                NeedSignDisplay = True
            Else
                ' GotSignDisplay decides whether the main sign record is written. NeedSignDisplay
                ' decides whether the file is read at all. The two start equal but can diverge
                ' below.
                GotSignDisplay = Not dbAccess.Signs_Exists(MacNum)
                NeedSignDisplay = GotSignDisplay
            End If

            ' The set of hours already stored is fetched on every pass, including full reads,
            ' because it is passed to ReadMultiSignDisplay. If that lookup fails, the file is not
            ' read and the result is False.
            If Not dbAccess.SignBrightness_GetLoadedHours(MacNum, Hours) Then
                result = False
            ElseIf HasTimedBrightness And NeedSignDisplay = False And ReadVals.MissingOnly Then
                Dim Vals As Array
                Vals = [Enum].GetValues(GetType(DeviceEnums.SignHours))
                If Vals IsNot Nothing Then
                    ' The enum values come back as an untyped Array, and each one is converted to
                    ' Integer so it can be matched against the stored hour numbers.
                    For Each EnumVal As Integer In Vals
                        If Hours.Contains(EnumVal) = False Then
                            NeedSignDisplay = True
                            Exit For
                        End If
                    Next
                End If
            End If

            If result And NeedSignDisplay Then
                If Not ReadMultiSignDisplay(ReadVals, Hours, Rec, RecT) Then
                    result = False
                ElseIf Rec Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    ' The sign record is written only on a full pass or when it was absent.
                    ' Brightness rows can be written without it.
                    If GotSignDisplay Then
                        If Not dbAccess.Signs_Add(Rec) Then result = False
                    End If
                    ' A Nothing or empty brightness list is skipped rather than treated as a
                    ' failure, so devices with no rows to add still succeed.
                    If RecT IsNot Nothing Then
                        If RecT.Count > 0 Then
                            If Not dbAccess.SignBrightness_Add(RecT) Then result = False
                        End If
                    End If
                End If
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the countdown sign record through ReadMultiCountdown and stores it when ChangeDB is
    ''' set. On a missing-only pass it reads only when no countdown record exists for the MAC.
    ''' </summary>
    Private Function ReadBaseCountdown(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim GotSignDisplay As Boolean

            Dim Rec As dbCountdown = Nothing

            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            Dim HasFeature As Boolean
            HasFeature = DEVINFO(Devtype).SignCD_Main.HasFeature(FeatSet, Vers)
            If Not HasFeature Then
                Return True
            End If

            If Not ReadVals.MissingOnly Then
                GotSignDisplay = True
            Else
                ' The flag keeps the sign-display name, but here it tracks whether a countdown
                ' record must be read.
                GotSignDisplay = Not dbAccess.Countdown_Exists(MacNum)
            End If

            If GotSignDisplay Then
                If Not ReadMultiCountdown(ReadVals, Rec) Then
                    result = False
                ElseIf Rec Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    If Not dbAccess.Countdown_Add(Rec) Then result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the SNMP record through ReadMultiSNMP. It follows the same gate, missing-only check
    ''' and Nothing-record rule as the other single-record readers.
    ''' </summary>
    Private Function ReadBaseSNMP(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim GotSNMP As Boolean

            Dim Rec As dbSNMP = Nothing

            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            Dim HasFeature As Boolean
            HasFeature = DEVINFO(Devtype).SNMP_Main.HasFeature(FeatSet, Vers)
            If Not HasFeature Then
                Return True
            End If

            If Not ReadVals.MissingOnly Then
                GotSNMP = True
            Else
                GotSNMP = Not dbAccess.SNMP_Exists(MacNum)
            End If

            If GotSNMP Then
                If Not ReadMultiSNMP(ReadVals, Rec) Then
                    result = False
                ElseIf Rec Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    If Not dbAccess.SNMP_Add(Rec) Then result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads threat levels and threat groups. On a missing-only pass it reads only the level
    ''' numbers not yet stored.
    ''' </summary>
    Private Function ReadBaseThreatLevels(ByRef ReadVals As clsReadVals) As Boolean
        Dim Errs As String = ""
        Try
            Dim LevelNum As Integer
            Const ok As Boolean = True
            Dim result As Boolean = ok

            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            ' The level count depends only on the device type and feature set. A count of zero or
            ' less means the device has no threat levels, which is treated as success.
            Dim LevelCount As Integer = DEVINFO(Devtype).GetThreatLevelCount(FeatSet)
            If LevelCount <= 0 Then
                Return True
            End If

            Dim LevelNumsLoaded As HashSet(Of Integer) = Nothing
            Dim LoadLevelNums As HashSet(Of Integer) = Nothing

            LevelNumsLoaded = New HashSet(Of Integer)
            LoadLevelNums = New HashSet(Of Integer)

            ' The stored level numbers are looked up only on a missing-only pass. On a full pass
            ' the loaded set stays empty, so every level is selected below.
            If result And ReadVals.MissingOnly Then
                If Not dbAccess.ThreatLevels_GetLoadedNums(MacNum, LevelNumsLoaded) Then
                    result = False
                End If
            End If

            If result Then
                ' Levels are numbered from 0 to LevelCount - 1. Example: with LevelCount 4 and
                ' stored levels {0, 2}, LoadLevelNums becomes {1, 3}; on a full pass it becomes
                ' {0, 1, 2, 3}.
                For LevelNum = 0 To LevelCount - 1
                    If Not LevelNumsLoaded.Contains(LevelNum) Then
                        LoadLevelNums.Add(LevelNum)
                    End If
                Next
            End If

            ' When every level is already stored, nothing is read and the result stays True.
            If result And LoadLevelNums.Count > 0 Then
                Dim ThreatLevels As List(Of dbThreatLevel) = Nothing
                Dim ThreatGroups As List(Of dbThreatGroup) = Nothing

                ' The selected level numbers are passed to the parser so it returns rows only for
                ' those levels.
                If Not ReadMultiThreatLevels(ReadVals, ThreatLevels, ThreatGroups, LoadLevelNums) Then
                    result = False
                ElseIf result And ReadVals.ChangeDB Then
                    If Not dbAccess.ThreatLevels_Add(ThreatLevels) Then
                        result = False
                    ElseIf ReadVals.MissingOnly = False Then
                        If Not dbAccess.ThreatGroups_Add(ThreatGroups) Then
                            result = False
                        End If
                    End If
                End If
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the MQTT record through ReadMultiMQTT, with the usual feature gate, missing-only check
    ''' and rejection of a Nothing record.
    ''' </summary>
    Private Function ReadBaseMQTT(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim GotMQTT As Boolean

            Dim Rec As dbMQTT = Nothing

            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            Dim HasFeature As Boolean
            HasFeature = DEVINFO(Devtype).MQTT_Main.HasFeature(FeatSet, Vers)
            If Not HasFeature Then
                Return True
            End If

            If Not ReadVals.MissingOnly Then
                GotMQTT = True
            Else
                GotMQTT = Not dbAccess.MQTT_Exists(MacNum)
            End If

            If GotMQTT Then
                If Not ReadMultiMQTT(ReadVals, Rec) Then
                    result = False
                ElseIf Rec Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    If Not dbAccess.MQTT_Add(Rec) Then result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads hardware settings and also hands the record back through Rec, so the caller can use it
    ''' whether or not ChangeDB is set.
    ''' </summary>
    Private Function ReadBaseHWSettings(ByRef ReadVals As clsReadVals,
                                        ByRef Rec As dbHWSettings) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok

            Rec = Nothing
            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum

            If ReadVals.MissingOnly Then Return True
            ' Hardware settings are read only on a full read and only for UPI devices. Rec is
            ' cleared first so callers see Nothing on every early return.
            If DEVINFO(Devtype).PropType <> DeviceEnums.PropTypes.UPI Then
                Return True
            End If

            ' A Nothing record after a successful parse counts as a failure. In that case Rec is
            ' returned to the caller as Nothing.
            If Not ReadMultiHWSettings(ReadVals, Rec) Then
                result = False
            ElseIf Rec Is Nothing Then
                result = False
            ElseIf ReadVals.ChangeDB Then
                If Not dbAccess.HWSettings_Add(Rec) Then result = False
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the UPI property record through ReadMultiUPIProps. It is gated by the device's
    ''' property type rather than by a feature and version check.
    ''' </summary>
    Private Function ReadBaseUPIProps(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim GotUPIProps As Boolean

            Dim Rec As dbUPIProps = Nothing

            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum

            ' Only UPI devices have this record. For other devices the read counts as success
            ' with nothing stored.
            If DEVINFO(Devtype).PropType <> DeviceEnums.PropTypes.UPI Then
                Return True
            End If

            If Not ReadVals.MissingOnly Then
                GotUPIProps = True
            Else
                ' On a missing-only pass the file is read only when no UPI property record is
                ' stored for the MAC.
                GotUPIProps = Not dbAccess.UPIProps_Exists(MacNum)
            End If

            If GotUPIProps Then
                If Not ReadMultiUPIProps(ReadVals, Rec) Then
                    result = False
                ElseIf Rec Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    If Not dbAccess.UPIProps_Add(Rec) Then result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads web interface login values and stores them. It runs only on a full pass with ChangeDB
    ''' set, because its only effect is the database write.
    ''' </summary>
    Private Function ReadBaseWebInterface(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok

            Dim Rec As dbWebInterface = Nothing

            ReadVals.NeedsUpdate = False

            If ReadVals.MissingOnly Then Return True
            If ReadVals.ChangeDB = False Then Return True

            Dim Devtype As Integer = ReadVals.DevType
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            If DEVINFO(Devtype).AllowWebInterface(FeatSet, Vers) = False Then
                Return True
            End If

            ' If the parser returns no record, or the record has no login values, nothing is
            ' written and the result stays True.
            If Not ReadMultiWebInterface(ReadVals, Rec) Then
                result = False
            ElseIf Rec IsNot Nothing Then
                If Rec.HasLoginValues Then
                    ' When the file gave no hash, one is built from the password that was read.
                    ' This must happen before the password field is replaced below, or the hash
                    ' would be built from the replacement value.
                    If String.IsNullOrWhiteSpace(Rec.WebPassHash) Then
                        Rec.WebPassHash = DataHelper.BuildWebPassHash(Rec.WebPassword)
                    End If

                    ' Hardcode the default password used for the web-interface
                    Rec.WebPassword = "admin"

                    ' The record is stored only when a hash exists after that step. If building
                    ' the hash yields a blank value, the write is skipped and the result is not
                    ' set to False.
                    If String.IsNullOrWhiteSpace(Rec.WebPassHash) = False Then
                        If Not dbAccess.WebInterface_Add(Rec) Then
                            result = False
                        End If
                    End If
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reads the device supervision properties and their item list through ReadMultiDevSuper. Items
    ''' are stored only on a full pass.
    ''' </summary>
    Private Function ReadBaseDevSuper(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim GotSuper As Boolean

            Dim Rec As dbDevSuperProps = Nothing
            Dim RecT As List(Of dbDevSuperItem) = Nothing

            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim Vers As Version = ReadVals.VersObj
            Dim FeatSet As FeatureSet = ReadVals.FeatSet

            Dim HasFeature As Boolean
            HasFeature = DEVINFO(Devtype).DevSuper_Main.HasFeature(FeatSet, Vers)
            If Not HasFeature Then
                Return True
            End If

            If Not ReadVals.MissingOnly Then
                GotSuper = True
            Else
                GotSuper = Not dbAccess.DevSuperProps_Exists(MacNum)
            End If

            If GotSuper Then
                If Not ReadMultiDevSuper(ReadVals, Rec, RecT) Then
                    result = False
                ElseIf Rec Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    ' Items are added only after the properties row was stored successfully, so a
                    ' failed properties add leaves the item list unwritten.
                    If Not dbAccess.DevSuperProps_Add(Rec) Then
                        result = False
                    ElseIf ReadVals.MissingOnly = False Then
                        If Not dbAccess.DevSuperItems_Add(RecT) Then
                            result = False
                        End If
                    End If
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Builds the list of device certificate files for this device and returns it through Recs. It
    ''' runs only on a full pass and only when the device supports certificates.
    ''' </summary>
    Private Function ReadBaseDevCerts(ByRef ReadVals As clsReadVals,
                                       ByRef Recs As List(Of dbManagedFile)) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Const FileType As DeviceEnums.ManagedFileTypes = DeviceEnums.ManagedFileTypes.DevCert

            Recs = Nothing
            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum

            Dim FeatSet As FeatureSet = ReadVals.FeatSet
            Dim Vers As Version = ReadVals.VersObj

            If ReadVals.MissingOnly Then Return True

            ' Confirm support for certificates
            If DEVINFO(Devtype).DevCert_Main.HasFeature(FeatSet, Vers) = False Then
                Return True
            End If

            ' ReadManagedFilesTOC looks under ReadVals.FilePath for files of the DevCert type.
            ' StoreByType then stores that list for this MAC and file type. The list is returned
            ' to the caller even when ChangeDB is False.
            If Not ReadManagedFilesTOC(MacNum, ReadVals.FilePath, FileType, Recs) Then
                result = False
            ElseIf ReadVals.ChangeDB Then
                If Not dbAccess.ManagedFiles_StoreByType(MacNum, FileType, Recs) Then
                    result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reads VM information records and replaces the stored set for the MAC. On a full pass this
    ''' also removes stored records for device types that have no VM information. Recs stays Nothing
    ''' in that case.
    ''' </summary>
    Private Function ReadBaseVMInfo(ByRef ReadVals As clsReadVals,
                                    ByRef Recs As List(Of dbVMInfo)) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok

            Recs = Nothing
            ReadVals.NeedsUpdate = False

            If ReadVals.MissingOnly Then Return True

            Dim MacNum As String
            MacNum = ReadVals.MacNum

            Dim Devtype As Integer
            Devtype = ReadVals.DevType

            If DEVINFO(Devtype).HasVMInfo = False Then
                ' Make sure any existing records are first deleted
                ' from the database.
                If ReadVals.ChangeDB Then
                    If Not dbAccess.VMInfo_Delete(MacNum) Then result = False
                End If
            ElseIf Not ReadMultiVMInfo(ReadVals, Recs) Then
                result = False
            ElseIf ReadVals.ChangeDB Then
                ' Make sure any existing records are first deleted
                ' from the database, then re-insert all the records.
                If result AndAlso Not dbAccess.VMInfo_Delete(MacNum) Then
                    result = False
                End If
                If result AndAlso Not dbAccess.VMInfo_Add(Recs) Then
                    result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reads the relay schedule entries through ReadMultiRelaySchedule and adds them when ChangeDB
    ''' is set. It runs only on a full pass for devices with the RelaySchedule feature.
    ''' </summary>
    Private Function ReadBaseRelaySchedule(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim Recs As List(Of dbRelaySchedule) = Nothing

            ReadVals.NeedsUpdate = False

            If ReadVals.MissingOnly Then Return True

            Dim Devtype As Integer = ReadVals.DevType
            Dim FeatSet As FeatureSet = ReadVals.FeatSet
            Dim Vers As Version = ReadVals.VersObj

            If DEVINFO(Devtype).RelaySchedule.HasFeature(FeatSet, Vers) = False Then
                Return True
            End If

            If Not ReadMultiRelaySchedule(ReadVals, Recs) Then
                result = False
            ElseIf ReadVals.ChangeDB Then
                If Not dbAccess.RelaySchedule_Add(Recs) Then
                    result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reads the VoIP phone record together with the caller ID fields for its channels. Both come
    ''' from one ReadMultiVoipPhone call.
    ''' </summary>
    Private Function ReadBaseVoipPhone(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok

            Dim DoRead As Boolean = False
            Dim Rec1 As dbChannelCID = Nothing
            Dim Rec2 As dbVoipPhone = Nothing
            ReadVals.NeedsUpdate = False

            Dim Devtype As Integer = ReadVals.DevType
            Dim MacNum As String = ReadVals.MacNum
            Dim FeatSet As FeatureSet = ReadVals.FeatSet
            Dim Vers As Version = ReadVals.VersObj

            If DEVINFO(Devtype).AllowVPH(FeatSet, Vers) = False Then
                Return True
            End If

            If Not ReadVals.MissingOnly Then
                DoRead = True
            Else
                ' On a missing-only pass the file is read only when no VoIP phone record exists
                ' for the MAC.
                DoRead = Not dbAccess.VoipPhone_Exists(MacNum)
            End If

            If DoRead Then
                If Not ReadMultiVoipPhone(ReadVals, Rec2, Rec1) Then
                    result = False
                ElseIf Rec2 Is Nothing Or Rec1 Is Nothing Then
                    result = False
                ElseIf ReadVals.ChangeDB Then
                    ' The phone record is stored first. The channel caller ID fields are updated
                    ' only if that add succeeded.
                    If result AndAlso Not dbAccess.VoipPhone_Add(Rec2) Then
                        result = False
                    End If
                    If result AndAlso Not dbAccess.Channels_SetCIDFields(Rec1) Then
                        result = False
                    End If
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Reads the SIP intercom forwarding entries through ReadMultiSIPIntercom and adds them. It
    ''' runs only on a full pass for devices with the SIPIntercomFwd feature.
    ''' </summary>
    Private Function ReadBaseSIPIntercom(ByRef ReadVals As clsReadVals) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim Recs As List(Of dbSIPIntercom) = Nothing

            ReadVals.NeedsUpdate = False

            If ReadVals.MissingOnly Then Return True

            Dim Devtype As Integer = ReadVals.DevType
            Dim FeatSet As FeatureSet = ReadVals.FeatSet
            Dim Vers As Version = ReadVals.VersObj

            If DEVINFO(Devtype).SIPIntercomFwd.HasFeature(FeatSet, Vers) = False Then
                Return True
            End If

            If Not ReadMultiSIPIntercom(ReadVals, Recs) Then
                result = False
            ElseIf ReadVals.ChangeDB Then
                If Not dbAccess.SIPIntercom_Add(Recs) Then
                    result = False
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Parses the factory file into a new dbFactory returned through FactoryVals. A file that
    ''' cannot be read gives False, and FactoryVals then holds only the defaults.
    ''' </summary>
    Private Function ReadMultiFactoryInfo(ByRef ReadVals As clsReadVals,
                                          ByRef FactoryVals As dbFactory) As Boolean
        Try
            Const ok As Boolean = True
            Dim result As Boolean = ok
            Dim Buf As String = ""
            Dim TempVal As String
            Dim ValueGotten As Boolean

            ' Defaults are set first. Optional keys below overwrite a default only when they carry
            ' a value, so an absent key keeps its default.
            FactoryVals = New dbFactory
            InitDefaults(FactoryVals)

            Dim LocFileName As String
            LocFileName = DataFiles.GetFileName(VoipFiles.Factory)
            LocFileName = GetFullPath(ReadVals, LocFileName, False)

            If Not ReadCompleteFile(LocFileName, Buf) Then
                result = False
            Else
                TempVal = GetItemValue(Buf, "macaddr")
                ' The MAC value is passed through FixMacForTool before it is stored, rather than
                ' kept as written in the file.
                FactoryVals.MacNum = FixMacForTool(TempVal)

                FactoryVals.Model = GetItemValue(Buf, "model")
                ' Val parses the leading number and CInt rounds it. For example "4" becomes 4,
                ' "4x" becomes 4, and non-numeric text becomes 0, so a bad count never throws.
                FactoryVals.Channels = CInt(Val(GetItemValue(Buf, "channels")))
                FactoryVals.InputChannels = CInt(Val(GetItemValue(Buf, "inputchannels")))
                FactoryVals.Inputs = CInt(Val(GetItemValue(Buf, "inputs")))
                FactoryVals.Relays = CInt(Val(GetItemValue(Buf, "relays")))
                FactoryVals.Flashers = CInt(Val(GetItemValue(Buf, "flashers")))
                FactoryVals.VirtRelays = CInt(Val(GetItemValue(Buf, "virtrelays")))
                FactoryVals.AuxInputs = CInt(Val(GetItemValue(Buf, "auxinputs")))
                FactoryVals.SerialPorts = CInt(Val(GetItemValue(Buf, "serialports")))

                ' ValueGotten reports whether the key was found. Both a found key and a non-blank
                ' value are needed to replace the default.
                TempVal = GetItemValue(Buf, "platform", ValueGotten)
                If ValueGotten AndAlso Not String.IsNullOrWhiteSpace(TempVal) Then
                    FactoryVals.PlatformTag = TempVal
                End If

                TempVal = GetItemValue(Buf, "platformversion", ValueGotten)
                If ValueGotten AndAlso Not String.IsNullOrWhiteSpace(TempVal) Then
                    FactoryVals.PlatformRev = TempVal
                End If

                TempVal = GetItemValue(Buf, "inputconfiguration", ValueGotten)
                If ValueGotten AndAlso Not String.IsNullOrWhiteSpace(TempVal) Then
                    ' The input configuration is taken only when AllDigits accepts the text;
                    ' otherwise the default stays.
                    If AllDigits(TempVal) Then
                        FactoryVals.InputConfig = CInt(Val(TempVal))
                    End If
                End If

                TempVal = GetItemValue(Buf, "firmware", ValueGotten)
                If ValueGotten AndAlso Not String.IsNullOrWhiteSpace(TempVal) Then
                    FactoryVals.FirmwareTag = TempVal
                End If

                TempVal = GetItemValue(Buf, "upgradescript", ValueGotten)
                ' HasScriptTag records that the key is present even when its value is blank.
                ' UpgradeScript is set only for a non-blank value.
                If ValueGotten Then
                    FactoryVals.HasScriptTag = True
                    If Not String.IsNullOrWhiteSpace(TempVal) Then
                        FactoryVals.UpgradeScript = TempVal
                    End If
                End If
            End If

            Return result
        Catch ex As Exception
            Dim result As Boolean = False
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function

    ' Read contents of version file to populate SshVersion
    Private Function ReadMultiSshVersion(ByRef ReadVals As clsReadVals) As String
        ' The result stays empty when the file is missing, cannot be read, is blank, or an
        ' exception occurs. Otherwise the file content is returned as read, without trimming.
        Dim result As String = String.Empty

        Dim ReadVal As String = String.Empty
        Dim FileName As String = String.Empty
        Try
            FileName = DataFiles.GetFileName(VoipFiles.SshVersion)
            FileName = GetFullPath(ReadVals, FileName, False)

            If File.Exists(FileName) Then
                If ReadCompleteFile(FileName, ReadVal) Then
                    If Not String.IsNullOrWhiteSpace(ReadVal) Then
                        result = ReadVal
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return result
    End Function

    ' Procedure to verify the TimeRev file
    '   the file contains a lot of timestamp entries for all files
    Private Function ReadMultiTimeRev(ByRef ReadVals As clsReadVals, ByRef TimeRev As String) As Boolean
        ' Returns True whether or not a valid line is found. Only an exception gives False, so
        ' callers must check TimeRev for an empty value.
        Dim result As Boolean = False

        Dim FileName As String
        Dim Reader As StreamReader = Nothing

        Try
            ' TimeRev is cleared first, so the caller sees an empty value unless a valid line is
            ' found.
            TimeRev = ""
            result = True

            FileName = DataFiles.GetFileName(VoipFiles.VipRunStp)
            FileName = GetFullPath(ReadVals, FileName, False)

            Dim FoundIt As Boolean = False
            If File.Exists(FileName) Then
                Reader = File.OpenText(FileName)

                Dim LineIn As String

                ' Only the first non-blank line is examined. FoundIt stops the loop at that line
                ' even when the line fails the checks below.
                Do Until FoundIt = True Or Reader.Peek = -1

                    LineIn = Reader.ReadLine()

                    LineIn = Trim(LineIn)
                    If LineIn.Length > 0 Then
                        FoundIt = True

                        If AllVersionChars(LineIn) Then
                            ' The line must pass AllVersionChars, be at least three characters
                            ' long, contain a dot, and neither start nor end with one.
                            If LineIn.Length >= 3 AndAlso LineIn.Contains(".") AndAlso LineIn.StartsWith(".") = False _
                                AndAlso LineIn.EndsWith(".") = False Then
                                ' this is probably a line of timestamps
                                '   check for valid format along the way
                                Dim VerParts As String()
                                Dim ThisChar As String
                                ' Example: "12.34.56" splits into three non-empty parts and is
                                ' accepted. "12..34" yields an empty middle part, the loop exits
                                ' early, and TimeRev stays empty.
                                VerParts = Split(LineIn, ".")
                                If VerParts.Length >= 2 Then
                                    Dim Lastpart As Integer = VerParts.Length - 1
                                    For i As Integer = 0 To Lastpart
                                        ThisChar = VerParts(i)
                                        If ThisChar.Length = 0 Then
                                            Exit For
                                        End If
                                        If ThisChar.Contains(".") Then
                                            Exit For
                                        End If
                                        ' TimeRev is set only once every part has passed, which is
                                        ' when the loop reaches the last index.
                                        If i = Lastpart Then
                                            ' if here, then prepare to export the TimeRev
                                            TimeRev = LineIn
                                        End If
                                    Next i
                                End If
                            End If
                        End If
                    End If

                Loop

                Reader.Close()
                ' Clearing the reference after a normal close keeps the Finally block from closing
                ' it a second time.
                Reader = Nothing

            End If

            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = False
            Return result
        Finally
            ' Closes the reader when an exception interrupted the read before the normal close.
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If
        End Try
    End Function

End Class
