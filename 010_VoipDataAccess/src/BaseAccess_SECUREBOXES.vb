Imports System.Data.Common

Imports VoipDataAccess.DataItems

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Public Routines"
    ''' <summary>
    ''' Adds, refreshes or removes SECUREBOXES rows to follow BOXES, for the SingleMac device only
    ''' or for all devices when SingleMac is blank. Returns False if the security setting cannot be
    ''' read or a database step throws. Otherwise it returns True, including when security is off.
    ''' </summary>
    Private Function SecureBoxes_Synchronize(SingleMac As String, _
                                             FeatSets As Dictionary(Of String, VoipDeviceInfo.FeatureSet)) As Boolean
        'This routine updates the secureboxes table w/records from the boxes table
        'The intent is so if a new software update adds security support to a device, then this routine will keep up
        Try
            SecureBoxes_Synchronize = True

            'Exit if we failed to properly retrieve the secure keys
            Dim bUseSecurity As Boolean
            If SecureSystem_GetUseSecurity(bUseSecurity) = False Then Return False

            'This routine is only valid in secure operation mode
            If bUseSecurity = False Then Return True

            Dim AdapterDtBox As DbDataAdapter
            Dim AdapterDtSBox As DbDataAdapter
            Dim sSQL As String
            Dim ChangeBoxes As Boolean
            Dim ChangeSBoxes As Boolean

            ChangeBoxes = False
            ChangeSBoxes = False

            '----------------------------------------------------
            'Grab our entire Boxes table. Will be updating here
            If String.IsNullOrWhiteSpace(SingleMac) Then
                sSQL = "SELECT * FROM BOXES ORDER BY MacNum"
            Else
                sSQL = "SELECT * FROM BOXES WHERE (MacNum='" & DataSupport.FixString(SingleMac) & "')"
            End If

            Using DtBox As New DataTable("BOXES")
                AdapterDtBox = GetDbDataAdapter(sSQL)
                Using AdapterDtBox
                    AdapterDtBox.FillSchema(DtBox, SchemaType.Source)
                    AdapterDtBox.Fill(DtBox)

                    ' With no matching BOXES rows nothing is read or written and the result stays
                    ' True. SECUREBOXES rows whose MacNum has no BOXES row are never removed here,
                    ' because the loop is driven by BOXES.
                    If DtBox.Rows.Count > 0 Then
                        '----------------------------------------------------
                        Dim SecureStamp As String = Build_SecureStamp()

                        'Grab our entire SecureBoxes table. Will be adding records or updating here
                        If String.IsNullOrWhiteSpace(SingleMac) Then
                            sSQL = "SELECT * FROM SECUREBOXES ORDER BY MacNum"
                        Else
                            sSQL = "SELECT * FROM SECUREBOXES WHERE (MacNum='" & DataSupport.FixString(SingleMac) & "')"
                        End If

                        Using DtSBox As New DataTable("SECUREBOXES")
                            AdapterDtSBox = GetDbDataAdapter(sSQL)
                            Using AdapterDtSBox
                                AdapterDtSBox.FillSchema(DtSBox, SchemaType.Source)
                                AdapterDtSBox.Fill(DtSBox)

                                Dim drBox As DataRow
                                For Each drBox In DtBox.Rows
                                    Dim MyFeatureSet As VoipDeviceInfo.FeatureSet = Nothing
                                    Dim InsertSBoxRec As Boolean = False
                                    Dim DeleteSBoxRec As Boolean = False

                                    'Determine if we already have this line added to the SECUREBOXES table
                                    'If not, then need to add it if the device type supports security
                                    Dim drSBox As DataRow
                                    Dim drSBoxes() As DataRow

                                    Dim MacNum As String = drBox.Item("MacNum")
                                    Dim BoxName As String = drBox.Item("BoxName")
                                    Dim DevType As Integer = drBox.Item("DevType")
                                    Dim ScanState As Integer = drBox.Item("ScanState")
                                    Dim FirmwareMajor As Integer = drBox.Item("SoftwareMajor")
                                    Dim FirmwareMinor As Integer = drBox.Item("SoftwareMinor")
                                    Dim FirmwareBuild As Integer = drBox.Item("SoftwareBuild")
                                    Dim WasVerified As Boolean = drBox.Item("WasVerified")
                                    Dim SoftVers As Version = Boxes_BuildSoftVers(drBox)

                                    ' FeatSets may be Nothing or may lack this MacNum. In either
                                    ' case HasSecurity receives Nothing as the feature set.
                                    If FeatSets IsNot Nothing Then
                                        'Check dict for key to avoid exception when adding a device (PBX user)
                                        If FeatSets.ContainsKey(MacNum) Then MyFeatureSet = FeatSets(MacNum)
                                    End If

                                    'See if we already have this device added to our SECUREBOXES table
                                    drSBoxes = Nothing
                                    sSQL = "MacNum='" & DataSupport.FixString(MacNum) & "'"
                                    drSBoxes = DtSBox.Select(sSQL)
                                    If drSBoxes.Length = 0 Then
                                        ' A new SECUREBOXES row is created only for a device with
                                        ' ScanState StateLoaded whose DEVINFO entry's HasSecurity
                                        ' returns True.
                                        If ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded _
                                            AndAlso DEVINFO(DevType).HasSecurity(MyFeatureSet, SoftVers) Then
                                            'Add the device to the SECUREBOXES table
                                            drSBox = DtSBox.NewRow
                                            drSBox.Item("MacNum") = MacNum
                                            drSBox.Item("BoxName") = BoxName
                                            drSBox.Item("DevType") = DevType
                                            drSBox.Item("SoftwareMajor") = FirmwareMajor
                                            drSBox.Item("SoftwareMinor") = FirmwareMinor
                                            drSBox.Item("SoftwareBuild") = FirmwareBuild
                                            ' Every row inserted in one call gets the same stamp,
                                            ' built once before the loop. ActiveStamp starts
                                            ' empty.
                                            drSBox.Item("SecureStamp") = SecureStamp
                                            drSBox.Item("ActiveStamp") = ""
                                            DtSBox.Rows.Add(drSBox)
                                            ChangeSBoxes = True  '#### Mark to insert the devtype into the secureboxes table ####
                                        End If
                                    Else
                                        ' Only the first match for the MacNum is used.
                                        drSBox = drSBoxes(0)

                                        ' An existing row is deleted only when HasSecurity returns
                                        ' False and either the device has ScanState StateLoaded and
                                        ' was verified, or it is a sample device. Otherwise the row is
                                        ' kept and refreshed.
                                        If DEVINFO(DevType).HasSecurity(MyFeatureSet, SoftVers) = False Then
                                            If (ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded And WasVerified = True) OrElse
                                                VoipDeviceInfo.DeviceInfo.IsSampleDevice(MacNum) Then
                                                DeleteSBoxRec = True  '#### Mark to delete the devtype from the secureboxes table ####
                                            End If
                                        End If

                                        If DeleteSBoxRec = True Then
                                            'Delete this SECUREBOXES line
                                            drSBox.Delete()
                                            ChangeSBoxes = True  '#### Mark that we had altered a record in the secureboxes table ####

                                            ' The flag is written only when it is not already set,
                                            ' so BOXES is saved only if at least one flag changed
                                            ' here.
                                            If Not drBox.Item("UpdateRequired") Then
                                                'If there is no UpdateRequired flag set, then set it here
                                                drBox.Item("UpdateRequired") = True  '#### Mark that we need to write the update required flag ####
                                                ChangeBoxes = True
                                            End If
                                        Else
                                            'Boxname, devtype or fw version in case it was changed
                                            If drSBox.Item("DevType") <> DevType _
                                                Or drSBox.Item("SoftwareMajor") <> FirmwareMajor _
                                                Or drSBox.Item("SoftwareMinor") <> FirmwareMinor _
                                                Or drSBox.Item("SoftwareBuild") <> FirmwareBuild _
                                                Or StrComp(drSBox.Item("BoxName"), BoxName, CompareMethod.Binary) <> 0 _
                                                Then
                                                drSBox.Item("BoxName") = BoxName
                                                drSBox.Item("DevType") = DevType
                                                drSBox.Item("SoftwareMajor") = FirmwareMajor
                                                drSBox.Item("SoftwareMinor") = FirmwareMinor
                                                drSBox.Item("SoftwareBuild") = FirmwareBuild
                                                ChangeSBoxes = True  '#### Mark that we had altered a record in the secureboxes table ####
                                            End If
                                            'SecureStamp if it's the same device type but was not set / NULL after an upgrade
                                            InsertSBoxRec = IsDBNull(drSBox.Item("SecureStamp")) OrElse String.IsNullOrEmpty(CStr(drSBox.Item("SecureStamp")))
                                            If InsertSBoxRec = True Then
                                                drSBox.Item("SecureStamp") = SecureStamp
                                                ChangeSBoxes = True  '#### Mark that we had altered a record in the secureboxes table ####
                                            End If
                                        End If
                                    End If
                                Next

                                'Commit all of our changes out on the disk
                                If ChangeSBoxes Then
                                    ' Rows may have been added, modified or deleted, so all three
                                    ' commands are built.
                                    Using BuilderDtSBox As DbCommandBuilder = GetDbCommandBuilder(AdapterDtSBox)
                                        AdapterDtSBox.InsertCommand = BuilderDtSBox.GetInsertCommand()
                                        AdapterDtSBox.UpdateCommand = BuilderDtSBox.GetUpdateCommand()
                                        AdapterDtSBox.DeleteCommand = BuilderDtSBox.GetDeleteCommand()
                                        ' SECUREBOXES is saved before BOXES. An exception in the
                                        ' BOXES write leaves the SECUREBOXES changes already
                                        ' stored, while the call returns False.
                                        PerformUpdate(AdapterDtSBox, DtSBox)
                                    End Using
                                End If
                                If ChangeBoxes Then
                                    Using BuilderDtBox As DbCommandBuilder = GetDbCommandBuilder(AdapterDtBox)
                                        ' BOXES rows are only modified here, so an update command
                                        ' is enough.
                                        AdapterDtBox.UpdateCommand = BuilderDtBox.GetUpdateCommand()
                                        PerformUpdate(AdapterDtBox, DtBox)
                                    End Using
                                End If
                            End Using
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
            'Do not process DtBox or DtSBox here because the transaction failed. We will try to recover
            'by redoing this routine upon startup or configurable option is set to program again.
        End Try
    End Function

#End Region
#Region " SecureChannelMaps Table"
    ''' <summary>
    ''' Makes the destination mac/channel maps match the source. Missing maps are inserted,
    ''' differing maps are overwritten, and destination maps whose MapNum is absent from the source
    ''' are deleted. An empty source clears the destination. RecsChanged reports whether anything
    ''' was written.
    ''' </summary>
    Public Function SecureChannelMaps_Copy(SourceMac As String, SourceChannel As Integer, _
                                           DestMac As String, DestChannel As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim bRetVal As Boolean = True
            Dim iMapNum As Integer
            Dim srcMap As ULong
            Dim drSrc As DataRow
            Dim drDest As DataRow
            Dim drDests() As DataRow

            'Initialize the arguments
            RecsChanged = False

            Dim Sources As New HashSet(Of Integer)

            'Get all of the SOURCE record information
            Dim sSQL As String = "SELECT * FROM SECURECHANNELMAPS WHERE " & _
                   "(MacNum='" & DataSupport.FixString(SourceMac) & "') AND " & _
                   "(Channel=" & SourceChannel & ") " & _
                   "ORDER BY MapNum"
            Using dtSources As New DataTable("SOURCEMAPS")
                Using adapSrc As DbDataAdapter = GetDbDataAdapter(sSQL)
                    adapSrc.FillSchema(dtSources, SchemaType.Source)
                    adapSrc.Fill(dtSources)

                    sSQL = "SELECT * FROM SECURECHANNELMAPS WHERE " & _
                           "(MacNum='" & DataSupport.FixString(DestMac) & "') AND " & _
                           "(Channel=" & DestChannel & ") " & _
                           "ORDER BY MapNum"
                    Using dtDests As New DataTable("DESTMAPS")
                        Using adapDest As DbDataAdapter = GetDbDataAdapter(sSQL)
                            adapDest.FillSchema(dtDests, SchemaType.Source)
                            adapDest.Fill(dtDests)

                            For Each drSrc In dtSources.Rows
                                iMapNum = drSrc.Item("MapNum")
                                srcMap = Security_ReadMap(drSrc)

                                'Mark this record as one we must write out on the disk
                                Sources.Add(iMapNum)

                                'Determine if this SecureID exists in the destination table
                                drDests = Nothing
                                ' dtDests holds only the destination mac/channel, so MapNum alone
                                ' picks the row.
                                sSQL = "MapNum=" & iMapNum
                                drDests = dtDests.Select(sSQL)
                                If drDests.Length = 0 Then
                                    'Add the record
                                    drDest = dtDests.NewRow

                                    drDest.Item("MacNum") = DestMac
                                    drDest.Item("Channel") = DestChannel
                                    drDest.Item("MapNum") = iMapNum
                                    Security_WriteMap(drDest, srcMap)

                                    dtDests.Rows.Add(drDest)  '#### Mark record to insert record ####
                                    RecsChanged = True
                                Else
                                    drDest = drDests(0)
                                    'Update the record only if the maps changed
                                    If Security_ReadMap(drDest) <> srcMap Then
                                        Security_WriteMap(drDest, srcMap)  '#### Mark record to update record ####
                                        RecsChanged = True
                                    End If
                                End If
                            Next

                            'Get rid of all of the records that shouldn't be in the destination table
                            For Each drDest In dtDests.Rows
                                ' Only rows still Unchanged are examined. Added and modified rows
                                ' already carry a source MapNum. Delete on an Unchanged row only
                                ' marks it Deleted, so the row stays in the collection and the For
                                ' Each can go on. Deleting an Added row would remove it during the
                                ' loop.
                                If drDest.RowState <> DataRowState.Unchanged Then Continue For

                                iMapNum = drDest.Item("MapNum")
                                'Get rid of this record when it is not in the source table
                                If Sources.Contains(iMapNum) = False Then
                                    'Delete the DEST record
                                    drDest.Delete()
                                    RecsChanged = True
                                End If
                            Next

                            'Commit all of our changes out on the disk
                            If RecsChanged Then
                                Using BuilderDtDest As DbCommandBuilder = GetDbCommandBuilder(adapDest)
                                    adapDest.InsertCommand = BuilderDtDest.GetInsertCommand()
                                    adapDest.UpdateCommand = BuilderDtDest.GetUpdateCommand()
                                    adapDest.DeleteCommand = BuilderDtDest.GetDeleteCommand()
                                    ' The DestMac stamp is refreshed only after the maps are
                                    ' written. If that refresh fails, the result is False even
                                    ' though the new maps are already stored.
                                    PerformUpdate(adapDest, dtDests)
                                End Using

                                'Update the SECUREBOXES table since the SecureStamp changed
                                If SecureBoxes_SetSecureStamp(DestMac) = False Then bRetVal = False
                            End If
                        End Using
                    End Using
                End Using
            End Using
            Return bRetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Copies one permission bit to another across every mac/channel. For each row in the source
    ''' ID's map, the destination ID's bit is set or cleared to match. Each mac whose bit changed
    ''' gets its secure stamp refreshed.
    ''' </summary>
    Public Function SecureChannelMaps_Copy(SrcSecureID As Integer, DestSecureID As Integer, _
                                           ByRef RecsChanged As Boolean) As Boolean

        Try
            Dim bRetVal As Boolean = True
            Dim srcMacNum As String
            Dim srcChannel As Integer
            Dim srcKey As String
            Dim srcValue As ULong
            Dim srcBitMask As ULong
            Dim destMap As ULong
            Dim destMapNew As ULong
            Dim destBitMask As ULong
            Dim drSrc As DataRow
            Dim drDest As DataRow
            Dim drDests() As DataRow
            Dim DialNow As Boolean
            Dim AddSource As Boolean

            'Initialize the arguments
            RecsChanged = False

            'Keep track of which records we must update in the destination map
            Dim Dests As New HashSet(Of String)
            Dim Sources As New HashSet(Of String)

            'Determine the source bitmap
            Dim iSrcMap As Integer = SrcSecureID \ 64
            ' A SecureID splits into a map number and a bit within that 64-bit map. Example:
            ' SecureID 130 gives map 2, bit 2, mask 4.
            Dim iSrcBit As Integer = SrcSecureID Mod 64

            ' 2 ^ 63 is exact as a Double and fits in a ULong, so the mask is exact for every bit
            ' from 0 to 63.
            srcBitMask = CULng(2 ^ CDbl(iSrcBit))

            'Get all of the source recordset
            Dim sSQL As String = "SELECT * FROM SECURECHANNELMAPS WHERE (MapNum=" & iSrcMap & ") ORDER BY MacNum, Channel"
            Using drSources As New DataTable("SOURCEMAPS")
                Using adapSrc As DbDataAdapter = GetDbDataAdapter(sSQL)
                    adapSrc.FillSchema(drSources, SchemaType.Source)
                    adapSrc.Fill(drSources)

                    'Determine the destination map
                    Dim iDestMap As Integer = DestSecureID \ 64
                    Dim iDestBit As Integer = DestSecureID Mod 64
                    destBitMask = CULng(2 ^ CDbl(iDestBit))

                    'Get all of the destination records
                    sSQL = "SELECT * FROM SECURECHANNELMAPS WHERE (MapNum=" & iDestMap & ") ORDER BY MacNum, Channel"
                    Using drDestinations As New DataTable("DESTMAPS")
                        Using adapDest As DbDataAdapter = GetDbDataAdapter(sSQL)
                            adapDest.FillSchema(drDestinations, SchemaType.Source)
                            adapDest.Fill(drDestinations)

                            ' Source and destination are separate tables even when both IDs fall
                            ' in the same map. Each source bit is therefore read from the values
                            ' loaded before any change.
                            For Each drSrc In drSources.Rows
                                AddSource = False

                                srcMacNum = CStr(drSrc.Item("MacNum"))
                                srcChannel = CInt(drSrc.Item("Channel"))
                                srcKey = srcMacNum & ";" & srcChannel

                                'Determine if we will dial
                                srcValue = Security_ReadMap(drSrc)
                                ' Any nonzero And result means the source bit is set.
                                DialNow = ((srcValue And srcBitMask) > 0)
                                Sources.Add(srcKey)

                                drDests = Nothing
                                sSQL = "(MacNum='" & DataSupport.FixString(srcMacNum) & "') AND " & _
                                       "(Channel=" & srcChannel & ")"
                                drDests = drDestinations.Select(sSQL)
                                If drDests.Length = 0 Then
                                    destMap = 0
                                    ' A mac/channel with no row in the destination map gets a new
                                    ' row starting from zero. AddSource forces that row to be
                                    ' written even when the bit stays clear, so every source
                                    ' mac/channel ends with a destination row.
                                    AddSource = True
                                    'Update this value in the source after inserting the row
                                    drDest = drDestinations.NewRow
                                    drDest.Item("MacNum") = srcMacNum
                                    drDest.Item("Channel") = srcChannel
                                    drDest.Item("MapNum") = iDestMap
                                Else
                                    drDest = drDests(0)
                                    destMap = Security_ReadMap(drDest)
                                End If

                                If DialNow Then
                                    destMapNew = (destMap Or destBitMask)
                                Else
                                    ' Subtracting a one-bit mask from ULong.MaxValue leaves every
                                    ' other bit set, so the And clears only the destination bit.
                                    ' Example: mask 4 gives ...FFFB.
                                    destMapNew = (destMap And (ULong.MaxValue - destBitMask))
                                End If

                                'We are going to update the drDest value so it can be added to the updates
                                If AddSource Or destMap <> destMapNew Then
                                    Security_WriteMap(drDest, destMapNew)
                                    RecsChanged = True

                                    'Mark this record as one we must update the securestamp
                                    If Dests.Contains(srcMacNum) = False Then Dests.Add(srcMacNum)
                                End If

                                'A add is a must because we know for sure it is a NEW record
                                If AddSource Then drDestinations.Rows.Add(drDest)
                            Next

                            'Remove any source records in the destinations that are not in the sources
                            For Each drDest In drDestinations.Rows
                                'Modified recs have already been dealt with
                                If drDest.RowState <> DataRowState.Unchanged Then Continue For
                                'Ignore records we are supposed to dial
                                srcMacNum = CStr(drDest.Item("MacNum"))
                                srcChannel = CInt(drDest.Item("Channel"))
                                srcKey = srcMacNum & ";" & srcChannel

                                ' These rows have no row in the source map, which counts as a
                                ' clear source bit, so the destination bit is cleared.
                                If Sources.Contains(srcKey) = False Then
                                    'Determine the value of the destination map
                                    destMap = Security_ReadMap(drDest)
                                    destMapNew = (destMap And (ULong.MaxValue - destBitMask))

                                    If destMap <> destMapNew Then
                                        Security_WriteMap(drDest, destMapNew)
                                        RecsChanged = True

                                        'Mark this record as one we must update the securestamp
                                        If Dests.Contains(srcMacNum) = False Then Dests.Add(srcMacNum)
                                    End If
                                End If
                            Next

                            If RecsChanged Then
                                Using BuilderDtDest As DbCommandBuilder = GetDbCommandBuilder(adapDest)
                                    ' No rows are deleted in this routine, so only insert and
                                    ' update commands are built.
                                    adapDest.InsertCommand = BuilderDtDest.GetInsertCommand()
                                    adapDest.UpdateCommand = BuilderDtDest.GetUpdateCommand()
                                    PerformUpdate(adapDest, drDestinations)
                                End Using

                                ' Stamps are refreshed only for macs whose destination bit
                                ' changed, and only after the write. A refresh failure returns
                                ' False with the maps already stored.
                                If SecureBoxes_SetSecureStamp(Dests) = False Then bRetVal = False
                            End If
                        End Using
                    End Using
                End Using
            End Using
            Return bRetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Lists every SecureID allowed to dial on this mac/channel, keyed by SecureID. Each set bit b
    ''' in map m becomes SecureID m * 64 + b.
    ''' </summary>
    Public Function SecureChannelMaps_GetPermByChannel(MacNum As String, Channel As Integer, _
                                                       ByRef PermRecs As Dictionary(Of Integer, dbPermChannel)) As Boolean

        Dim bRetVal As Boolean = False
        Dim sSQL As String
        Dim iSecureID As Integer
        Dim iMapNum As Integer
        Dim iLoop As Integer
        Dim Value As ULong
        Dim BitMask As ULong
        Dim newRec As dbPermChannel

        Try
            ' The caller's reference is replaced with a new dictionary. After an exception it
            ' holds the records added so far, while the call returns False.
            PermRecs = New Dictionary(Of Integer, dbPermChannel)

            'SECURECHANNELMAPS
            sSQL = "SELECT * FROM SECURECHANNELMAPS WHERE " & _
                   "((HighMap > 0) OR (LowMap > 0)) AND " & _
                   "(MacNum='" & DataSupport.FixString(MacNum) & "') AND " & _
                   "(Channel=" & Channel & ") ORDER BY MapNum"
            ' Only rows with HighMap or LowMap above zero are read, so maps without any permission
            ' are skipped.
            Using MyDT As DataTable = FillDataTable("SECURECHANNELMAPS", sSQL)
                Dim dr As DataRow
                For Each dr In MyDT.Rows
                    iMapNum = dr.Item("MapNum")
                    Value = Security_ReadMap(dr)

                    For iLoop = 0 To 63
                        BitMask = CULng(2 ^ iLoop)
                        ' The ULong And result converts to Boolean, so any set bit reads as True.
                        If (Value And BitMask) Then

                            ' Example: map 1, bit 5 gives SecureID 69.
                            iSecureID = (iMapNum * 64) + iLoop

                            'Add this record to our return object array
                            newRec = New dbPermChannel

                            newRec.MacNum = MacNum
                            newRec.Channel = Channel
                            newRec.SecureID = iSecureID
                            newRec.DialAllowed = True

                            ' Two rows with the same MapNum would repeat a SecureID. Add then
                            ' throws, and the call returns False.
                            PermRecs.Add(iSecureID, newRec)
                        End If
                    Next
                Next

                bRetVal = True
            End Using
            Return bRetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bRetVal

        End Try
    End Function

    ''' <summary>
    ''' Lists every mac/channel allowed to dial the given SecureID, keyed by "MacNum;Channel".
    ''' </summary>
    Public Function SecureChannelMaps_GetPermByID(SecureID As Integer, _
                                                  ByRef PermRecs As Dictionary(Of String, dbPermChannel)) As Boolean
        Dim bRetVal As Boolean = False
        Dim sSQL As String
        Dim iMapNum As Integer
        Dim iMapBit As Integer
        Dim BitMask As ULong
        Dim Key As String
        Dim MacNum As String
        Dim Channel As Integer
        Dim newRec As dbPermChannel

        Try
            PermRecs = New Dictionary(Of String, dbPermChannel)

            ' A SecureID of zero or below returns False with an empty dictionary, so bit 0 of map
            ' 0 is never reported.
            If SecureID <= 0 Then Return bRetVal

            'Determine the source bitmap
            iMapNum = SecureID \ 64
            iMapBit = SecureID Mod 64

            'Get all of the source recordset
            sSQL = "SELECT * FROM SECURECHANNELMAPS WHERE " & _
                "((HighMap > 0) OR (LowMap > 0)) AND " & _
                "(MapNum=" & iMapNum & ") ORDER BY MacNum, Channel"
            Using MyDT As DataTable = FillDataTable("SECURECHANNELMAPS", sSQL)
                Dim dr As DataRow
                For Each dr In MyDT.Rows
                    Dim Value As ULong
                    Value = Security_ReadMap(dr)
                    BitMask = CULng(2 ^ iMapBit)
                    If Value And BitMask Then
                        MacNum = dr.Item("MacNum")
                        Channel = dr.Item("Channel")
                        Key = MacNum & ";" & Channel

                        'Add this record to our return object array
                        newRec = New dbPermChannel
                        newRec.MacNum = MacNum
                        newRec.Channel = Channel
                        newRec.SecureID = SecureID
                        newRec.DialAllowed = True

                        PermRecs.Add(Key, newRec)
                    End If
                Next
                bRetVal = True
            End Using
            Return bRetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bRetVal

        End Try
    End Function

    ''' <summary>
    ''' Fills SecureMaps with one value per MapNum, from 0 to NumSecureMaps - 1, for this
    ''' mac/channel. Example: NumSecureMaps 4 covers SecureIDs 0 to 255. A count of zero or below
    ''' returns False and leaves SecureMaps as Nothing.
    ''' </summary>
    Public Function SecureChannelMaps_GetMaps(MacNum As String, Channel As Integer, NumSecureMaps As Integer, _
                                              ByRef SecureMaps() As ULong) As Boolean
        Try
            Dim bRetVal As Boolean = True
            Dim sSQL As String
            Dim iMapNum As Integer
            Dim MyValue As ULong

            'Initialize the argument values
            SecureMaps = Nothing

            'Quit now if zero maps
            If NumSecureMaps <= 0 Then Return False

            ' Every element starts at zero, so a map with no row reads as no permissions.
            ReDim SecureMaps(NumSecureMaps - 1)

            'Grab our entire table for this box
            sSQL = "SELECT * FROM SECURECHANNELMAPS WHERE " & _
                   "(MacNum='" & DataSupport.FixString(MacNum) & "') AND " & _
                   "(Channel=" & Channel & ") " & _
                   "ORDER BY MapNum"

            Using MyDT As DataTable = FillDataTable("SECURECHANNELMAPS", sSQL)

                Dim dr As DataRow
                For Each dr In MyDT.Rows
                    iMapNum = dr.Item("MapNum")
                    MyValue = Security_ReadMap(dr)
                    ' Rows whose MapNum falls outside the array are ignored.
                    If iMapNum >= 0 And iMapNum <= (NumSecureMaps - 1) Then
                        SecureMaps(iMapNum) = MyValue
                    End If
                Next
            End Using
            Return bRetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Sets or clears one bit per record in this mac/channel's maps, according to DialAllowed.
    ''' Records for another mac or channel, or with a SecureID of zero or below, are skipped. For a
    ''' repeated SecureID the last record wins. An empty or Nothing list returns True without
    ''' touching the database. MapsAdded reports whether a new map row was created.
    ''' </summary>
    Public Function SecureChannelMaps_SetPermByChannel(MacNum As String, Channel As Integer, _
                                                       PermRecs As List(Of dbPermChannel), _
                                                       ByRef MapsAdded As Boolean) As Boolean
        Try
            'Initialize the return value
            Dim bRetVal As Boolean = True
            MapsAdded = False

            Dim i As Integer
            Dim sSQL As String
            Dim iRecMacNum As String
            Dim iRecChannel As Integer
            Dim iSecureID As Integer
            Dim iMapNum As Integer
            Dim iMapBit As Integer
            Dim oldValue As ULong
            Dim newValue As ULong
            Dim BitMask As ULong
            Dim UpdateMap As Boolean
            Dim UpdateBoxes As Boolean = False
            Dim DialNow As Boolean

            'Optimize out SQL calls if nothing to do
            If PermRecs Is Nothing OrElse PermRecs.Count <= 0 Then Return bRetVal

            'Grab our entire table for this box
            sSQL = "SELECT * FROM SECURECHANNELMAPS WHERE " & _
                   "(MacNum='" & DataSupport.FixString(MacNum) & "') AND " & _
                   "(Channel=" & Channel & ") " & _
                   "ORDER BY MapNum"

            Using dtList As New DataTable("SECURECHANNELMAPS")
                Using MyAdapterPerm As DbDataAdapter = GetDbDataAdapter(sSQL)
                    MyAdapterPerm.FillSchema(dtList, SchemaType.Source)
                    MyAdapterPerm.Fill(dtList)

                    Dim dr As DataRow
                    For i = 0 To PermRecs.Count - 1
                        UpdateMap = False
                        iRecMacNum = PermRecs.Item(i).MacNum
                        iRecChannel = PermRecs.Item(i).Channel
                        iSecureID = PermRecs.Item(i).SecureID

                        'Only update this record when it matches our box and channel
                        If iRecMacNum <> MacNum Or iRecChannel <> Channel Or iSecureID <= 0 Then Continue For

                        'Grab our map and bit numbers
                        iMapNum = iSecureID \ 64
                        iMapBit = iSecureID Mod 64
                        BitMask = CULng(2 ^ iMapBit)

                        Dim drPerms() As DataRow
                        drPerms = Nothing
                        sSQL = "MapNum=" & iMapNum
                        drPerms = dtList.Select(sSQL)
                        If drPerms.Length = 0 Then
                            'Add the record
                            oldValue = 0
                            UpdateMap = True
                            MapsAdded = True

                            dr = dtList.NewRow
                            dr.Item("MacNum") = MacNum
                            dr.Item("Channel") = Channel
                            dr.Item("MapNum") = iMapNum
                        Else
                            'Update the record
                            dr = drPerms(0)
                            oldValue = Security_ReadMap(dr)
                        End If

                        'Mark if we will dial this value
                        DialNow = PermRecs.Item(i).DialAllowed

                        If DialNow Then
                            newValue = (oldValue Or BitMask)
                        Else
                            newValue = (oldValue And (ULong.MaxValue - BitMask))
                        End If

                        ' A newly created row is always written, even when DialAllowed is False
                        ' and the map stays zero.
                        If UpdateMap Or oldValue <> newValue Then
                            Security_WriteMap(dr, newValue)
                            UpdateBoxes = True
                        End If

                        ' The new row is added inside the loop so that a later record for the same
                        ' MapNum finds it through Select, which includes Added rows. Without this,
                        ' a second row would be created for that map.
                        If UpdateMap Then dtList.Rows.Add(dr)
                    Next

                    'Update all of our records in this table
                    If UpdateBoxes Then
                        Using BuilderDtList As DbCommandBuilder = GetDbCommandBuilder(MyAdapterPerm)
                            MyAdapterPerm.InsertCommand = BuilderDtList.GetInsertCommand()
                            ' No rows are deleted here, so only insert and update commands are
                            ' built.
                            MyAdapterPerm.UpdateCommand = BuilderDtList.GetUpdateCommand()
                            ' The mac's stamp is refreshed only after this write. A refresh
                            ' failure returns False with the maps already stored.
                            PerformUpdate(MyAdapterPerm, dtList)
                        End Using

                        'Update the SECUREBOXES table since the SecureStamp changed
                        If SecureBoxes_SetSecureStamp(MacNum) = False Then bRetVal = False
                    End If
                End Using
            End Using
            Return bRetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function
#End Region
End Class
