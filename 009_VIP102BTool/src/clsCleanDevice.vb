Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.Linq
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

''' <summary>
''' Class to handle cleaning of VIP102BDev data
''' </summary>
''' <remarks></remarks>
Class clsCleanDevice

    ''' <summary>
    ''' Fix any databse values for the specified device that do not match current version or device class
    ''' </summary>
    ''' <param name="MacNum">ID of box to check</param>
    ''' <param name="VersOld">Version to check against</param>
    ''' <param name="RemovedFeatures">Features removed during current update or nothing if not updating</param>
    ''' <param name="WasChanged">Returns True if values were modified</param>
    ''' <returns>Returns True if successful, False if error</returns>
    ''' <remarks></remarks>
    Public Function CleanDevice(MacNum As String, VersOld As Version, RemovedFeatures As HashSet(Of DeviceEnums.FeatureTypes), ByRef WasChanged As Boolean) As Boolean

        'Set default return value to True when WasChanged is not adjusted
        Const Default_ReturnValueIfOK As Boolean = True

        ' Each cleanup step below runs only while every earlier step has succeeded. The first
        ' failure skips all remaining steps and makes the function return False, while changes
        ' already written by earlier steps stay in the database. WasChanged is True if any
        ' step that ran reported a change.
        Try
            Dim DevType As Integer
            Dim NumChannels As Integer
            Dim NewVers As Version = Nothing
            Dim FeatSet As FeatureSet = Nothing
            Dim CurDev As dbBox = Nothing
            ' ReturnValueIfOK is the gate tested before every step and is the value finally
            ' returned. The CleanDevice assignment below is replaced by the Return at the end.
            Dim ReturnValueIfOK As Boolean = Default_ReturnValueIfOK
            Dim Changed As Boolean

            'Init default return values
            CleanDevice = Default_ReturnValueIfOK
            WasChanged = False

            'Get current db values for device
            If (ReturnValueIfOK = True) Then
                ' CurDev is read further down for InputChannels, Inputs, Relays, VirtRelays,
                ' AuxInputs, SerialPorts and Flashers. Every one of those reads sits in a step
                ' that runs only after this lookup reported success.
                If (dbAccess.Boxes_GetItem(CurDev, MacNum) = False) Then
                    ReturnValueIfOK = False

                Else
                    With CurDev
                        ' DevType indexes DEVINFO for every support test below. NewVers is the
                        ' version stored on the box, and all HasFeature checks use it; VersOld
                        ' is consulted only by CleanInformaCast.
                        DevType = .DevType
                        NumChannels = .Channels
                        NewVers = .GetVersion()
                    End With
                End If
            End If

            'Get the feature set for the device (needed by many of the Clean functions)
            If (ReturnValueIfOK = True) Then
                ' FeatSet is passed unchanged to most steps. If this lookup fails, no cleanup
                ' step runs at all.
                If (dbAccess.Features_GetDeviceSet(FeatSet, MacNum, Nothing, False) = False) Then
                    ReturnValueIfOK = False
                End If
            End If

            '--------------------------------------------------------------------------------------------
            'NOTE: Incorporate device specific adjustment functions here and add them above the call to
            'general tests that are done for all devices - this allows device specific fixes to be during
            'standard dependency testing rather than a seperate pass
            '--------------------------------------------------------------------------------------------

            If (ReturnValueIfOK = True) Then
                ' Each Clean method called here sets its own WasChanged to False on entry.
                ' Reusing Changed across these calls therefore never carries a True from one
                ' step into the next.
                If (Me.CleanBoxName(MacNum, DevType, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanScope(MacNum, DevType, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                ' Only CleanInformaCast receives VersOld and RemovedFeatures. Every other step
                ' judges support from DevType, FeatSet and NewVers alone.
                If (Me.CleanInformaCast(MacNum, DevType, FeatSet, NewVers, VersOld, RemovedFeatures, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanSynApps(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanSigns(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                ' NumChannels from the box record is the number of channels to keep. CleanSIP
                ' and the Cistera test below also receive it.
                If (Me.CleanChannels(MacNum, DevType, FeatSet, NewVers, NumChannels, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                ' The box's Inputs value feeds CleanInputs, CleanHybridInputs and
                ' CleanData848. Each treats it as the number of records to keep in its own
                ' table.
                If (Me.CleanInputs(MacNum, DevType, FeatSet, NewVers, CurDev.InputChannels, CurDev.Inputs, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanHybridInputs(MacNum, DevType, NewVers, CurDev.Inputs, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanRelays(MacNum, DevType, FeatSet, NewVers, CurDev.Relays, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanVirtRelays(MacNum, DevType, NewVers, CurDev.VirtRelays, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanAuxInputs(MacNum, DevType, NewVers, CurDev.AuxInputs, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanSerialProps(MacNum, DevType, NewVers, CurDev.SerialPorts, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanIOControl(MacNum, DevType, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanFlashers(MacNum, DevType, FeatSet, NewVers, CurDev.Flashers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanStrobe(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanThreatLevels(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanNetwork(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanVLAN(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanWiFi(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanProperties(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanUPIProps(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                ' Passing False for StreamsOnly asks for the full video check, not just the
                ' stream-limit pass.
                If (Me.CleanVideo(MacNum, DevType, False, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanSIP(MacNum, DevType, FeatSet, NewVers, NumChannels, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                ' CleanData848 receives the same Inputs and Relays counts and replaces them
                ' with 0 itself when the type does not use 848 values.
                If (Me.CleanData848(MacNum, DevType, FeatSet, NewVers, CurDev.Inputs, CurDev.Relays, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanNortel(MacNum, DevType, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanGroups(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanSecurity(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanDevSuper(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (Me.CleanWebInterface(MacNum, DevType, FeatSet, NewVers, Changed) = False) Then
                    ReturnValueIfOK = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Delete Led Controller info if not supported
            If (ReturnValueIfOK = True) Then
                ' From here to the file references, each block deletes one record family when
                ' the device type does not support it. Blocks that pass only NewVers ignore
                ' the feature set, and the blocks that test plain DEVINFO properties ignore
                ' the version as well.
                If (DEVINFO(DevType).LedCtrl.HasFeature(NewVers) = False) Then
                    If (dbAccess.LedCtrl_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete Illuminator Comms if not supported
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).EncryptComms.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.EncryptComms_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).IGMPKeepAlive.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.IGMP_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                'Delete SNMP if not supported
                If (DEVINFO(DevType).SNMP_Main.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.SNMP_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                'Delete MQTT if not supported
                If (DEVINFO(DevType).MQTT_Main.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.MQTT_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete Polycom data if not supported
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).Polycom.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.Polycom_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                'Delete Cistera data if not supported
                If (DEVINFO(DevType).HasCistera(NewVers, NumChannels) = False) Then
                    If (dbAccess.Cistera_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete relay schedule data if not supported
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).RelaySchedule.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.RelaySchedule_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete VOIP Phone data if not supported
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).AllowVPH(FeatSet, NewVers) = False) Then
                    If (dbAccess.VoipPhone_Delete(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete Group Membership records that are not supported
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).GroupMemList.HasFeature(NewVers) = False) Then
                    If (dbAccess.GroupMemList_DeleteFromDevice(MacNum, "", Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete IP filter address info if not supported 
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).BoxList.HasFeature(NewVers) = False) Then
                    If (dbAccess.BoxList_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete obsolete SIP Address records
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).SIPAddressList.HasFeature(NewVers) = False) Then
                    If (dbAccess.SIPAddressList_DeleteRecsFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete code entries that reference unused entries
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).CodeList.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.CodeList_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete lockdown entries that reference unused entries
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).LockdownList.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.Lockdown_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete extended supervisor card override entries that reference unused entries
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).ExtSuperList.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.ExtSuperList_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            ' Static cache, control groups, caller ID ringing, volume offsets and clock info
            ' are judged by device type only. These records go whatever the version or feature
            ' set.
            If (ReturnValueIfOK = True) Then
                'Delete static cache entries if not supported
                If (DEVINFO(DevType).HasStaticCache = False) Then
                    If (dbAccess.StaticCache_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                'Delete obsolete relay control entries (monitor/control groups)
                If (DEVINFO(DevType).HasControlGroups = False) Then
                    If (dbAccess.RelayGroupEntry_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                'Delete caller ID ring codes if not supported
                If (DEVINFO(DevType).HasCIDRinging = False) Then
                    If (dbAccess.CIDRinging_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Delete obsolete Code Translation entries
            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).CodeTranslation.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.CodeTrans_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                If (DEVINFO(DevType).SIPIntercomFwd.HasFeature(FeatSet, NewVers) = False) Then
                    If (dbAccess.SIPIntercom_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                'Delete device specific records for volume offsets
                If (DEVINFO(DevType).UseVolumeOffsets = False) Then
                    If (dbAccess.VolumeOffsets_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (ReturnValueIfOK = True) Then
                'Delete Clockinfo entries that are not needed
                If (DEVINFO(DevType).ClockInfo = False) Then
                    If (dbAccess.ClockInfo_DeleteFromDevice(MacNum, Changed) = False) Then
                        ReturnValueIfOK = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'Remove references to files not supported for current box version
            If (ReturnValueIfOK = True) Then
                'Device certs
                If (DEVINFO(DevType).DevCert_Main.HasFeature(FeatSet, NewVers) = False) Then
                    ' This delete reports no change flag, so removing these file references
                    ' leaves WasChanged as it was.
                    If (dbAccess.ManagedFiles_Delete(MacNum, 2) = False) Then
                        ReturnValueIfOK = False
                    End If
                End If
            End If

            'Fix door unlock code values that are out of range
            If (ReturnValueIfOK = True) Then
                ' Door unlock values are synchronised only for boxes with at least one relay.
                ' This step runs last, after CleanRelays and CleanData848 have already pruned
                ' relay records.
                If (CurDev.Relays > 0) Then
                    If (dbAccess.Relays_SynchDoorUnlockValues(MacNum, DevType, FeatSet, NewVers) = False) Then
                        ReturnValueIfOK = False
                    End If
                End If
            End If

            ' Returning False here means one step failed and every step after it was skipped.
            Return ReturnValueIfOK

        Catch ex As Exception
            ' Any exception is written to Trace and reported as failure. WasChanged keeps
            ' whatever earlier steps set.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any auxinput values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumAuxInputs">Number of Aux inputs to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanAuxInputs(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByVal NumAuxInputs As Integer, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        Try
            Dim Changed As Boolean
            Dim ChangedBoxes As HashSet(Of String) = Nothing

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            'Remove codes from a box if no aux inputs can be created
            If (DEVINFO(DevType).IgnoresPropVals = True) Then
                ' Types that ignore property values keep no aux inputs, so every category 4
                ' dial code and code-list entry is removed.
                NumAuxInputs = 0

            ElseIf (NumAuxInputs <= 0) Then
                ' Negative counts are clamped to 0, so a negative count has the same effect as
                ' a box with no aux inputs.
                NumAuxInputs = 0
            End If

            'Delete dialcodes for extra Aux inputs
            If (dbAccess.CodeMisc_DeleteExtra(MacNum, 4, NumAuxInputs, Changed) = False) Then
                RetVal = False

            ElseIf (Changed = True) Then
                WasChanged = True
            End If

            'Delete extra code entries for aux inputs
            If (dbAccess.CodeList_DeleteExtra(MacNum, 4, NumAuxInputs, ChangedBoxes) = False) Then
                RetVal = False

            ElseIf (SetCodeListUpdateRequired(ChangedBoxes) = False) Then
                RetVal = False
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any BoxName values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanBoxName(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Try
            Dim RetVal As Boolean = True
            Dim BoxName As String
            Dim MaxLen As Integer

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            ' This applies only when the device keeps a host name separate from the box name
            ' and does not use the box name as the host name. Otherwise the name is left
            ' untouched.
            If (DEVINFO(DevType).SeparateHost.HasFeature(VersObj) And Not DEVINFO(DevType).BoxNameAsHost) Then
                BoxName = dbAccess.Boxes_GetName(MacNum)

                ' Example: with BoxNameLen 16 and a 20-character name, the first 16 characters
                ' are kept and then trimmed. If they end in spaces, the stored name is shorter
                ' than 16.
                MaxLen = DEVINFO(DevType).BoxNameLen
                ' A name at or under the limit is not written back, so WasChanged stays False.
                If (Len(BoxName) > MaxLen) Then
                    'TRIM BOXNAME SO THAT IT FITS
                    BoxName = Trim(Mid(BoxName, 1, MaxLen))

                    If (dbAccess.Boxes_SetName(MacNum, BoxName) = False) Then
                        RetVal = False

                    Else
                        WasChanged = True
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any channel values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="FeatSet">Feature set for box</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumChannels">Number of channels to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanChannels(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByVal NumChannels As Integer, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        ' Within this method every step runs even after an earlier failure, and RetVal only
        ' records it. The global sync at the end is the one step gated on success.
        Try
            Dim Changed As Boolean
            Dim DeleteAll As Boolean
            Dim ColorCt As Integer
            Dim CodecList As List(Of VoipDeviceInfo.DeviceEnums.Codecs)
            Dim ChangedBoxes As HashSet(Of String) = Nothing

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            DeleteAll = False

            'Remove channels from a box if no channels can be created
            If ((DEVINFO(DevType).IgnoresPropVals = True) AndAlso (DEVINFO(DevType).HasSerialCards = False)) Then
                ' Only a type that ignores property values and also has no serial cards loses
                ' all channel records. Serial-card types keep theirs.
                DeleteAll = True
            End If

            If (DeleteAll = False) Then
                'Clear unsupported channel properties and any property fields longer than max length
                If (dbAccess.Channels_CleanFields(MacNum, DevType, FeatSet, VersObj, NumChannels, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'Refresh channels for any boxes with current codec that is not part of the current codec list for the box type
                CodecList = DEVINFO(DevType).GetSupportedCodecs(FeatSet, VersObj)
                If (dbAccess.Channels_ResetBadCodec(MacNum, CodecList, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'Trim any channel descriptions for current box that are longer then the current max
                ColorCt = DEVINFO(DevType).ChannelDescLen
                If (dbAccess.Channels_TrimDescriptions(MacNum, ColorCt, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

            Else
                'DELETE ALL CHANNEL RECORDS & CODECLIST REFERENCES FOR A DEVICE THAT DOES NOT SUPPORT CHANNEL RECORDS
                If (dbAccess.Channels_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'REMOVE ANY CODELIST ENTRIES FOR CHANNEL RECORDS
                If (dbAccess.CodeList_DeleteExtra(MacNum, 1, 0, ChangedBoxes) = False) Then
                    RetVal = False

                ElseIf (SetCodeListUpdateRequired(ChangedBoxes) = False) Then
                    RetVal = False
                End If

                'REMOVE ANY LOCKDOWN BUTTON ENTRIES FOR RESTORE CHANNEL MIXING
                If (dbAccess.Lockdown_DeleteExtra(MacNum, 0, ChangedBoxes) = False) Then
                    RetVal = False

                ElseIf (SetLockdownListUpdateRequired(ChangedBoxes) = False) Then
                    RetVal = False
                End If
            End If

            If (RetVal = True) Then
                'MAKE SURE ANY GLOBAL VALUES EQUAL THE BOX VALUES WHERE NEEDED
                If (dbAccess.Boxes_SyncOneWayGlobal(MacNum, DevType, VersObj) = False) Then
                    RetVal = False
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Cleans the 848 input and relay records. For types without 848 values, the counts become
    ''' 0, so all such inputs, relays and their code-list entries are removed, along with
    ''' advanced network, broadcast subnet and syslog records. Every step runs even after an
    ''' earlier failure.
    ''' </summary>
    Private Function CleanData848(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, VersObj As Version, ByVal NumInputs As Integer, ByVal NumRelays As Integer, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        Try
            Dim Changed As Boolean
            Dim NumCleanInputs As Integer
            Dim NumCleanRelays As Integer
            Dim FuncList As List(Of Integer)
            Dim ChangedBoxes As HashSet(Of String) = Nothing

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            If (DEVINFO(DevType).Use848Values = True) Then
                NumCleanInputs = NumInputs
                NumCleanRelays = NumRelays

            Else
                ' Zero counts make every delete-extra call below remove all records. They also
                ' skip each reset block that needs a count above 0.
                NumCleanInputs = 0
                NumCleanRelays = 0

                'DELETE ALL ADVANCED ADDRESS INFORMATION SINCE THIS IS SPECIFIC TO A NONCAMERA UNIT
                If (dbAccess.AdvNetwork_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'DELETE BROADCAST ADDRESS INFO
                If (dbAccess.BroadSubnets_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'DELETE ALL SYSLOG SERVER RECORDS SINCE THIS IS SPECIFIC TO A NONCAMERA UNIT
                If (dbAccess.Syslog_DeleteFromDevice(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'DELETE ANY INPUT RECORDS ABOVE THE CURRENT COUNT
            If (dbAccess.Inputs848_DeleteExtra(MacNum, NumCleanInputs, Changed) = False) Then
                RetVal = False

            ElseIf (Changed = True) Then
                WasChanged = True
            End If

            'DELETE ANY RELAY RECORDS ABOVE THE CURRENT COUNT
            If (dbAccess.Relays848_DeleteExtra(MacNum, NumCleanRelays, Changed) = False) Then
                RetVal = False

            ElseIf (Changed = True) Then
                WasChanged = True
            End If

            'REMOVE ANY 848 CODELIST ENTRIES FOR EXTRA INPUTS
            If (dbAccess.CodeList_DeleteExtra(MacNum, 2, NumCleanInputs, ChangedBoxes) = False) Then
                RetVal = False

            ElseIf (SetCodeListUpdateRequired(ChangedBoxes) = False) Then
                RetVal = False
            End If

            'REMOVE ANY 848 EXTRA RELAY ENTRIES FOR CODELIST IF NEEDED
            If (dbAccess.CodeList_DeleteExtra(MacNum, 3, NumCleanRelays, ChangedBoxes) = False) Then
                RetVal = False

            ElseIf (SetCodeListUpdateRequired(ChangedBoxes) = False) Then
                RetVal = False
            End If

            ' The resets below apply only when input records are kept. With a count of 0 those
            ' records were already deleted above.
            If (NumCleanInputs > 0) Then
                'INSURE BOOT DELAY IS DEACTIVATED FOR 848 UNITS IF NOT SUPPORTED
                If (DEVINFO(DevType).Inputs_BootDelay.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.Inputs848_SetBootDelay(MacNum, 60, Changed) = False) Then
                        RetVal = False
                    End If
                End If

                'INSURE VALIDITY ALARM DELAY IS DEACTIVATED FOR 848 UNITS IF NOT SUPPORTED
                If (DEVINFO(DevType).Inputs_ValidityDelay.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.Inputs848_SetValidityDelay(MacNum, 0, Changed) = False) Then
                        RetVal = False
                    End If
                End If
            End If

            If (DEVINFO(DevType).SIPControl.HasFeature(VersObj) = False) Then
                'SET NON-CLEAR INPUT SIP ACTIVE TIMES TO THE DEFAULT WHEN THE DEVICE DOES NOT SUPPORT SIP CONTROL
                If (NumCleanInputs > 0) Then
                    If (dbAccess.Inputs848_SetSIPActiveTime(MacNum, 5, Changed) = False) Then
                        RetVal = False
                    End If
                End If

                'SET 'EXTENDED SIP CONTROL' SIP ACTIVE TIMES TO THE DEFAULT WHEN THE DEVICE DOES NOT SUPPORT SIP CONTROL
                If (NumCleanRelays > 0) Then
                    If (dbAccess.Relays848_SetSIPActiveTime(MacNum, 5, Changed) = False) Then
                        RetVal = False
                    End If
                End If
            End If

            If (DEVINFO(DevType).AllowVPH(FeatSet, VersObj) = False) Then
                'SET INPUT VPH RPT STATES TO THE DEFAULT IF VPH IS NOT SUPPORTED
                If (NumCleanInputs > 0) Then
                    If (dbAccess.Inputs848_ResetVPHSettings(MacNum, Changed) = False) Then
                        RetVal = False
                    End If
                End If

                'SET 'EXTENDED SIP CONTROL' VPH RPT STATES TO THE DEFAULT IF VPH IS NOT SUPPORTED
                If (NumCleanRelays > 0) Then
                    If (dbAccess.Relays848_ResetVPHSettings(MacNum, Changed) = False) Then
                        RetVal = False
                    End If
                End If
            End If

            If (DEVINFO(DevType).Ext848Values.HasFeature(VersObj) = False) Then
                ' FuncList holds the four format values passed to both the input destination
                ' reset and the relay follow reset below. Edit it once if the formats change.
                FuncList = New List(Of Integer)
                FuncList.Add(4)
                FuncList.Add(5)
                FuncList.Add(6)
                FuncList.Add(7)

                'MAKE SURE PACED SEND STATES DEFAULT PROPERLY FOR EACH FORMAT
                If (NumCleanInputs > 0) Then
                    If (dbAccess.Inputs848_SetSendState(MacNum, "MOMOPEN", "OPEN", Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    If (dbAccess.Inputs848_SetSendState(MacNum, "MOMCLOSED", "CLOSED", Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    'MAKE SURE PACED INPUT DESTINATIONS DEFAULT PROPERLY FOR EACH FORMAT
                    If (dbAccess.Inputs848_ResetDestByFormat(MacNum, FuncList, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'MAKE SURE PACED RELAY DESTINATIONS DEFAULT PROPERLY FOR EACH FORMAT
                If (NumCleanRelays > 0) Then
                    If (dbAccess.Relays848_ResetFollowByFormat(MacNum, FuncList, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    'MAKE SURE PACED RELAY OFFSET AND RATES DEFAULT PROPERLY FOR EACH FORMAT
                    If (dbAccess.Relays848_ResetBlinkVals(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function CleanDevSuper(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        ' The result is returned through the function name, so the Exit Function below returns
        ' whatever value is already set. An exception sets it to False.
        Try
            Dim Changed As Boolean
            Dim ValidIPMode As Boolean = False
            Dim ValidCodeMode As Boolean = False
            Dim SupPropsItem As dbDevSuperProps
            Dim IntVal As Integer

            'Initialize return variable so we don't need it later
            CleanDevSuper = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            'Delete records if device is not supported
            If (DEVINFO(DevType).DevSuper_Main.HasFeature(FeatSet, VersObj) = False) Then
                ' When supervision as a whole is unsupported, the properties and all items are
                ' removed and the method exits. The mode adjustment and relay migration below
                ' then never run.
                If (dbAccess.DevSuperProps_Delete(MacNum, Changed) = False) Then
                    CleanDevSuper = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                If (dbAccess.DevSuperItems_DeleteAll(MacNum) = False) Then
                    CleanDevSuper = False
                End If

                Exit Function
            End If

            'Remove IP Mode value if not supported
            If (DEVINFO(DevType).DevSuper_IPMode.HasFeature(FeatSet, VersObj) = True) Then
                ValidIPMode = True
            Else
                If (dbAccess.DevSuperItems_DeleteType(MacNum, DeviceEnums.DevSuperModes.IPAddress, Changed) = False) Then
                    CleanDevSuper = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Remove Code Mode value if not supported
            If (DEVINFO(DevType).DevSuper_CodeMode.HasFeature(FeatSet, VersObj) = True) Then
                ValidCodeMode = True
            Else
                If (dbAccess.DevSuperItems_DeleteType(MacNum, DeviceEnums.DevSuperModes.DialCode, Changed) = False) Then
                    CleanDevSuper = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Adjust supervision base mode if not supported
            If ((ValidIPMode = False) Or (ValidCodeMode = False)) Then
                If ((ValidIPMode = True) And (ValidCodeMode = False)) Then
                    IntVal = 0

                ElseIf ((ValidIPMode = False) And (ValidCodeMode = True)) Then
                    IntVal = 1

                Else
                    'IF BOTH TYPES NOT SUPPORTED SET BASE MODE TO THE DEFAULT VALUE FOR THIS FEATURE SET
                    SupPropsItem = New dbDevSuperProps
                    ' A fresh dbDevSuperProps is filled with defaults only to read its
                    ' SuperMode. The item itself is never saved.
                    Call InitDefaults(SupPropsItem, FeatSet)

                    IntVal = SupPropsItem.SuperMode
                End If

                If (dbAccess.DevSuperProps_SetMode(MacNum, IntVal, Changed) = False) Then
                    CleanDevSuper = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (ValidIPMode = True) Then
                'IF IP MODE IS AVAILABLE VERIFY SUPERVISION VALUES FOR ALL RELAYS ASSIGNED TO BE MONITORED BY THIS DEVICE
                If (dbAccess.RelaySupervise_Migrate(MacNum, DevType, VersObj, -1, True, Changed) = False) Then
                    CleanDevSuper = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

        Catch ex As Exception
            CleanDevSuper = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Remove any flasher values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumFlashers">Number of flashers to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanFlashers(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByVal NumFlashers As Integer, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim Changed As Boolean
        Dim ClearAll As Boolean
        Dim FlasherChanged As Boolean = False

        ' FlasherChanged tracks only the record and group changes that need the group
        ' validation at the end. The on-call, audio and text clears set WasChanged alone.
        Try
            RetVal = True
            WasChanged = False
            ClearAll = False

            Dim SupFlash As DeviceEnums.FlashStyles = DEVINFO(DevType).FlashStyle
            Dim UseOnCalls As Boolean = DEVINFO(DevType).FlashOnCalls.HasFeature(FeatSet, VersObj)

            'Remove flasher records from a box if they are not aupported by device
            If ((NumFlashers <= 0) Or (SupFlash = DeviceEnums.FlashStyles.None)) Then
                ' Example: NumFlashers 3 on a type with FlashStyles.None still clears everything and
                ' sets the stored count to 0. A count of 0 clears everything without writing
                ' the count.
                ClearAll = True
            End If

            If (ClearAll = True) Then
                ' The count is written only when it is not already 0, so a negative stored
                ' count is also corrected to 0. A failed write does not stop the deletes that
                ' follow.
                If (Not ((NumFlashers = 0) OrElse dbAccess.Boxes_SetNumFlashers(MacNum, 0))) Then
                    RetVal = False
                End If

                If (dbAccess.Flashers_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                    FlasherChanged = True
                End If

                If (dbAccess.FlashGroups_DeleteBox(MacNum, False, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                    FlasherChanged = True
                End If
            Else
                ' Records beyond NumFlashers are removed first, so the clears that follow
                ' touch only flashers that remain.
                If (dbAccess.Flashers_DeleteExtra(MacNum, NumFlashers, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                    FlasherChanged = True
                End If

                ' On-call flashing needs both the FlashOnCalls feature and an audio-capable
                ' flash style. A style without audio clears the on-call and audio settings
                ' together.
                If ((UseOnCalls = False) Or (DeviceInfo.CanFlashAudio(SupFlash) = False)) Then
                    If (dbAccess.Flashers_ClearOnCalls(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DeviceInfo.CanFlashAudio(SupFlash) = False) Then
                    If (dbAccess.Flashers_ClearAudio(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DeviceInfo.CanFlashText(SupFlash) = False) Then
                    If (dbAccess.Flashers_ClearText(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).FlashGroups.HasFeature(VersObj) = False) Then
                    If (dbAccess.Flashers_ClearUseGroups(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                        FlasherChanged = True
                    End If
                End If

                ' This group cleanup runs for every box that keeps flashers, not only when
                ' something above changed.
                If (dbAccess.FlashGroups_DeleteBox(MacNum, True, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                    FlasherChanged = True
                End If
            End If

            If (FlasherChanged = True) Then
                ' Group validation runs once, and only after a flasher record or group change,
                ' instead of after each delete.
                If (dbAccess.FlashGroups_Validate(False, True) = False) Then
                    RetVal = False
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Clean group data for current box if no longer supported
    ''' </summary>
    ''' <param name="MacNum">ID of box to check</param>
    ''' <param name="DevType">Index into array of box specific constant values</param>
    ''' <param name="FeatSet">Feature set for box</param>
    ''' <param name="VersObj">Current software/firmware version for box</param>
    ''' <param name="WasChanged">Returns True if any data was changed</param>
    ''' <returns>Returns True if successful</returns>
    ''' <remarks></remarks>
    Private Function CleanGroups(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        'Purpose: Clean group data for current box if no longer supported
        Try
            ' Four flags pick the cleanup scope. Without a group cache, everything goes. With
            ' unsupported group members, member, DTMF and SIP data go but the cache stays.
            ' Otherwise DTMF and SIP auto-assignment are checked one by one.
            Dim RetVal As Boolean = True
            Dim Changed As Boolean
            Dim CleanGroupCache As Boolean = False
            Dim CleanMain As Boolean = False
            Dim CleanDTMF As Boolean = False
            Dim CleanSIP As Boolean = False
            Dim ChangedBoxes As HashSet(Of String) = Nothing

            'Initialize return variable so we don't need it later
            WasChanged = False

            If (DEVINFO(DevType).HasGroupCache = False) Then
                CleanGroupCache = True
                CleanMain = True
                CleanDTMF = True
                CleanSIP = True

            ElseIf (DEVINFO(DevType).GroupMembers.HasFeature(VersObj) = False) Then
                'DELETE ALL GROUP MEMBER RECORDS IF AVAILABLE ASSIGNMENT IS NOT SUPPORTED
                CleanMain = True
                CleanDTMF = True
                CleanSIP = True

            Else
                If (DEVINFO(DevType).HasGroupAutoDTMF(FeatSet, VersObj) = False) Then
                    CleanDTMF = True
                End If

                If (DEVINFO(DevType).HasGroupAutoSIP(FeatSet, VersObj) = False) Then
                    CleanSIP = True
                End If
            End If

            ' With both DTMF and SIP auto-assignment gone, all of the box's DTMF group rows
            ' are deleted at once instead of clearing fields one at a time.
            If (CleanDTMF And CleanSIP) Then
                If (dbAccess.GroupDTMF_DeleteBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

            Else
                If (CleanDTMF = True) Then
                    If (dbAccess.GroupDTMF_ClearAutoDTMF(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (CleanSIP = True) Then
                    If (dbAccess.GroupDTMF_ClearAutoSIP(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If ((CleanDTMF = True) Or (CleanSIP = True)) Then
                    ' Clearing one of the two auto fields can leave rows with nothing set.
                    ' This removes those rows, so it must stay after the clears above.
                    If (dbAccess.GroupDTMF_DeleteBoxEmpty(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (CleanMain = True) Then
                If (dbAccess.GroupMemList_DeleteItems(MacNum, "", ChangedBoxes) = False) Then
                    RetVal = False

                ElseIf (ChangedBoxes IsNot Nothing) Then
                    If (ChangedBoxes.Count > 0) Then
                        ' When the returned set holds this address, the update is requested by
                        ' device condition GroupMemList instead of by the listed boxes.
                        If (ChangedBoxes.Contains("00-00-00-00-00-00") = True) Then
                            dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupMemList)

                        Else
                            dbAccess.Boxes_SetUpdateRequired(True, ChangedBoxes)
                        End If
                    End If
                End If
            End If

            If (CleanGroupCache = True) Then
                ' Only device types without a group cache reach this delete. It runs after the
                ' member and DTMF cleanup above.
                If (dbAccess.Groups_DeleteFromBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Remove any hybrid input values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumInputs">Number of inputs to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanHybridInputs(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByVal NumInputs As Integer, ByRef WasChanged As Boolean) As Boolean
        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        Try
            Dim Changed As Boolean
            Dim ClearAll As Boolean

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            ClearAll = False

            Dim HybridInputMode As DeviceEnums.InputStyles = DEVINFO(DevType).InputStyle

            ' All hybrid input records go if the type ignores property values, has no input
            ' state, or has an input style that is not hybrid. Any one condition is enough.
            If ((DEVINFO(DevType).IgnoresPropVals = True) Or
                (DEVINFO(DevType).InputState = DeviceEnums.InputStates.InputsHide) Or
                (DeviceInfo.IsHybridInput(HybridInputMode) = False)) Then
                ClearAll = True
            End If

            If (ClearAll = True) Then
                If (dbAccess.HybridInputs_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

            Else
                'Remove hybrid input records if they are not supported by device
                If (dbAccess.HybridInputs_DeleteExtra(MacNum, NumInputs, Changed) = False) Then
                    ' Otherwise records beyond NumInputs are removed first, and the
                    ' system-time value is blanked afterwards when unsupported.
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                If (DEVINFO(DevType).SetSysTimeVal.HasFeature(VersObj) = False) Then
                    If (dbAccess.HybridInputs_UpdateSetSysTime(MacNum, String.Empty, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Examine Informacast settings to determine if any updates are needed
    ''' </summary>
    ''' <param name="MacNum">ID of device to check</param>
    ''' <param name="DevType">Device type of the device to check</param>
    ''' <param name="FeatSet">Feature set</param>
    ''' <param name="VersObj">New version to check compatiblity for</param>
    ''' <param name="VersOld">Current Box firmware version</param>
    ''' <param name="RemovedFeatures">Features removed during current update</param>
    ''' <param name="WasChanged">Returns True if data was changed</param>
    ''' <returns>Returns True if existing data was successfully updated</returns>
    ''' <remarks></remarks>
    Private Function CleanInformaCast(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, ByVal VersObj As Version, VersOld As Version,
                                      ByVal RemovedFeatures As HashSet(Of DeviceEnums.FeatureTypes), ByRef WasChanged As Boolean) As Boolean

        'Purpose: Examine Informacast settings to determine if any updates are needed
        Try
            ' The three Clean flags only widen which checks run. Each reset they enable still
            ' requires its feature to be unsupported for the new version.
            Dim RetVal As Boolean = True
            Dim Changed As Boolean
            Dim CleanConfigSip As Boolean = False
            Dim CleanICTimeData As Boolean = False
            Dim CleanICAddress As Boolean = False
            Dim IsNtpOnly As Boolean

            'Initialize return variable so we don't need it later
            WasChanged = False

            'Ic_NtpOnly only shows if NO time control features 
            IsNtpOnly = DEVINFO(DevType).IC_NtpOnly.HasFeature(FeatSet, VersObj)

            'INITIALIZE A DB ITEM THAT CAN BE USED IF NEEDED BELOW
            Dim ICMainItem As New dbICMain
            ' The defaults depend on whether only NTP is offered. This item is used only by
            ' the sign font colour and priority updates below.
            InitDefaults(ICMainItem, IsNtpOnly)

            ICMainItem.MacNum = MacNum

            ' Without InformaCast support, the main, server and data records are all removed,
            ' and none of the finer checks below run.
            If (DEVINFO(DevType).IC_Main.HasFeature(FeatSet, VersObj) = False) Then
                'DELETE THE ICMAIN RECORD IF IT IS NOT SUPPORTED
                If (dbAccess.ICMain_Delete(MacNum, Changed) = False) Then
                    RetVal = False
                End If

                'DELETE THE ICSERVER RECORD IF IT IS NOT SUPPORTED
                If (dbAccess.ICServers_Delete(MacNum, Changed) = False) Then
                    RetVal = False
                End If

                'DELETE INFORMACAST DATA 
                If (dbAccess.ICData_Delete(MacNum) = False) Then
                    RetVal = False
                End If

            Else
                'Remove items as needed based on version
                If (VersFuncs.MeetsVersion(VersObj, VersOld) = False) Then
                    'Need to check for items that can be cleaned for current version
                    CleanConfigSip = True
                    ' When MeetsVersion reports False for the new version against VersOld, all
                    ' three optional checks run. Otherwise only features listed in
                    ' RemovedFeatures trigger them.
                    CleanICTimeData = True
                    CleanICAddress = True
                Else
                    'Need to check for items removed during update
                    If (RemovedFeatures IsNot Nothing) Then
                        ' When RemovedFeatures is Nothing on this path, all three flags stay
                        ' False, and only the unconditional checks below run.
                        CleanConfigSip = RemovedFeatures.Contains(DeviceEnums.FeatureTypes.IC_SIPSupport)
                        CleanICTimeData = RemovedFeatures.Contains(DeviceEnums.FeatureTypes.IC_NtpOnly)

                        ' Losing either manual mode or broadcast addressing triggers the
                        ' address check.
                        If (RemovedFeatures.Contains(DeviceEnums.FeatureTypes.IC_Manual) = True) Then
                            CleanICAddress = True

                        ElseIf (RemovedFeatures.Contains(DeviceEnums.FeatureTypes.IC_SnmpTraps) = True) Then
                            CleanICAddress = True
                        End If
                    End If
                End If

                'DELETE INFORMACAST RTP TIMEOUT VALUE IF RTP TIMEOUT NOT SUPPORTED
                If (DEVINFO(DevType).IC_RtpTimeout.HasFeature(FeatSet, VersObj) = False) Then
                    ' The RTP timeout, sign colour, priority and DNS checks run on every call
                    ' where InformaCast is supported, independent of the three flags.
                    If (dbAccess.ICMain_ResetRtpTimeout(MacNum, Changed) = False) Then
                        RetVal = False
                    End If
                End If

                'CHECK SIGN SPECIFIC FONT COLOR AND/OR COLOR PRIORITY RECORDS IF NEEDED
                If (DEVINFO(DevType).Allow_IC_SignFontColor(FeatSet, VersObj) = False) Then
                    If (dbAccess.ICMain_UpdateSignFontColor(ICMainItem, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).Allow_IC_ColorPriority(FeatSet, VersObj) = False) Then
                    If (dbAccess.ICMain_UpdateSignPriority(ICMainItem, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'RESET SIP SUPPORT IF SIP SERVICE NOT SUPPORTED
                If (CleanConfigSip = True) Then
                    If (DEVINFO(DevType).IC_SIPSupport.HasFeature(FeatSet, VersObj) = False) Then
                        If (dbAccess.ICMain_ResetConfigSIP(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If
                End If

                'RESET NTP ONLY OR TIME CONTROL IF NOT SUPPORTED
                If (DEVINFO(DevType).IC_NtpOnly.HasFeature(FeatSet, VersObj) = True) Then
                    ' When NTP-only applies, use-server-time is reset with False on every
                    ' call, regardless of CleanICTimeData. The True reset below runs only when
                    ' the time flag is set and time control is unsupported.
                    If (dbAccess.ICMain_ResetUseServerTime(MacNum, False, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                ElseIf (CleanICTimeData = True) Then
                    If (DEVINFO(DevType).IC_TimeCtrl.HasFeature(FeatSet, VersObj) = False) Then
                        If (dbAccess.ICMain_ResetUseServerTime(MacNum, True, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If
                End If

                'RESET INFORMACAST DNS IF NOT SUPPORTED
                If (DEVINFO(DevType).IC_DNSSrv.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.ICMain_ResetDNSSrv(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (CleanICAddress = True) Then
                    ' Example: with manual unsupported but SNMP traps supported, the manual
                    ' values are reset and the InformaCast data deleted, but the servers stay.
                    ' With both unsupported, the servers are deleted too.
                    Dim IsManual As Boolean = DEVINFO(DevType).IC_Manual.HasFeature(FeatSet, VersObj)
                    Dim SnmpTraps As Boolean = DEVINFO(DevType).IC_SnmpTraps.HasFeature(FeatSet, VersObj)

                    'RESET INFORMACAST MANUAL IF NOT SUPPORTED OR SETTING IS OFF
                    If (IsManual = False) Then
                        If (dbAccess.ICMain_ResetManualValues(MacNum, SnmpTraps, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    'DELETE INFORMACAST SERVER DATA IF NOT BROADCAST AND NOT SNMP OR SETTING IS OFF
                    If ((IsManual = False) And (SnmpTraps = False)) Then
                        If (dbAccess.ICServers_Delete(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    'CLEANUP ANY INFORMACAST DATA NOT NEEDED
                    If (IsManual = False) Then
                        If (dbAccess.ICData_Delete(MacNum) = False) Then
                            RetVal = False
                        End If
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any SynApps values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanSynApps(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Try
            Dim RetVal As Boolean = True
            Dim Changed As Boolean

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            ' When SynApps is unsupported for this feature set and version, the server records
            ' and then the main record are removed.
            If (DEVINFO(DevType).SynApps_Main.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.SynAppsServers_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                If (dbAccess.SynAppsMain_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any input values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumInputChannels">Number of input channels to keep</param>
    ''' <param name="NumInputs">Number of inputs to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanInputs(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByVal NumInputChannels As Integer, ByVal NumInputs As Integer, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        ' Every step in this method runs even after an earlier failure. RetVal only records
        ' that one failed, so a single call applies as much cleanup as it can.
        Try
            Dim Changed As Boolean
            Dim DeleteAll As Boolean
            Dim HasHuntOptions As Boolean
            Dim HasSerialCards As Boolean
            Dim DefInputFunc As Integer
            Dim HasInputConfig As Boolean
            Dim HasInputChannels As Boolean
            Dim UseArm As Boolean
            Dim UseCombo As Boolean
            Dim UseInputComboConfig As Boolean
            Dim CleanSIPFuncs As Boolean = False
            Dim CleanSIPAdv As Boolean = False

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            DeleteAll = False

            'Set up a flag to indicate if device supports hunt group selection
            HasHuntOptions = DEVINFO(DevType).UseHuntGroups

            'Set serial card flag
            HasSerialCards = DEVINFO(DevType).HasSerialCards

            'Set up a variable that may be needed in standard (TI) format for sending
            'input function values to the device, but will indicate lockdown if directly updating the database
            DefInputFunc = DEVINFO(DevType).InputFuncDefault

            'Setup flag for using InputConfig property
            HasInputConfig = DEVINFO(DevType).UseInputConfig.HasFeature(VersObj)

            'Set flag for Input channel format 
            HasInputChannels = DEVINFO(DevType).UseInputChannels(FeatSet, VersObj)

            'Set flag to determine is standard input function configuration is needed 
            UseArm = DEVINFO(DevType).AltInputConfig.HasFeature(FeatSet, VersObj)
            UseCombo = DEVINFO(DevType).ComboInputConfig.HasFeature(FeatSet, VersObj)
            ' Combo config counts as in use when either the alternate or the combo layout is
            ' supported. Several branches below test only this combined flag.
            UseInputComboConfig = (UseArm Or UseCombo)

            'Setup flag for usage of secific input channel functiopn format
            If (HasInputChannels = True) Then
                'MINIMUM COUNT FOR ALL BOXES USING INPUT CHANNELS IS 1 
                NumInputChannels = Math.Max(NumInputChannels, 1)
            End If

            'Remove all input records if no inputs and physical inputs cannot exist
            If (HasSerialCards = False) Then
                ' Devices with serial cards never take the delete-all path, whatever else the
                ' type reports. Their inputs are always cleaned field by field below.
                If ((DEVINFO(DevType).IgnoresPropVals = True) Or (DEVINFO(DevType).Use848Values = True)) Then
                    DeleteAll = True
                Else
                    'IF SET TO NOT ALLOW QUICK SETUP INPUTS SET TO OFF UNLESS DEVICE ALLOWS COMBO CONFIG
                    If (UseCombo = False) Then
                        ' When combo config is allowed, inputs are kept even on a type whose
                        ' input state is none.
                        If (DEVINFO(DevType).InputState = DeviceEnums.InputStates.InputsHide) Then
                            DeleteAll = True
                        End If
                    End If
                End If
            End If

            'Delete All Input Records If needed
            If (DeleteAll = True) Then
                If (dbAccess.Inputs_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Delete all input channels if device does not support channels or a device 
            'that supported channels no longer does as needed
            If ((DeleteAll = True) Or (HasInputChannels = False)) Then
                ' Input channel records are also removed when the version no longer uses input
                ' channels, even though the inputs themselves stay.
                If (dbAccess.InputChannels_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (DeleteAll = False) Then
                ' Count-based pruning applies only to devices without serial cards. Serial
                ' devices keep all their input records and only have values reset.
                If (HasSerialCards = False) Then
                    'DELETE ANY INPUT RECORDS ABOVE THE CURRENT COUNT
                    If (dbAccess.Inputs_DeleteExtra(MacNum, NumInputs, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    'DELETE ADDITIONAL INPUT RECORDS FOR EACH INPUT CHANNEL
                    Dim CleanInputCount As Integer = If(HasInputChannels = True, NumInputChannels - 1, 0)
                    ' Example: 3 input channels keep 2 extra base records, one for each
                    ' channel after the first, and without channels the count is 0.
                    ' NumInputChannels was raised to at least 1 above, so this value is never
                    ' negative.
                    If (dbAccess.Inputs_DeleteExtraBase(MacNum, CleanInputCount, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If


                    If (HasInputChannels = True) Then
                        'CLEAN UP ANY EXTRA INPUT CHANNELS
                        If (dbAccess.InputChannels_DeleteExtra(MacNum, NumInputChannels, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If

                        'CLEAN UP SUPERVISOR LIST SETTINGS
                        If (dbAccess.InputChannels_ResetSupervision(MacNum, DevType, FeatSet, VersObj, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If
                End If

                'Clear serial input specific values if supported
                If (HasSerialCards = True) Then
                    ' Serial devices that cannot detach inputs have their auto-link values
                    ' reset using DefInputFunc. The voice announcement reset below runs for
                    ' every serial device.
                    If (DEVINFO(DevType).CanDetachInputs.HasFeature(VersObj) = False) Then
                        'RESET AUDIO OUTPUT INDEX AND ONE WAY PAGING VALUES IF DEVICE IS NOT AUDIO CAPABLE
                        If (dbAccess.Inputs_ResetAutoLinkVals(MacNum, DefInputFunc, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    If (dbAccess.Inputs_ResetAutoAnsVoiceAnn(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                Else
                    'RESET ALL SERIAL INPUT SPECIFIC VALUES IF DEVICE IS NOT SERIAL ENABLED
                    If (dbAccess.Inputs_ResetSerialVals(MacNum, Changed) = False) Then
                        RetVal = False

                    End If
                End If

                ' A standard input state without combo config takes one bulk reset with
                ' DefInputFunc. Every other combination goes through the itemised resets in
                ' the Else branch, including the SIP, validity-delay and ignore-boot checks.
                If ((DEVINFO(DevType).InputState = DeviceEnums.InputStates.InputsUsed) And (UseInputComboConfig = False)) Then
                    'Fix old serial data when needed
                    If (dbAccess.Inputs_ResetStndVals(MacNum, DefInputFunc, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                Else
                    'PERFORM INDIVIDUAL CLEANUP FOR STANDARD INPUT TYPES
                    'RESET INPUT SPECIFIC HUNT GROUP CONFIG SETTINGS IF DEVICE DOES NOT SUPPORT 
                    'MULTIPLE LIMITED GROUPS (BASIC VERSIONS ONLY)
                    If (DEVINFO(DevType).InputStyle = DeviceEnums.InputStyles.Standard) Then
                        If (DEVINFO(DevType).InputGroupSelect.HasFeature(VersObj) = False) Then
                            'RESET HUNT GROUPS TO NO SELECTION
                            If (dbAccess.Inputs_ResetStndVals(MacNum, DefInputFunc, 12, Changed) = False) Then
                                RetVal = False

                            ElseIf (Changed = True) Then
                                WasChanged = True
                            End If
                        End If
                    End If

                    If (DEVINFO(DevType).InputStyle = DeviceEnums.InputStyles.Standard) Then
                        'RESET STRIKE OVERRIDE SETTING IF STRIKE OVERRIDE IS NOT SUPPORTED
                        If (DEVINFO(DevType).InputLockdown.HasFeature(FeatSet, VersObj) = False) Then
                            If (dbAccess.Inputs_ResetStndVals(MacNum, DefInputFunc, 15, Changed) = False) Then
                                RetVal = False

                            ElseIf (Changed = True) Then
                                WasChanged = True
                            End If
                        End If
                    End If

                    If (DEVINFO(DevType).InputStyle = DeviceEnums.InputStyles.Standard) Then
                        'RESET DND OVERRIDE SETTING IF DND OVERRIDE IS NOT SUPPORTED
                        If (DEVINFO(DevType).InputDND.HasFeature(FeatSet, VersObj) = False) Then
                            If (dbAccess.Inputs_ResetStndVals(MacNum, DefInputFunc, 21, Changed) = False) Then
                                RetVal = False

                            ElseIf (Changed = True) Then
                                WasChanged = True
                            End If
                        End If
                    End If

                    If (DEVINFO(DevType).InputStyle = DeviceEnums.InputStyles.Standard) Then
                        'RESET SITE MANAGER OVERRIDE SETTING IF SITE MANAGER IS NOT SUPPORTED
                        If (DEVINFO(DevType).InputSiteManager.HasFeature(FeatSet, VersObj) = False) Then
                            If (dbAccess.Inputs_ResetStndVals(MacNum, DefInputFunc, 22, Changed) = False) Then
                                RetVal = False

                            ElseIf (Changed = True) Then
                                WasChanged = True
                            End If
                        End If
                    End If

                    'RESET UNSUPPORTED SYNAPP ASSIGNMENT VALUES
                    If (DEVINFO(DevType).InputStyle = DeviceEnums.InputStyles.Standard) Then
                        If (DEVINFO(DevType).SynApps_Main.HasFeature(FeatSet, VersObj) = False) Then
                            ' Without any SynApps support, value 19 is reset with
                            ' DefInputFunc. With SynApps present but no input support, 255 is
                            ' passed instead of DefInputFunc.
                            If (dbAccess.Inputs_ResetStndVals(MacNum, DefInputFunc, 19, Changed) = False) Then
                                RetVal = False

                            ElseIf (Changed = True) Then
                                WasChanged = True
                            End If

                        ElseIf (DEVINFO(DevType).SynApps_Input.HasFeature(FeatSet, VersObj) = False) Then
                            'Reset SynApps assignments on all input functions if this feature is not supported
                            If (dbAccess.Inputs_ResetStndVals(MacNum, 255, 19, Changed) = False) Then
                                RetVal = False

                            ElseIf (Changed = True) Then
                                WasChanged = True
                            End If
                        End If
                    End If

                    ' These four resets run for every device on the itemised path, with no
                    ' feature test here.
                    If (dbAccess.Inputs_ResetExtSuperVals(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    'Reset DND input values if needed
                    If (dbAccess.Inputs_ResetDNDVals(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    'Reset Site manager input values if needed
                    If (dbAccess.Inputs_ResetSiteManagerVals(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    'Reset strobe timers on all input channels if this feature is not supported
                    If (dbAccess.Inputs_ResetStrobeTimerVals(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    ' Hunt group support alone forces the auto-destination reset, whichever
                    ' SIP branch is taken below.
                    If (HasHuntOptions = True) Then
                        CleanSIPFuncs = True
                    End If

                    'CLEAN UP INPUT VALUES BY SIP SUPPORT TYPE
                    If ((HasInputConfig = True) Or (UseInputComboConfig = True)) Then
                        If (DEVINFO(DevType).SIPSettings.HasFeature(VersObj) = False) Then
                            'Set sip values to default
                            CleanSIPAdv = True
                        End If

                    Else
                        'RESET HUNT GROUPS TO NO SELECTION FOR ALL UNITS THAT DO NOT HAVE OPTION 
                        'SELECTION TO FIX DEV CODE ON AND OFF TYPE
                        If (dbAccess.Inputs_ResetConfigVals(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If

                        If (HasSerialCards = True) Then
                            If (DEVINFO(DevType).SIPSettings.HasFeature(VersObj) = False) Then
                                'Set sip values to default
                                CleanSIPAdv = True
                            End If
                        Else
                            CleanSIPFuncs = True

                            'Set sip values to default
                            CleanSIPAdv = True
                        End If
                    End If

                    'Set SIP function values to default
                    If (CleanSIPFuncs = True) Then
                        'SET INPUT SIP SETTINGS TO DEFAULT
                        If (dbAccess.Inputs_ResetAutoDestVals(MacNum, Changed) = False) Then
                            ' CleanSIPFuncs takes priority. When both flags are set, only the
                            ' auto-destination reset runs and the SIP value reset is skipped.
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    ElseIf (CleanSIPAdv = True) Then
                        'SET INPUT SIP SETTINGS TO DEFAULT
                        If (dbAccess.Inputs_ResetSIPVals(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    'RESET SIP INPUT FORWARD REQUEST IF NOT SUPPORTED
                    If (CleanSIPAdv = True OrElse
                        DEVINFO(DevType).Inputs_SIPFwdRequest.HasFeature(FeatSet, VersObj) = False) Then
                        ' This runs whenever CleanSIPAdv is set, including the case where the
                        ' SIP value reset above was skipped in favour of the function reset.
                        If (dbAccess.Inputs_ResetSIPFwdRequest(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    'RESET VALIDITY DELAY BASED ON SUPPORT
                    If (DEVINFO(DevType).Inputs_ValidityDelay.HasFeature(FeatSet, VersObj) = False) Then
                        If (dbAccess.Inputs_SetValidityDelay(MacNum, 0, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    If (DEVINFO(DevType).Inputs_IgnoreBoot.HasFeature(FeatSet, VersObj) = False) Then
                        ' The validity-delay and ignore-boot resets are reached only on the
                        ' itemised path. Standard-state devices without combo config, and
                        ' devices whose inputs were all deleted, skip them.
                        If (dbAccess.Inputs_SetIgnoreBoot(MacNum, False, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If
                End If
            End If

            ' When neither InputConfig nor combo config applies, 255 is written to both the
            ' Boxes and Properties tables. This runs even when every input was deleted above.
            If ((HasInputConfig = False) And (UseInputComboConfig = False)) Then
                'REMOVE ANY INPUTCONFIG SETTINGS UNLESS A DEVICE USES THEM
                'CLEAN THE BOXES TABLE
                If (dbAccess.Boxes_SetInputConfig(MacNum, 255) = False) Then
                    RetVal = False
                End If

                'CLEAN THE PROPERTIES TABLE
                If (dbAccess.Properties_SetInputConfig(MacNum, 255) = False) Then
                    RetVal = False
                End If
            End If

            'DELETE ANY UNUSED GROUP NUMBER RECORDS
            If (dbAccess.GroupSelect_DeleteUnused(MacNum, Changed) = False) Then
                ' This runs on every call, after all input changes above, so group number
                ' records no longer used by the remaining inputs can be dropped.
                RetVal = False

            ElseIf (Changed = True) Then
                WasChanged = True
            End If

            ' Hunt group options are deleted when all inputs went, or when the type has no
            ' hunt groups.
            If ((DeleteAll = True) Or (HasHuntOptions = False)) Then
                'DELETE ALL GROUP SELECT OPTIONS FOR SHIFTING DEVICE CODE VALUES
                If (dbAccess.HuntGroups_DeleteBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove values from devices that no longer have the function code database
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanIOControl(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        Try
            Dim Changed As Boolean
            Dim ChangedBoxes As HashSet(Of String) = Nothing

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            'Remove I/O Dial Code Option if not supported
            If (DEVINFO(DevType).IODialCode.HasFeature(VersObj) = False) Then
                'DELETE CODE ENTRIES SINCE I/O SHIELD TYPE READER IS NOT SUPPORTED
                If (dbAccess.CodeMisc_Delete(MacNum, 5, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'REMOVE READER ENTRIES FOR CODELIST IF NEEDED
                If (dbAccess.CodeList_DeleteExtra(MacNum, 5, 0, ChangedBoxes) = False) Then
                    ' Code-list categories 5 and 6 are emptied with a keep count of 0.
                    ' Affected boxes are flagged through SetCodeListUpdateRequired after each
                    ' call.
                    RetVal = False

                ElseIf (SetCodeListUpdateRequired(ChangedBoxes) = False) Then
                    RetVal = False
                End If

                'REMOVE READER DISARM ENTRIES FOR CODELIST IF NEEDED
                If (dbAccess.CodeList_DeleteExtra(MacNum, 6, 0, ChangedBoxes) = False) Then
                    RetVal = False

                ElseIf (SetCodeListUpdateRequired(ChangedBoxes) = False) Then
                    RetVal = False
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Remove any Network values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="FeatSet">Feature set for device</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanNetwork(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean

        Dim Changed As Boolean
        Dim CleanTimeData As Boolean

        Try
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            CleanTimeData = False

            ' Fixed-network types have their basic network values and host names blanked on
            ' every call. The DNS and host-name checks in the Else branch apply only to other
            ' types.
            If (DEVINFO(DevType).FixedNetwork = True) Then
                If (dbAccess.Network_UpdateBasicFull(MacNum, True, "", "", "", "", "") = False) Then
                    RetVal = False
                End If

                'FIXED NETWORK DEVICES DO NOT HAVE THE DISC DISPLAY AS HOST NAME!
                If (dbAccess.Boxes_SetHostNames(MacNum, "", "") = False) Then
                    RetVal = False
                End If

            Else
                If (DEVINFO(DevType).IgnoresDNS = True) Then
                    If (dbAccess.Network_ClearDNS(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).SeparateHost.HasFeature(VersObj) = False) Then
                    If (dbAccess.Boxes_SetNameToHostName(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (DEVINFO(DevType).DefaultDHCP.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.Network_ResetDhcpFallback(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Dim NtpOrder As DeviceEnums.NtpOrders
            ' One record with syslog off, no address, port 514 and UDP serves both resets
            ' below. 514 is the standard syslog UDP port.
            Dim SysLogDData As New dbNetwork
            SysLogDData.MacNum = MacNum
            SysLogDData.SysLogD = False
            SysLogDData.SysLogDIP = String.Empty
            SysLogDData.SysLogDPort = DEF_SYSLOG_PORT
            SysLogDData.SyslogDTransport = DeviceEnums.SyslogTransport.UDP

            ' A type without syslog has the whole syslog record reset. A type with syslog but
            ' no TCP transport has only the transport reset.
            If (DEVINFO(DevType).HasSyslog = False) Then
                If (dbAccess.Network_UpdateSyslogData(SysLogDData, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

            ElseIf (DEVINFO(DevType).SyslogTcp.HasFeature(FeatSet, VersObj) = False) Then
                'RESET THE TRANSFER PROTOCOL TO UDP IF TCP SYSLOG TRANSPORT IS NOT SUPPORTED
                If (dbAccess.Network_UpdateSyslogTcp(SysLogDData, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (DEVINFO(DevType).StunServer.HasFeature(VersObj) = False) Then
                'RESET THE SIP STUN SERVER IP ADDRESS IF IT IS NOT SUPPORTED
                If (dbAccess.Network_UpdateStunServer(MacNum, "", Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (DEVINFO(DevType).SIPExternIP.HasFeature(VersObj) = False) Then
                'Reset the SIP External IP address to default if not supported
                If (dbAccess.Network_UpdateSIPExternIP(MacNum, "", Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Remaining actions apply to TIME VALUES ONLY.......
            If (DEVINFO(DevType).TimeLevel = DeviceEnums.TimeLevels.None) Then
                ' The time server address is cleared only for types with no time level and no
                ' web config. An unsupported NtpMultiServers alone triggers the server and
                ' order reset below but keeps this address.
                If (DEVINFO(DevType).AllowWebConfig = False) Then
                    CleanTimeData = True

                    'RESET THE TIME SERVER IP ADDRESS IF IT IS NOT SUPPORTED
                    If (dbAccess.Network_UpdateTimeServer(MacNum, "", Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (DEVINFO(DevType).NtpMultiServers.HasFeature(FeatSet, VersObj) = False) Then
                'Delete records if device is not supported
                CleanTimeData = True
            End If

            ' Example: a type whose time level is not none but which lacks multiple NTP
            ' servers still loses all TimeServers records and gets its default NTP order.
            If (CleanTimeData = True) Then
                'REMOVE ALL TIMESERVERS IF NTP IS NOT ACTIVE OR A DEVICE THAT ONLY USES ALTERNATE SERVERS BUT CHECKS DEFAULT FW SERVER
                If (dbAccess.TimeServers_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'Reset OptionTime value back to the default val if it no longer exists on box
                NtpOrder = DEVINFO(DevType).DefaultNtpOrder
                If (dbAccess.Network_UpdateNtpOrder(MacNum, NtpOrder, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Reset the LLMNR value
            If (DEVINFO(DevType).LLMNR.HasFeature(FeatSet, VersObj) = False) Then
                ' LLMNR is reset to True, not False, when unsupported.
                If (dbAccess.Network_UpdateLLMNR(MacNum, True, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any Nortel values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanNortel(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim Changed As Boolean

        Try
            RetVal = True

            Dim CleanAll As Boolean = False
            Dim CleanMaps As Boolean = False
            Dim CleanProps As Boolean = False

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            ' Unsupported Nortel sets all three flags, so the map and property deletes also
            ' run after the full delete.
            If (DEVINFO(DevType).HasNortel = False) Then
                'DELETE ALL NORTEL DATA IF DEVICE TYPE DOES NOT ALLOW IT
                CleanAll = True
                CleanMaps = True
                CleanProps = True

            Else
                'DELETE NORTEL GROUP ASSIGNMENT RECORDS IF GROUP CACHE IS NOT USED
                If (DEVINFO(DevType).HasGroupCache = False) Then
                    ' The map and property checks test device-type properties only, not the
                    ' version.
                    CleanMaps = True
                End If

                'Clean Nortel general properties if a received version does not support it
                If (DEVINFO(DevType).HasNortelProps = False) Then
                    CleanProps = True
                End If
            End If

            If (CleanAll = True) Then
                If (dbAccess.Nortel_DeleteAll(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (CleanMaps = True) Then
                If (dbAccess.NortelMaps_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (CleanProps = True) Then
                If (dbAccess.NortelProps_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any Properties values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanProperties(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        ' Every check in this method runs even after an earlier failure. RetVal only records
        ' it.
        Try
            Dim Changed As Boolean

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            'REMOVE TALKBACK COLOR VALUES IF NOT VALID
            If (DEVINFO(DevType).UseTalkbackVals(FeatSet, VersObj) = False) Then
                'RESET TALKBACK COLOR VALUES TO DEFAULTS
                If (dbAccess.Properties_ResetTB(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'REMOVE ALL DOORTIME VALUES SINCE THIS DEVICE IS BASIC LEVEL AND CANNOT HAVE DOOR
            If (DEVINFO(DevType).DoorTime.HasFeature(VersObj) = False) Then
                ' When DoorTime is unsupported, the reset gets False. When DoorTime is
                ' supported but DoorTimeExt is not, it gets True. Keep each flag with its
                ' branch.
                If (dbAccess.Properties_ResetTBDoorTime(MacNum, False, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                'CHECK NORMAL LOCK DOORTIME VALUE IF AN EXTENDED VALUE IS NOT SUPPORTED
                If (DEVINFO(DevType).DoorTimeExt.HasFeature(VersObj) = False) Then
                    If (dbAccess.Properties_ResetTBDoorTime(MacNum, True, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'REMOVE ALL PAGEDELAYS IF THEY DO NOT EXIST ON DEVICES WITH POSIX CAPABLE TIME DATA!!!!!
            If (DEVINFO(DevType).UseSchedInfo = False) Then
                If (dbAccess.Properties_ResetPageDelays(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'CLEAR POSIX TIME STRING IF NOT SUPPORTED
            If (DEVINFO(DevType).TimePosixPossible(FeatSet) = False) Then
                If (dbAccess.Properties_SetPosixString(MacNum, "", Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'RESET TIME FORMAT TO 12 HOUR IF NOT SUPPORTED
            If (DEVINFO(DevType).Fmt24Hour.HasFeature(VersObj) = False) Then
                If (dbAccess.Properties_SetFmt24Hour(MacNum, False, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'REMOVE RELAY CONTROL VALUE IF NO RELAYS CAN EXIST
            If (DEVINFO(DevType).RelayCtl.HasFeature(VersObj) = False) Then
                If (dbAccess.Properties_ResetRelayCtl(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'REMOVE SPEAKER TYPE IF SPECIFIC AUDIO AMPLIFIER IS NOT SUPPORTED
            If (DEVINFO(DevType).SpeakerType.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.Properties_ResetSpeakerType(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'REMOVE PAGE OVERRIDE IF NOT SUPPORTED
            If (DEVINFO(DevType).OverrideOrigPage.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.Properties_ResetDisablePageOverride(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'REMOVE PAGE AUDIO HIGHPASS FILTER IF SET TO ON BUT THAT FEATURE IS NOT SUPPORTED 
            If (DEVINFO(DevType).OutputFilter.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.Properties_SetOutputFilter(MacNum, 0, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'REMOVE SIP SESSIONS IF SIP SESSIONS ARE NOT SUPPORTED BY A DEVICE
            If (DEVINFO(DevType).SIPActive.HasFeature(VersObj) = False) Then
                If (dbAccess.Properties_ResetSIPActive(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Remove Multicast Server if Gmcast Server deos not exist for current device 
            If (DEVINFO(DevType).GMCastActive.HasFeature(VersObj) = False) Then
                If (dbAccess.Properties_ResetGMCastActive(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Setup list of valid codec types for the current device
            Dim CodecList As List(Of DeviceEnums.Codecs) = DEVINFO(DevType).GetSupportedCodecs(FeatSet, VersObj)

            'SET PROPERTIES TO SUPPORTED CODEC IF INCOMPATIBLE CODEC TYPE IS CURRENTLY SELECTED
            If (DEVINFO(DevType).UseHybridPropsRec = True) Then
                'Refresh channels for any boxes with current codec that is not part of the current codec list for the box type
                If (dbAccess.HybridProps_ResetBadCodec(MacNum, CodecList, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If
            ' The codec list built above is shared by the hybrid and reader resets. It is
            ' built on every call, even for types that use neither.
            If DEVINFO(DevType).PropType = DeviceEnums.PropTypes.Admin Then
                If (dbAccess.AdminProps_ResetBadCodec(MacNum, CodecList, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

            End If

            'CLEAR ALL SUPERVISION PROPERTIES FOR THE CURRENT BOX IF SUPERVISION IS DISABLED
            'ALL UNIT SUPPORT THIS FEATURE EVEN IF OLDER UNITS DID NOT HAVE THIS ARCHITECTURE
            If (DEVINFO(DevType).GroundSuper_Main.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.Properties_ResetSupervision(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'CLEAR LAYOUT VALUES FOR THE CURRENT BOX IF NO CHANNELS CAN EXIST TO DISPLAY
            If (DEVINFO(DevType).AllowCallStatusDisplay(FeatSet, VersObj) = False) Then
                If (dbAccess.Properties_SetCallStatus(MacNum, False, 0, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Remove global page volume info if not supported
            If (DEVINFO(DevType).GlobalPageVol.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.Properties_SetGlobalPageVol(MacNum, 0, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'REMOVE LOOPBACK BLOCK IF NOT SUPPORTED
            If (DEVINFO(DevType).RouterVals = True) Then
                ' Loop blocking is checked only on router-value types. Other types keep
                ' whatever is stored.
                If (DEVINFO(DevType).AllowMCLoopBlocking(FeatSet, VersObj) = False) Then
                    'RESET LOOPBACK BLOCKING TO OFF
                    If (dbAccess.Properties_SetMCLoopBlocking(MacNum, False, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Remove any relay values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="FeatSet">Feature set for box type</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumRelays">Number of relays to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanRelays(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByVal NumRelays As Integer, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True
        Dim RetVal As Boolean

        ' Every step runs even after an earlier failure. RetVal only records it.
        Try
            Dim Changed As Boolean
            Dim DeleteAll As Boolean
            Dim RemoveRelayMonGroups As Boolean
            Dim DefRelayFunc As Integer
            Dim RelayFuncList As List(Of Integer)
            Dim ChangedBoxes As HashSet(Of String) = Nothing

            'Initialize return variable so we don't need it later
            RetVal = DefaultReturnValue

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            DeleteAll = False
            RemoveRelayMonGroups = False

            'Setup a variable that may be needed in standard (TI) format for sending
            'Relay function values to the device, but will indicate lockdown if directly updating the database
            DefRelayFunc = DEVINFO(DevType).RelayFuncDefault

            'Setup any relay functions that should be included if a device supports a limited set of functions
            RelayFuncList = DeviceInfo.GetRelayFunctions(DevType, FeatSet)

            'Remove relay records from a box if no relays can exist
            If ((DEVINFO(DevType).IgnoresPropVals = True) Or
                (DEVINFO(DevType).Use848Values = True)) Then
                ' Forcing NumRelays to 0 also makes the code-list delete at the end remove
                ' every category 6 entry for the box.
                NumRelays = 0
                DeleteAll = True
                RemoveRelayMonGroups = True

            Else
                ' Supervision items are all removed when relays are fixed-function or the
                ' limited function list lacks function 8. Otherwise only items for relays
                ' beyond NumRelays go.
                If (DEVINFO(DevType).RelayStyle <> DeviceEnums.RelayStyles.Standard) Then
                    'If device has fixed function relays remove any supervisor settings
                    RemoveRelayMonGroups = True
                ElseIf RelayFuncList.Contains(8) = False Then
                    'If limited Function List does not contain Bypass Relay, remove any supervisor settings
                    RemoveRelayMonGroups = True
                End If
            End If

            'Remove any supervisor settings for bypass relay where we just removed the relay from the vip data for a device
            If (RemoveRelayMonGroups = True) Then
                'REMOVE ALL DEVSUPERITEM RECORDS FOR THIS BOX WHEN DEVICE TYPE DOES NOT SUPPORT RELAYS
                If (dbAccess.RelaySupervise_DeleteForBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                'Remove any extra referneces to nonexistant relays
                If (dbAccess.RelaySupervise_DeleteExtra(MacNum, NumRelays, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            'Delete All Relay Records If needed
            If (DeleteAll = True) Then
                If (dbAccess.Relays_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                'REMOVE ANY RELAY RECORDS ABOVE THE CURRENT COUNT
                If (dbAccess.Relays_DeleteExtra(MacNum, NumRelays, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'RESET FUNCTIONS BASED UPON QUICKSETUP VALUES OR LAYOUT
                If (dbAccess.Relays_ResetFunctions(MacNum, DefRelayFunc, RelayFuncList, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'REMOVE RELAY FAIL VALUE IF NOT SUPPORTED
                If (DEVINFO(DevType).RelayFailThreshold.HasFeature(VersObj) = False) Then
                    If (dbAccess.Relays_ResetFailThreshold(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'REMOVE 'SUPERVISOR RELAY NOTIFY DELAY' VALUE IF NOT SUPPORTED
                If (DEVINFO(DevType).SuperRelayDelay.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.Relays_ResetNotifyDelay(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'RESET RELAY AUDIO TONE TO NONE IF DEVICE DOES NOT USE RELAY TONES
                If (DEVINFO(DevType).UseLocalRelayTone(FeatSet, VersObj) = False) Then
                    If (dbAccess.Relays_ResetRelayTone(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'RESET RELAY DOOR TIME IF DEVICE DOES NOT USE LOCAL DOOR TIMES
                If (DEVINFO(DevType).UseLocalDoorTime(FeatSet, VersObj) = False) Then
                    If (dbAccess.Relays_ResetDoorTime(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'REMOVE RELAY PRIORITY IF NOT SUPPORTED
                If (DEVINFO(DevType).RelayPriority.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.Relays_ResetPriority(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'REMOVE ANY CODELIST ENTRIES FOR EXTRA RELAY RECORDS
            If (dbAccess.CodeList_DeleteExtra(MacNum, 6, NumRelays, ChangedBoxes) = False) Then
                ' This runs in both branches, with a count of 0 when all relays were deleted.
                ' CleanIOControl also empties category 6 when the I/O dial code is
                ' unsupported.
                RetVal = False

            ElseIf (SetCodeListUpdateRequired(ChangedBoxes) = False) Then
                RetVal = False
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function CleanScope(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        'Purpose: Remove any references to Scope entries that the device no longer supports

        Try
            ' All work here happens only when scope definitions are unsupported. Otherwise the
            ' method returns True without reading anything.
            Dim RetVal As Boolean = True
            Dim GroupID As String
            Dim Changed As Boolean
            Dim ScopeID As Integer
            Dim ChangedBoxes As HashSet(Of String) = Nothing
            Dim GroupList As List(Of dbGroup) = Nothing

            'Initialize return variable so we don't need it later
            WasChanged = False

            'Delete scope definitions if not supported
            If (DEVINFO(DevType).ScopeDefs.HasFeature(VersObj) = False) Then
                'Remove and items from the db that are identified for group assignment
                If (dbAccess.ScopeItems_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'Remove any reference to groups that are scope specific
                If (dbAccess.Groups_GetByBox(MacNum, GroupList) = False) Then
                    RetVal = False

                ElseIf ((GroupList IsNot Nothing) AndAlso (GroupList.Count > 0)) Then
                    ' A failure on one group does not stop the loop. Remaining groups are
                    ' still processed, and False is returned at the end.
                    For Each CurGroup As dbGroup In GroupList
                        GroupID = CurGroup.GroupID
                        ScopeID = CurGroup.ScopeID

                        ' Groups with an empty ID or scope 0 are skipped.
                        If ((Len(GroupID) > 0) And (ScopeID <> 0)) Then
                            If (CurGroup.MacNum = MacNum) Then
                                ' A group owned by this box keeps existing, and only its scope
                                ' is set back to 0.
                                If (dbAccess.Groups_SetScopeID(MacNum, GroupID, 0) = False) Then
                                    RetVal = False
                                End If

                            ElseIf (CurGroup.MacNum = "00-00-00-00-00-00") Then
                                'REMOVE MEMBER LIST ITEMS 
                                If (dbAccess.GroupMemList_DeleteItems(MacNum, GroupID, ChangedBoxes) = False) Then
                                    ' For groups owned by this address, every reference this
                                    ' box holds to the group is removed across the member, SIP
                                    ' audio, select, DTMF, Nortel map, flasher and threat
                                    ' tables. Groups owned by any other box are left alone.
                                    RetVal = False

                                ElseIf ((ChangedBoxes IsNot Nothing) AndAlso (ChangedBoxes.Count > 0)) Then
                                    If (ChangedBoxes.Contains("00-00-00-00-00-00") = True) Then
                                        ' When the returned set holds this address,
                                        ' GroupMemList is flagged by device condition instead
                                        ' of by box list.
                                        dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupMemList)

                                    Else
                                        dbAccess.Boxes_SetUpdateRequired(True, ChangedBoxes)
                                    End If
                                End If

                                'REMOVE MEMBER LIST ITEMS 
                                If (dbAccess.GroupMemList_DeleteFromDevice(MacNum, GroupID, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If

                                'DELETE SIP AUDIO GROUP ITEMS
                                If (dbAccess.SIPAudioGroups_DeleteBoxGroup(MacNum, GroupID, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If

                                'DELETE SELECT GROUP ITEMS
                                If (dbAccess.GroupSelect_DeleteBoxGroup(MacNum, GroupID, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If

                                'DELETE DTMF AUTO GROUP ITEMS
                                If (dbAccess.GroupDTMF_DeleteBoxGroup(MacNum, GroupID, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If

                                'DELETE FOREIGN DTMF ALARM CODES
                                If (dbAccess.NortelMaps_DeleteBoxGroup(MacNum, GroupID, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If

                                'RESET FLASHER GROUP VALUES TO DISABLED OF SET TO FLASH ON THIS BOX OR CHANNEL
                                If (dbAccess.FlashGroups_DeleteBoxGroup(MacNum, GroupID, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If

                                'REMOVE THREAT GROUP ASSIGMENTS FOR DELETED GROUPS IF RECEIVED VERSION DOES NOT SUPPORT
                                If (dbAccess.ThreatGroups_DeleteBoxGroup(MacNum, GroupID, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If
                            End If
                        End If
                    Next CurGroup
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any security values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="FeatSet">Feature set for box</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanSecurity(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean

        Dim Changed As Boolean
        Dim UseSecurity As Boolean
        Dim CleanAll As Boolean
        Dim CleanPorts As Boolean
        Dim CleanDest As Boolean

        Try
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            CleanAll = False
            CleanPorts = False
            CleanDest = False

            'GET GLOBAL 
            If (dbAccess.SecureSystem_GetUseSecurity(UseSecurity) = False) Then
                ' If the global flag cannot be read, nothing is cleaned and False is returned.
                ' With global security off, nothing is cleaned and True is returned.
                RetVal = False

            ElseIf (UseSecurity = True) Then
                'CHECK BOX SPECIFIC FEATURES ONLY WHEN GLOBAL SECURITY IS TURNED ON
                If (DEVINFO(DevType).HasSecurity(FeatSet, VersObj) = False) Then
                    CleanAll = True
                    CleanPorts = True
                    CleanDest = True
                Else
                    If (DEVINFO(DevType).SecureSource.HasFeature(FeatSet, VersObj) = False) Then
                        CleanPorts = True
                    End If

                    If (DEVINFO(DevType).SecureDest.HasFeature(FeatSet, VersObj) = False) Then
                        CleanDest = True
                    End If
                End If

                ' Channels and ports are removed before the main site record. Without any
                ' security support, all three go.
                If (CleanDest = True) Then
                    'DELETE SECURED CHANNEL RECORDS
                    If (dbAccess.SecureChannels_Delete(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (CleanPorts = True) Then
                    'DELETE SECURED PORT ENTRIES SINCE THE DEVICE DID NOT USE PORT SECURING
                    If (dbAccess.SecurePorts_Delete(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (CleanAll = True) Then
                    'DELETE MAIN SECURED SITE RECORD SINCE THE DEVICE DID NOT USE SECURED DATA
                    If (dbAccess.SecureBoxes_DeleteMain(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                Else
                    ' The secure stamp is refreshed only when the main record is kept and a
                    ' channel or port delete reported a change.
                    If ((WasChanged = True) AndAlso (dbAccess.SecureBoxes_SetSecureStamp(MacNum) = False)) Then
                        RetVal = False
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any serial properties values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumPorts">Number of serial channels to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanSerialProps(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByVal NumPorts As Integer, ByRef WasChanged As Boolean) As Boolean

        Try
            Dim RetVal As Boolean
            Dim Changed As Boolean

            'Initialize return variable so we don't need it later
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            ' Types without serial properties, and negative counts, both become 0, so every
            ' serial port record for the box is removed.
            If (DEVINFO(DevType).HasSerialProps = False) Then
                'Remove serial port properties if no serial input options are supported
                NumPorts = 0
            ElseIf (NumPorts <= 0) Then
                NumPorts = 0
            End If

            'Remove any serial port records for the current box if none exist
            If (dbAccess.SerialProps_DeleteExtra(MacNum, NumPorts, Changed) = False) Then
                RetVal = False

            ElseIf (Changed = True) Then
                WasChanged = True
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Remove any SIP values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumAudioChannels">Total number of audio channels for this device</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanSIP(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByVal NumAudioChannels As Integer, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean

        Dim Changed As Boolean
        Dim NumSIPChannels As Integer
        Dim CleanAudioGroups As Boolean
        Dim CleanServers As Boolean
        Dim CleanChnl As Boolean
        Dim CleanTrunk As Boolean
        Dim CleanChnlCtrl As Boolean
        Dim CleanExten As Boolean
        Dim CleanAddress As Boolean
        Dim CleanTLSTrans As Boolean
        Dim CleanTransport As Boolean
        Dim ChangedBoxes As HashSet(Of String) = Nothing

        Try
            Dim CheckForFix As Boolean
            Dim DevPropInfo As DeviceEnums.UPIPageModes

            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            CheckForFix = False

            ' CheckForFix needs both the SIP settings feature for this version and a SIP level
            ' other than None. Failing either test removes all SIP data for
            ' the box.
            If ((DEVINFO(DevType).SIPSettings.HasFeature(VersObj) = True) AndAlso
                (DEVINFO(DevType).SIPLevel <> DeviceEnums.SIPLevels.None)) Then
                CheckForFix = True
            End If

            ' Without SIP, every flag is set. CleanExten and CleanChnl are set only here, so
            ' the per-extension and per-channel resets in their Else branches run only when
            ' CheckForFix is True.
            If (CheckForFix = False) Then
                CleanAudioGroups = True
                CleanExten = True
                CleanChnl = True
                CleanTrunk = True
                CleanChnlCtrl = True
                CleanTLSTrans = True
                CleanTransport = True
                CleanServers = True
                CleanAddress = True
            Else
                'CHECK DEVICE TYPE CONSTANT RECORD TO SEE IF GROUP ASSIGNMENT IS SUPPORTED BY THIS SYSTEM
                If (DEVINFO(DevType).HasGroupCache = False) Then
                    'DELETE ALL SIP AUDIO GROUP ROUTING AND ASSIGNMENT RECORDS FOR SIP GATEWAY
                    CleanAudioGroups = True
                End If

                ' Audio groups are removed when there is no group cache, or when the SIP level
                ' is not complex. Either test on its own is enough, and the trunk-only audio
                ' group delete is then skipped because the whole set goes.
                If (DEVINFO(DevType).SIPAddressItem = False) Then
                    'DELETE SIP ADDRESS RECORDS AND VALUES THAT USE THEM
                    CleanAddress = True
                End If

                If (DEVINFO(DevType).SIPLevel <> DeviceEnums.SIPLevels.Advanced) Then
                    'DELETE ALL SIP AUDIO GROUP CONFIGURATION RECORDS FOR A SIP GATEWAY WHEN NOT SUPPORTED
                    CleanAudioGroups = True
                End If

                If (DEVINFO(DevType).SIPModeTrunk.HasFeature(FeatSet, VersObj) = False) Then
                    'DELETE ALL SIP TRUNK RECORDS FOR NONSIP GATEWAY
                    CleanTrunk = True
                End If

                'DELETE ALL SIPCONTROL DEFINITION RECORDS FOR CHANNEL BASED BOXES
                If (DEVINFO(DevType).SIPControl.HasFeature(VersObj) = False) Then
                    CleanChnlCtrl = True
                End If

                'RESET SIP TRANSPORT VALUES IF NOT SUPPORTED
                If (DEVINFO(DevType).SIPTransportSupported(FeatSet, VersObj) = False) Then
                    CleanTLSTrans = True
                    CleanTransport = True
                ElseIf (DEVINFO(DevType).SIP_TLSTransport.HasFeature(FeatSet, VersObj) = False) Then
                    CleanTLSTrans = True

                    ' When transport is supported but TLS is not, the box-wide transport value
                    ' is reset only if it is currently 3. The per-channel TLS value and the
                    ' server TLS ports are still reset through CleanTLSTrans.
                    If (dbAccess.Properties_GetSIPTransport(MacNum) = 3) Then
                        CleanTransport = True
                    End If
                End If

                If (DEVINFO(DevType).SIPBackups.HasFeature(VersObj) = False) Then
                    'REMOVE SIPSERVER RECORDS IF THEY ARE NOT SUPPORTED
                    CleanServers = True
                End If
            End If

            If (CheckForFix = True) Then
                'FIRST DELETE ANY SIP CHANNELS ABOVE THE CURRENT COUNT
                NumSIPChannels = DEVINFO.GetNumSIPChannels(DevType, FeatSet, VersObj, NumAudioChannels)
                If (dbAccess.SIPChannels_CleanExtra(MacNum, NumSIPChannels) = False) Then
                    RetVal = False
                End If
            End If

            If (CleanAudioGroups = True) Then
                If (dbAccess.SIPAudioGroups_DeleteBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                If (CleanTrunk = True) Then
                    ' Every trunk-only delete in this method uses channel 9999: audio groups,
                    ' SIP control, extensions, servers, channels and the address list. Change
                    ' them together.
                    If (dbAccess.SIPAudioGroups_DeleteChnl(MacNum, SIP_TRUNK_CHANNEL, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            'DELETE ANY SIPCONTROL RECORDS IF CHANNEL BASED SIP IS NOT SUPPORTED
            If (CleanChnlCtrl = True) Then
                'DELETE SIPCONTROL RECORDS IF THEY ARE NOT SUPPORTED
                If (dbAccess.SIPControl_DeleteBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                If (CleanTrunk = True) Then
                    'DELETE SIPCONTROL RECORDS FOR 'SPECIAL CHANNELS' IF DEVICE DOES NOT SUPPORT THEM
                    If (dbAccess.SIPControl_DeleteChnl(MacNum, SIP_TRUNK_CHANNEL, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (CleanExten = True) Then
                'DELETE EXTENSION RECORDS IF THEY ARE NOT SUPPORTED
                If (dbAccess.SIPExtensions_DeleteBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                'RETURN DEVICE TO USE NO VALUE (-1) FOR SPECIAL CHANNEL IF DEVICE DOES NOT SUPPORT SPECIAL CHANNELS
                If (CleanTrunk = True) Then
                    If (dbAccess.SIPExtensions_DeleteChnl(MacNum, SIP_TRUNK_CHANNEL, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'RETURN DEVICE TO USE NO VALUE (-1) FOR DEST FROM IF DEVICE DOES NOT SUPPORT THESE VALUES
                If (dbAccess.SIPExtensions_ResetAnnounceTo(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'RESET FORWARD ON BUSY VALUES IF THE SPECIFIC DEVICE DOES NOT SUPPORT IT
                If (DEVINFO(DevType).SIPBusyVals.HasFeature(VersObj) = False) Then
                    If (dbAccess.SIPExtensions_ResetFwdBusy(MacNum, Changed) = False) Then
                        RetVal = False
                    End If
                End If

                'DELETE MAXIMUM CALL PER TRUNK CHANNEL IF THE SPECIFIC DEVICE DOES NOT SUPPORT IT
                If ((NumSIPChannels <= 1) Or (DEVINFO(DevType).SIPMultiCall.HasFeature(FeatSet, VersObj) = False)) Then
                    'SET UNITS THAT CAN ONLY HAVE ONE SIP CHANNEL ASSIGNED TO A DEFAULT OPTION
                    If (dbAccess.SIPExtensions_ResetMaxCalls(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'RESET PREANNOUNCE ASSIGMENT IF NOT ALLOWED
                If (DEVINFO(DevType).SIPLevel = DeviceEnums.SIPLevels.Basic) Then
                    If (DEVINFO(DevType).SIPPreAnnBasic.HasFeature(VersObj) = False) Then
                        If (dbAccess.SIPExtensions_ResetPreAnnounce(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If
                End If

                'TURN ON NIGHT RING FLAG IF FORCED AND NOT SUPPORTED 
                If (DEVINFO(DevType).HasSIPNightRingForced(FeatSet, VersObj) = True) Then
                    ' This sets the night ring flag on rather than clearing it. It is the one
                    ' step in this block that turns a value on.
                    If (dbAccess.SIPExtensions_SetNightRingFlag(MacNum, True, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'DELETE NIGHT RING TONE IF NOT ALLOWED OR SHOULD BE SHARED WITH RELAY ALARM
                If (DEVINFO(DevType).HasSIPNightRingTone(FeatSet, VersObj) = False) Then
                    If (dbAccess.SIPExtensions_SetNightRingTone(MacNum, 0, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'DELETE NIGHT RING MIX VALUE IF NOT ALLOWED BY DEVICE OR CHANNEL NOT SET AS A POSSIBLE ALLOW DEVICE
                If (DEVINFO(DevType).HasSIPNightRingOffset(FeatSet, VersObj) = False) Then
                    If (dbAccess.SIPExtensions_SetNightRingOffset(MacNum, 0, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (CleanServers = True) Then
                'DELETE SIPSERVER RECORDS IF THEY ARE NOT SUPPORTED
                If (dbAccess.SIPServers_DeleteBox(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                'DELETE SIPSERVER RECORDS FOR TRUNKS IF TRUNKING NOT SUPPORTED
                If (CleanTrunk = True) Then
                    If (dbAccess.SIPServers_DeleteChnl(MacNum, SIP_TRUNK_CHANNEL, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (CleanChnl = True) Then
                'DELETE SIPCHANNELS RECORDS IF SIP IS NOT SUPPORTED
                If (dbAccess.SIPChannels_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                If (CleanTrunk = True) Then
                    'DELETE SIPCHANNELS RECORDS FOR TRUNKS IF TRUNKING NOT SUPPORTED
                    If (dbAccess.SIPChannels_Delete(MacNum, SIP_TRUNK_CHANNEL, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).SIPRegVals.HasFeature(VersObj) = False) Then
                    'REMOVE SIP INFORMATION FROM SIPCHANNELS TABLE IF SIP CONFIG IS NOT SUPPORTED
                    If (dbAccess.SIPChannels_ResetRegVals(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).SIPCtrlTimers.HasFeature(VersObj) = False) Then
                    'REMOVE SIP CONTROL TIMER VALUES IF NOT SUPPORTED FOR THE DEVICE
                    If (dbAccess.SIPChannels_ResetCtrlTimers(MacNum, DevType, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If

                    'REMOVE SIP CONTROL TIMER VALUES IF NOT SUPPORTED FOR THE DEVICE
                    If (dbAccess.SIPExtensions_ResetCtrlTimers(MacNum, DevType, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).SIPOptTimers.HasFeature(VersObj) = False) Then
                    'REMOVE SIP OPTION TIMER VALUES IF NOT SUPPORTED FOR THE DEVICE
                    If (dbAccess.SIPChannels_ResetOptTimers(MacNum, Changed) = False) Then
                        RetVal = False
                    End If
                End If

                If (DEVINFO(DevType).SIPBusyVals.HasFeature(VersObj) = False) Then
                    'DELETE BUSY MESSAGE TEXT IF NOT SUPPORTED
                    If (dbAccess.SIPChannels_ResetBusyMessage(MacNum, Changed) = False) Then
                        RetVal = False
                    End If
                End If

                If (DEVINFO(DevType).SIPRingTimeout.HasFeature(FeatSet, VersObj) = False) Then
                    'DELETE SIP RING TIMEOUT VALUE IF NOT SUPPORTED
                    If (dbAccess.SIPChannels_ResetRingTimeout(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).SIPVolumes.HasFeature(FeatSet, VersObj) = False) Then
                    'DELETE SIP VOLUME VALUES IF NOT SUPPORTED
                    If (dbAccess.SIPChannels_ResetSIPVolumes(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).SIPBackups.HasFeature(VersObj) = False) Then
                    'Reset ethernet hostnames to default value
                    If (dbAccess.SIPChannels_ResetDNSSrv(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).SIP_SRTP.HasFeature(FeatSet, VersObj) = False) Then
                    'RESET SRTP VALUES IF NOT SUPPORTED
                    If (dbAccess.SIPChannels_ResetSRTP(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                ' Only basic-level SIP gets the itemised channel resets that follow. Any other
                ' level has its complex settings converted to basic values in a single call
                ' instead.
                If (DEVINFO(DevType).SIPLevel = DeviceEnums.SIPLevels.Basic) Then
                    If (DEVINFO(DevType).SIPVOXSilence.HasFeature(VersObj) = False) Then
                        If (dbAccess.SIPChannels_ResetVoxSilence(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    If (DEVINFO(DevType).PropType = DeviceEnums.PropTypes.UPI) Then
                        ' The UPI interface mode is read only for UPI property types. Every
                        ' other type passes NotSet when deciding whether auto destinations are
                        ' used.
                        DevPropInfo = dbAccess.UPIProps_GetIFMode(MacNum)
                    Else
                        DevPropInfo = DeviceEnums.UPIPageModes.NotSet
                    End If

                    If (DEVINFO(DevType).UseSIPAutoDest(FeatSet, VersObj, DevPropInfo) = False) Then
                        'DELETE SIP PRIMARY AUTO DESTINATION IF NOT SUPPORTED
                        If (dbAccess.SIPChannels_ResetAutoDest(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    Else
                        Dim SecondDestHasFeat As Boolean = DEVINFO(DevType).SIPSecAutoDest.HasFeature(VersObj)
                        Dim SecondMultiDestHasFeat As Boolean = DEVINFO(DevType).SIPTrunkMultiDest.HasFeature(FeatSet, VersObj)
                        ' With neither secondary feature, one reset without a flag clears the
                        ' secondary destination. If only multi-destination is unsupported, the
                        ' reset gets True. If only the single secondary destination is
                        ' unsupported, it gets False. With both supported, nothing is reset.
                        If ((SecondDestHasFeat = False) And (SecondMultiDestHasFeat = False)) Then
                            'DELETE SIP BACKUP AUTO DESTINATION IF NOT SUPPORTED BY BOX
                            If (dbAccess.SIPChannels_ResetSecAutoDest(MacNum, Changed) = False) Then
                                RetVal = False

                            ElseIf (Changed = True) Then
                                WasChanged = True
                            End If

                        Else
                            If (SecondMultiDestHasFeat = False) Then
                                If (dbAccess.SIPChannels_ResetSecAutoDest(MacNum, True, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If
                            End If

                            If (SecondDestHasFeat = False) Then
                                If (dbAccess.SIPChannels_ResetSecAutoDest(MacNum, False, Changed) = False) Then
                                    RetVal = False

                                ElseIf (Changed = True) Then
                                    WasChanged = True
                                End If
                            End If
                        End If
                    End If

                    If (DEVINFO(DevType).SIPRelayTone.HasFeature(VersObj) = False) Then
                        'DELETE SIP RELAY TONE VALUE IF NOT SUPPORTED
                        If (dbAccess.SIPChannels_ResetRelayTone(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    If (DEVINFO(DevType).SIPCallerID.HasFeature(VersObj) = False) Then
                        'DELETE SIP CALLER ID VALUES IF NOT SUPPORTED
                        If (dbAccess.SIPChannels_ResetCallerID(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    If (DEVINFO(DevType).SIPChannelMapping.HasFeature(FeatSet, VersObj) = False) Then
                        'DELETE SIP CHANNEL MAPPING RECORD IF NOT USED
                        If (dbAccess.SIPChannels_ResetVIPChannels(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If

                    If (DEVINFO(DevType).SIPTrunkDialCode.HasFeature(FeatSet, VersObj) = False) Then
                        'DELETE SIP DIAL CODE VALUES IF NOT SUPPORTED
                        If (dbAccess.SIPChannels_ResetReqDialCode(MacNum, Changed) = False) Then
                            RetVal = False

                        ElseIf (Changed = True) Then
                            WasChanged = True
                        End If
                    End If
                Else
                    'CONVERT ANY COMPLEX SIP SETTINGS TO BASIC TYPE SETTINGS FOR BASIC SIP SERVER
                    If (dbAccess.SIPChannels_ResetBasicVals(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            If (CleanAddress = True) Then
                'DELETE ADDRESS LIST IF NOT SUPPORTED
                If (dbAccess.SIPAddressList_DeleteItems(MacNum, ChangedBoxes) = False) Then
                    RetVal = False
                End If
            Else
                If (CleanTrunk = True) Then
                    'DELETE ADDRESS LIST FOR TRUNK CHANNELS IF TRUNKING NOT SUPPORTED
                    If (dbAccess.SIPAddressList_DeleteItems(MacNum, True, SIP_TRUNK_CHANNEL, ChangedBoxes) = False) Then
                        RetVal = False
                    End If
                End If
            End If

            'SET UP SIPADDRESS TABLE IF ANY ITEMS SHOULD BE FLAGGED AS CHANGED
            If (ChangedBoxes IsNot Nothing) Then
                If (ChangedBoxes.Count > 0) Then
                    ' When the returned set holds this address, SIPAddressList is flagged
                    ' by device condition instead of by box list.
                    If (ChangedBoxes.Contains("00-00-00-00-00-00") = True) Then
                        dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.SIPAddressList)

                    Else
                        dbAccess.Boxes_SetUpdateRequired(True, ChangedBoxes)
                    End If
                End If
            End If

            If (CleanTrunk = True) Then
                'RESET SIP TRUNKSTATE IF DEVICE DOES NOT TRUNK
                If (dbAccess.Properties_ResetSIPTrunkState(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (CleanTransport = True) Then
                'REMOVE SIP TRANSPORT VALUE FOR ALL DEVICE CHANNELS
                If (dbAccess.Properties_SetSIPTransport(MacNum, DeviceEnums.SIPTransports.Unknown, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            If (CleanTLSTrans = True) Then
                'IF THE DEVICE PER LINE TRANSPORT VALUE IS NOT SUPPORTED THEN DELETE THE VALUE IF EXISTS ON CHANNELS
                If (CleanChnl = False) Then
                    If (dbAccess.SIPChannels_ResetTLSTransport(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (CleanServers = False) Then
                    'IF THE SERVER IS TO BE KEPT CHECK THE TLS PORT VALUGE
                    If (dbAccess.SIPServers_ResetTLSPorts(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any sign values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="FeatSet">Feature set</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanSigns(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        ' Sign option changes are made in memory on SignItem and written once at the end
        ' through Signs_AddEdit, and only if at least one value moved.
        Try
            Dim RetVal As Boolean
            Dim Changed As Boolean
            Dim WasChangedFromDef As Boolean
            Dim MaxBrightness As Integer
            Dim TimeBright As Boolean
            Dim TempBright As Integer

            Dim SignItem As dbSign = Nothing

            'Initialize return variable so we don't need it later
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            WasChangedFromDef = False

            'Store max brightness
            MaxBrightness = DEVINFO(DevType).GetSignMaxBrightness(FeatSet)

            'Set a flag to indicate if individual time brightness settings are supported
            TimeBright = DEVINFO(DevType).Sign_TimedBrightness.HasFeature(FeatSet, VersObj)

            'Delete sign counter down setups if they are not supported
            If (DEVINFO(DevType).SignCD_Main.HasFeature(FeatSet, VersObj) = False) Then
                ' Countdown records are removed on their own test, independent of and before
                ' the sign support check.
                If (dbAccess.Countdown_Delete(MacNum, Changed) = False) Then
                    RetVal = False
                End If
            End If

            'Delete sign information if signs are not supported 
            If (DEVINFO(DevType).Sign_Main.HasFeature(FeatSet, VersObj) = False) Then
                'Remove sign items by devtype that are not supported (verses high current count or other methods today)
                If (dbAccess.Signs_Delete(MacNum, Changed) = False) Then
                    RetVal = False
                End If

                'DELETE INDIVIDUAL TIME BRIGHTNESS RECORDS IF THEY ARE NOT SUPPORTED BY CURRENT VERSION
                If (dbAccess.SignBrightness_Delete(MacNum, Changed) = False) Then
                    RetVal = False
                End If
            Else
                'Delete time based settings if not supported for current device
                If (TimeBright = False) Then
                    If (dbAccess.SignBrightness_Delete(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                Else
                    ' With timed brightness supported, the per-time records are kept and
                    ' passed MaxBrightness from GetSignMaxBrightness(FeatSet). Without it,
                    ' those records are deleted.
                    If (dbAccess.SignBrightness_ResetMax(MacNum, MaxBrightness, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'DELETE UNSUPPORTED SIGN TYPE OPTIONS IF NEEDED
                If (dbAccess.Signs_GetItem(MacNum, SignItem) = True) Then
                    ' If the sign record cannot be read, option cleanup is skipped without
                    ' reporting failure.
                    Dim ValidOptions As HashSet(Of Integer)

                    'REMOVE ANY UNSUPPORTED TEXT COLOR VALUES
                    If (SignItem.TextColor <> 1) Then
                        ' Each option follows the same rule. A value already at its default is
                        ' left alone. Otherwise it is reset when the feature is unsupported,
                        ' or when the feature set lists allowed values, the current value is
                        ' not among them, and the default is. An empty list, or one without
                        ' the default, leaves the value unchanged.
                        If (DEVINFO(DevType).HasSignTextColor(FeatSet, VersObj) = False) Then
                            SignItem.TextColor = 1
                            WasChangedFromDef = True
                        Else
                            ValidOptions = FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor)
                            If ((ValidOptions.Count > 0) AndAlso
                                (ValidOptions.Contains(SignItem.TextColor) = False) AndAlso
                                (ValidOptions.Contains(1) = True)) Then
                                ' Example: allowed values {1, 3} with 5 stored resets to 1,
                                ' while allowed {3, 4} with 5 stored keeps 5 because the
                                ' default is not allowed either.
                                SignItem.TextColor = 1
                                WasChangedFromDef = True
                            End If
                        End If
                    End If

                    'Remove any unsupported clock color values
                    If (SignItem.ClockColor <> 1) Then
                        If (DEVINFO(DevType).Sign_ClockColor.HasFeature(FeatSet, VersObj) = False) Then
                            SignItem.ClockColor = 1
                            WasChangedFromDef = True
                        Else
                            ValidOptions = FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor)
                            If ((ValidOptions.Count > 0) AndAlso
                                (ValidOptions.Contains(SignItem.ClockColor) = False) AndAlso
                                (ValidOptions.Contains(1) = True)) Then
                                SignItem.ClockColor = 1
                                WasChangedFromDef = True
                            End If
                        End If
                    End If

                    'REMOVE ANY UNSUPPORTED CLOCK DEF VALUES
                    If (SignItem.ClockFormat <> 11) Then
                        If (DEVINFO(DevType).Sign_ClockFormat.HasFeature(FeatSet, VersObj) = False) Then
                            SignItem.ClockFormat = 11
                            WasChangedFromDef = True
                        Else
                            ValidOptions = FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockFormat)
                            If ((ValidOptions.Count > 0) AndAlso
                                (ValidOptions.Contains(SignItem.ClockFormat) = False) AndAlso
                                (ValidOptions.Contains(11) = True)) Then
                                SignItem.ClockFormat = 11
                                WasChangedFromDef = True
                            End If
                        End If
                    End If

                    'REMOVE ANY UNSUPPORTED LANGUAGE VALUES
                    If (SignItem.Language <> 1) Then
                        If (DEVINFO(DevType).Sign_Language.HasFeature(FeatSet, VersObj) = False) Then
                            SignItem.Language = 1
                            WasChangedFromDef = True
                        Else
                            ValidOptions = FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_Language)
                            If ((ValidOptions.Count > 0) AndAlso
                                (ValidOptions.Contains(SignItem.Language) = False) AndAlso
                                (ValidOptions.Contains(1) = True)) Then
                                SignItem.Language = 1
                                WasChangedFromDef = True
                            End If
                        End If
                    End If

                    'TURN OFF TIMED BRIGHTNESS IF NOT SUPPORTED
                    If (TimeBright = False) Then
                        If (SignItem.TimedBrightness = True) Then
                            SignItem.TimedBrightness = False
                            WasChangedFromDef = True
                        End If
                    End If

                    If (DEVINFO(DevType).Sign_EcoMode.HasFeature(FeatSet, VersObj) = False) Then
                        'Clear ON features from ECO Mode if not supported
                        If (SignItem.EcoMode = True) Then
                            SignItem.EcoMode = False
                            WasChangedFromDef = True
                        End If

                        If (SignItem.EcoMinutes <> 5) Then
                            SignItem.EcoMinutes = 5
                            WasChangedFromDef = True
                        End If
                    End If

                    'RESET LIGHT LEVELS IF NOT SUPPORTED BY CURRENT DEVICE  
                    If (DEVINFO(DevType).Sign_LightSensor.HasFeature(FeatSet, VersObj) = False) Then
                        ' Losing the light sensor also turns eco mode off and resets the eco
                        ' minutes, even when eco mode itself is supported.
                        If (SignItem.LowRaw <> 4) Then
                            SignItem.LowRaw = 4
                            WasChangedFromDef = True
                        End If

                        If (SignItem.HighRaw <> 48) Then
                            SignItem.HighRaw = 48
                            WasChangedFromDef = True
                        End If

                        'Clear ON features from ECO Mode if not supported
                        If (SignItem.EcoMode = True) Then
                            SignItem.EcoMode = False
                            WasChangedFromDef = True
                        End If

                        If (SignItem.EcoMinutes <> 5) Then
                            SignItem.EcoMinutes = 5
                            WasChangedFromDef = True
                        End If

                        'Reset max and min brightness to defaults if needed
                        If (DEVINFO(DevType).Sign_FixedBrightness.HasFeature(FeatSet, VersObj) = False) Then
                            ' Example: MaxBrightness 20 gives a maximum of 12 and a minimum of
                            ' 3, while MaxBrightness 2 gives 2 for both. These values are only
                            ' written when fixed brightness is also unsupported.
                            TempBright = Math.Min(12, MaxBrightness)
                            If (SignItem.MaxBrightness <> TempBright) Then
                                SignItem.MaxBrightness = TempBright
                                WasChangedFromDef = True
                            End If

                            TempBright = Math.Min(3, MaxBrightness)
                            If (SignItem.MinBrightness <> TempBright) Then
                                SignItem.MinBrightness = TempBright
                                WasChangedFromDef = True
                            End If
                        End If
                    End If

                    'WRITE IT BACK IF ANY UPDATES WERE MADE
                    If (WasChangedFromDef = True) Then
                        ' WasChanged is set only after the write succeeds.
                        If (dbAccess.Signs_AddEdit(SignItem) = False) Then
                            RetVal = False

                        Else
                            WasChanged = True
                        End If
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function CleanStrobe(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Try
            Dim RetVal As Boolean
            Dim Changed As Boolean

            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            'Delete strobe master sync code if not supported
            If (DEVINFO(DevType).HasStrobeProps = True) Then
                ' Only types with strobe properties are touched. The priority is reset to 0
                ' when unsupported.
                If (DEVINFO(DevType).StrobeAdvanced.HasFeature(VersObj) = True) Then
                    If (dbAccess.Strobe_SetSyncMaster(MacNum, False, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                Else
                    'Filed was intially for syncing the old dual strobe units
                    'Adv Strobes will require Phase mode ON (instead of OFF field value)
                    If (dbAccess.Strobe_SetSendAudio(MacNum, False, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                'DELETE PRIORITY SETTING IF NOT SUPPORTED
                If (DEVINFO(DevType).StrobePriority.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.Strobe_SetPriority(MacNum, 0, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any threatlevel values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="FeatSet">Device feature set</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanThreatLevels(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim NumLevels As Integer
        Dim Changed As Boolean

        Try
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            'Remove all threat levels unless the current device and version allow others
            NumLevels = DEVINFO(DevType).GetThreatLevelCount(FeatSet)
            ' A count of 0 removes every threat group and level. Otherwise group assignments
            ' for levels beyond the count go first, then the level definitions.
            If (NumLevels = 0) Then
                If (dbAccess.ThreatGroups_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                If (dbAccess.ThreatLevels_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

            Else
                'DELETE GROUP ASSIGNMENTS FOR ANY EXTRA LEVEL VALUES
                If (dbAccess.ThreatGroups_DeleteExtra(MacNum, NumLevels, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'DELETE LEVEL DEFINITIONS FOR ANY EXTRA LEVELS
                If (dbAccess.ThreatLevels_DeleteExtra(MacNum, NumLevels, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function CleanUPIProps(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Dim ChangedVal As Boolean

        Try
            CleanUPIProps = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            ' Only UPI property types are checked. Other types return True unchanged through
            ' the function name.
            If (DEVINFO(DevType).PropType = DeviceEnums.PropTypes.UPI) Then
                If (DEVINFO(DevType).FXOOutOrig.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.UPIProps_ResetFXOOutOrig(MacNum, ChangedVal) = False) Then
                        CleanUPIProps = False

                    ElseIf (ChangedVal = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).DialToneType.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.UPIProps_ResetDialToneType(MacNum, ChangedVal) = False) Then
                        CleanUPIProps = False

                    ElseIf (ChangedVal = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).FXOOutVolume.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.UPIProps_ResetFXOOutVolumes(MacNum, ChangedVal) = False) Then
                        CleanUPIProps = False

                    ElseIf (ChangedVal = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).AutoDTMFDes.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.UPIProps_ResetAutoDTMF(MacNum, ChangedVal) = False) Then
                        CleanUPIProps = False

                    ElseIf (ChangedVal = True) Then
                        WasChanged = True
                    End If
                End If
            End If

        Catch ex As Exception
            CleanUPIProps = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Remove any video values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="StreamsOnly">Only fix values related to streaming capacity</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Public Function CleanVideo(ByVal MacNum As String, ByVal DevType As Integer, ByVal StreamsOnly As Boolean, ByRef WasChanged As Boolean) As Boolean

        Const DefaultReturnValue As Boolean = True

        ' StreamsOnly True limits cleanup to stream-count limits. It skips the phone system
        ' repair, the deletion of an invalid camera stream setting, and the validity and
        ' default-value deletions for config types 4, 5 and 7. CleanDevice always passes
        ' False, so it gets the full check.
        Try
            Dim Key As String
            Dim PhoneSystem As Integer
            Dim CamLimit As Integer
            Dim Limit As Integer
            Dim VideoMain As dbVideoMain = Nothing
            Dim VideoParam As dbVideoParam = Nothing
            Dim DefItem As dbVideoDef = Nothing
            Dim CamConfig As dbVideoConfig = Nothing
            Dim CfgDict As Dictionary(Of String, dbVideoConfig) = Nothing
            Dim DefDict As Dictionary(Of String, dbVideoDef) = Nothing
            Dim UpdateMain As Boolean
            Dim DeleteConfig As Boolean

            'Initialize return variable so we don't need it later
            CleanVideo = DefaultReturnValue

            'Start by initializing return value to True and then clearing if error condition is found
            WasChanged = False

            'RETURN SUCCESS IF DEVICE DOES NOT SUPPPORT VIDEO OR VIDEO RECORDS ARE NOT DEFINED
            If ((DEVINFO(DevType).HasVideo = False) OrElse String.IsNullOrWhiteSpace(dbAccess.VideoVersion_GetVersion(MacNum))) Then
                ' A type without video, or a box whose video version is blank, returns True
                ' with WasChanged False and touches no video record.
                Return True
            End If

            'MAKE SURE THE CURRENT PHONE SYSTEM VALUE IS VALID
            If (dbAccess.VideoMain_GetItem(MacNum, VideoMain) = False) Then
                CleanVideo = False
            Else
                'SAVE THE CURRENT PHONE SYSYEM VALUE
                PhoneSystem = VideoMain.PhoneSystem

                If (StreamsOnly = False) Then
                    'BE SURE THAT THE CURRENT ACTIVE PARAMETER FOR THE PHONE SYSTEM IS VALID
                    If (dbAccess.VideoParams_IsValid(MacNum, 1, PhoneSystem) = False) Then
                        'THIS IS UNUSUAL AND INDICATES AN ERROR IF YOU GET HERE
                        UpdateMain = True

                        'FORCE VALUE TO 1 FOR A RESTORE
                        PhoneSystem = 1
                        ' The phone system is forced to 1 only on a full check. The change is
                        ' saved later through UpdateMain, and the defaults below are read for
                        ' the forced value, not the stored one.
                        VideoMain.PhoneSystem = PhoneSystem
                    End If
                End If

                'GET THE LIMITS THAT ARE POSSIBLE BY OTHER FIELDS FOR THIS PHONE SYSTEM
                If (dbAccess.VideoDefs_GetItems(MacNum, PhoneSystem, DefDict) = False) Then
                    CleanVideo = False
                Else
                    'GET THE LIMITING FACTOR FOR THE NUMBER OF CAM STREAMS FOR THIS PHONESYSTEM AND MODEL
                    Limit = 0
                    ' CamLimit starts at -1, meaning no stream setting was found. It takes the
                    ' phone system default first. It is then replaced by the box's own cam
                    ' stream setting, but only if VideoParams_IsValid accepts that setting.
                    CamLimit = -1
                    Key = dbVideoDef.BuildKey(PhoneSystem, 2, 0)
                    ' If no default entry exists and the config holds no valid cam stream
                    ' setting, CamLimit stays -1 and no stream limit is applied below.
                    If (DefDict.TryGetValue(Key, DefItem) = True) Then CamLimit = DefItem.ItemValue

                    If (dbAccess.VideoConfig_GetItems(MacNum, CfgDict) = False) Then
                        CleanVideo = False
                    Else
                        'CHECK FOR A CAM STREAM SETTING IN THE CONFIG RECORDS
                        If (CfgDict.Count > 0) Then
                            Key = dbVideoConfig.BuildKey(2, 0)
                            If (CfgDict.TryGetValue(Key, CamConfig) = True) Then
                                'MAKE SURE THE SELECTED CAM STREAM VALUE IS VALID
                                If (dbAccess.VideoParams_IsValid(MacNum, CamConfig.ParamType, CamConfig.ItemValue) = True) Then
                                    CamLimit = CamConfig.ItemValue

                                Else
                                    'REMOVE UNSUPPORTED DATA IF CLEANUP IS SET TO CHECK ALL VALUES
                                    If (StreamsOnly = False) Then
                                        ' The invalid entry is also dropped from CfgDict here,
                                        ' before the enumerator below is created. Removing
                                        ' dictionary entries while enumerating would throw, so
                                        ' the loop further down deletes only from the database
                                        ' and never edits CfgDict.
                                        If (dbAccess.VideoConfig_Delete(MacNum, CamConfig.ParamType, CamConfig.StreamID) = False) Then
                                            CleanVideo = False
                                        Else
                                            'FLAG IF VALUES WERE DELETED
                                            WasChanged = True

                                            'ALSO REMOVE THE VALUE FROM THE CONFIG LIST 
                                            CfgDict.Remove(Key)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        'GET THE ADJUSTMENTS TO THE STREAM LIMITS BASED ON STREAM COUNT AS DEFINED FOR THE BOX
                        If CamLimit >= 0 Then
                            ' Limit stays 0 when CamLimit is -1 or the parameter lookup fails.
                            ' Every limit test below requires Limit above 0, so in that case
                            ' no entry is removed for exceeding a limit.
                            If (dbAccess.VideoParams_GetItem(MacNum, 2, CamLimit, VideoParam) = True) Then
                                Limit = VideoParam.RelValue
                            End If

                        End If
                        'CHECK PHONESYSTEM STREAM LIMIT IF AFFECTED BY OTHER VALUES
                        If (Limit > 0) Then
                            ' Example: with Limit 2 and DvrStream 3, DvrStream is reset to 1
                            ' and the main record is marked for saving. With DvrStream 2 the
                            ' record is left alone.
                            If (VideoMain.DvrStream > Limit) Then
                                VideoMain.DvrStream = 1
                                UpdateMain = True
                            End If
                        End If

                        'UPDATE THE CAM RECORDS FOR THIS PHONESYSTEM
                        If (CfgDict.Count > 0) Then
                            ' The loop tests CleanVideo before each entry, so it stops at the
                            ' first failed delete. Entries after that point are left as they
                            ' are until the next run.
                            Dim CfgEnum As Dictionary(Of String, dbVideoConfig).Enumerator = CfgDict.GetEnumerator

                            Do While (CleanVideo = True) And (CfgEnum.MoveNext = True)
                                DeleteConfig = False
                                CamConfig = CfgEnum.Current.Value

                                'CHECK IF THE VALUES ON THE CAMERA ARE VALID ONLY IF REQUESTED
                                'NOTE: ONLY CERTAIN VALUES HAVE TO BE CHECKED, FOR EXAMPLE THE DESTIANTION CAMERA STREAM
                                'CAN ONLY BE AN ISSUE IF THE CURRENT STREAM HAS CHANGED BASED ON OTHER ISSUES (RARE)
                                Select Case CamConfig.ParamType
                                    ' Types 3 and 6 are only checked against Limit. Types 4, 5
                                    ' and 7 are checked against Limit, then for validity, then
                                    ' for equality with the phone system default, and the last
                                    ' two checks are skipped when StreamsOnly is True. Any
                                    ' other parameter type is never deleted here.
                                    Case 3
                                        'CHECK THAT CAMERA NUMBER IS WITHIN LIMITS IF OTHER THINGS HAVE CHANGED THE STREAMS ALLOWED
                                        If ((Limit > 0) AndAlso (CamConfig.ItemValue > Limit)) Then
                                            DeleteConfig = True
                                        End If

                                    Case 6
                                        'CHECK THAT SLOT IS WITHIN LIMITS IF OTHER THINGS HAVE CHANGED THE NUMBER OF STREAMS ALLOWED
                                        If ((Limit > 0) AndAlso (CamConfig.StreamID > Limit)) Then DeleteConfig = True

                                    Case 4, 5, 7
                                        'CHECK THAT SLOT IS WITHIN LIMITS IF OTHER THINGS HAVE CHANGED THE NUMBER OF STREAMS ALLOWED
                                        If ((Limit > 0) AndAlso (CamConfig.StreamID > Limit)) Then DeleteConfig = True

                                        'CHECK THAT ITEM VALUE IS ALLOWED ON THIS PHONESYSTEM IF NOT JUST DOING A STREAM CHECK
                                        If ((DeleteConfig = False) And (StreamsOnly = False)) Then
                                            If (dbAccess.VideoParams_IsValid(MacNum, CamConfig.ParamType, CamConfig.ItemValue) = False) Then
                                                DeleteConfig = True
                                            Else
                                                'CHECK THAT ITEM VALUE IS THE DEFAULT FOR THIS PHONESYSTEM AND DELEEE IT IF IT IS
                                                Key = dbVideoDef.BuildKey(PhoneSystem, CamConfig.ParamType, CamConfig.StreamID)
                                                ' A value equal to the phone system default is
                                                ' deleted as well as invalid ones. After a full
                                                ' check, only entries that differ from the defaults
                                                ' for the current phone system remain stored.
                                                If (DefDict.TryGetValue(Key, DefItem) = True) Then
                                                    If (DefItem.ItemValue = CamConfig.ItemValue) Then DeleteConfig = True
                                                End If
                                            End If
                                        End If

                                End Select

                                'DELETE THE CONFIG ENTRY IF NEEDED
                                If (DeleteConfig = True) Then
                                    If (dbAccess.VideoConfig_Delete(MacNum, CamConfig.ParamType, CamConfig.StreamID) = False) Then
                                        CleanVideo = False
                                    Else
                                        'FLAG IF VALUES WERE DELETED
                                        WasChanged = True
                                    End If
                                End If
                            Loop
                        End If
                    End If
                End If

                'DO A AN UPDATE PHONESYSTEM RECORD ONLY IF NEEDED
                If ((UpdateMain = True) And (CleanVideo = True)) Then
                    ' The main record is written only when a step above marked it and nothing
                    ' has failed. WasChanged is set only after that write succeeds.
                    If (dbAccess.VideoMain_AddEdit(VideoMain) = False) Then
                        CleanVideo = False

                    Else
                        'FLAG IF THE MAIN SETTINGS WERE MODIFIED
                        WasChanged = True
                    End If
                End If
            End If

            Return CleanVideo

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Remove any Virtual Relay values that do not exist for the received version and device type
    ''' </summary>
    ''' <param name="MacNum">Box to update</param>
    ''' <param name="DevType">Device type of the box to update</param>
    ''' <param name="VersObj">Version of the box to update</param>
    ''' <param name="NumVirtRelays">Number of relays to keep</param>
    ''' <param name="WasChanged">Returns True if changes were made</param>
    ''' <returns>Returns True if successful or False if error</returns>
    ''' <remarks></remarks>
    Private Function CleanVirtRelays(ByVal MacNum As String, ByVal DevType As Integer, VersObj As Version, ByVal NumVirtRelays As Integer, ByRef WasChanged As Boolean) As Boolean

        Try
            Dim RetVal As Boolean
            Dim Changed As Boolean
            Dim CleanAll As Boolean

            'Initialize return variable so we don't need it later
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False
            CleanAll = False

            'REMOVE VIRT RELAY RECORDS FROM A BOX IF NO VIRT RELAYS CAN EXIST
            If (DEVINFO(DevType).IgnoresPropVals = True) Then
                CleanAll = True

            ElseIf (NumVirtRelays <= 0) Then
                ' A count of zero or less, or a type that ignores property values, removes
                ' both the virtual relay codes and the virtual relays. Otherwise only relays
                ' beyond the count go.
                CleanAll = True
            End If

            'Delete All Relay Records If needed
            If (CleanAll = True) Then
                'DELETE ALL VIRT RELAY CODE ENTRIES SINCE NO VIRT RELAYS ARE ALLOWED
                If (dbAccess.VirtCodes_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                'DELETE ALL VIRT RELAY RECORDS
                If (dbAccess.VirtRelays_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

            Else
                'REMOVE ANY VIRT RELAY RECORDS ABOVE OR BELOW THE CURRENT COUNT
                If (dbAccess.VirtRelays_DeleteExtra(MacNum, NumVirtRelays, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function CleanVLAN(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim CleanDHCP As Boolean
        Dim Changed As Boolean

        Try
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            If (DEVINFO(DevType).VLAN_Main.HasFeature(FeatSet, VersObj) = False) Then
                'Delete all VLAN records if not supported
                If (dbAccess.VLAN_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                If (DEVINFO(DevType).VLAN_Static.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.VLAN_UpdateStaticID(MacNum, 0, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).VLAN_DHCP.HasFeature(FeatSet, VersObj) = False) Then
                    CleanDHCP = True
                Else
                    ' VLAN DHCP is also turned off when Network_GetDHCP returns False, even
                    ' where VLAN DHCP is supported.
                    If (dbAccess.Network_GetDHCP(MacNum) = False) Then
                        CleanDHCP = True
                    End If
                End If

                If (CleanDHCP = True) Then
                    If (dbAccess.VLAN_UpdateDHCP(MacNum, False, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If

                If (DEVINFO(DevType).VLAN_LLDP.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.VLAN_ResetLLDP(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        ' The result is returned after the Try block. An exception sets RetVal to False before
        ' reaching this line.
        Return RetVal
    End Function

    ''' <summary>
    ''' Cleanup web interface related items
    ''' </summary>
    ''' <param name="MacNum">ID of device to check</param>
    ''' <param name="DevType">Index into array of device specific constant values</param>
    ''' <param name="FeatSet">Set of features supported by the specified device</param>
    ''' <param name="VersObj">Version of the current device</param>
    ''' <param name="WasChanged">Returns True if any data was changed</param>
    ''' <returns>Returns True if successful</returns>
    ''' <remarks></remarks>
    Private Function CleanWebInterface(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Try
            Dim RetVal As Boolean
            Dim Changed As Boolean

            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            ' Without web interface support the record is removed. With it but no HTTPS, the
            ' HTTPS values are turned off and the certificate is blanked.
            If (DEVINFO(DevType).AllowWebInterface(FeatSet, VersObj) = False) Then
                If (dbAccess.WebInterface_Delete(MacNum, Changed) = False) Then
                    RetVal = False
                End If
            ElseIf (DEVINFO(DevType).Web_Https.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.WebInterface_SetHttpsVals(MacNum, False, False, Changed) = False) Then
                    RetVal = False
                ElseIf (Changed = True) Then
                    WasChanged = True
                End If

                If (dbAccess.WebInterface_SetHttpsCert(MacNum, String.Empty, Changed) = False) Then
                    RetVal = False
                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function CleanWiFi(ByVal MacNum As String, ByVal DevType As Integer, FeatSet As FeatureSet, VersObj As Version, ByRef WasChanged As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim Changed As Boolean

        Try
            RetVal = True

            'Start by initializing return value to True and then blanking if error condition is found
            WasChanged = False

            'DELETE MAIN WIFI RECORD IF NOT SUPPORTED FOR BOX
            If (DEVINFO(DevType).WiFi_Main.HasFeature(FeatSet, VersObj) = False) Then
                If (dbAccess.WiFi_Delete(MacNum, Changed) = False) Then
                    RetVal = False

                ElseIf (Changed = True) Then
                    WasChanged = True
                End If
            Else
                ' Access point settings are reset only when the main Wi-Fi record is kept.
                If (DEVINFO(DevType).WiFi_AP.HasFeature(FeatSet, VersObj) = False) Then
                    If (dbAccess.WiFi_ResetAccessPoint(MacNum, Changed) = False) Then
                        RetVal = False

                    ElseIf (Changed = True) Then
                        WasChanged = True
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Flags the boxes whose code lists changed. A null or empty set does nothing and returns
    ''' True. A set holding the address tested below requests CodeList by device
    ''' condition instead of listing boxes.
    ''' </summary>
    Private Function SetCodeListUpdateRequired(ByVal ChangedMacs As HashSet(Of String)) As Boolean

        Try
            If (ChangedMacs IsNot Nothing) Then
                If (ChangedMacs.Count > 0) Then
                    If (ChangedMacs.Contains("00-00-00-00-00-00") = True) Then
                        dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.CodeList)

                    Else
                        dbAccess.Boxes_SetUpdateRequired(True, ChangedMacs)
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as SetCodeListUpdateRequired, but the device condition used is
    ''' LockdownList.
    ''' </summary>
    Private Function SetLockdownListUpdateRequired(ByVal ChangedMacs As HashSet(Of String)) As Boolean

        Try
            If (ChangedMacs IsNot Nothing) Then
                If (ChangedMacs.Count > 0) Then
                    If (ChangedMacs.Contains("00-00-00-00-00-00") = True) Then
                        dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.LockdownList)

                    Else
                        dbAccess.Boxes_SetUpdateRequired(True, ChangedMacs)
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
End Class
