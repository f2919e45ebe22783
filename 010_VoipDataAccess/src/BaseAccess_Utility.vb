' Handles device-level records for the data layer. It moves a device's records from an old MAC to
' a new one, runs a full synchronization pass over the derived lists and caches, and rewrites
' router input and output routes when a network address or port changes. It also stores and reads
' DEVSUPERITEMS rows, which are keyed by MAC and item type. Each public method returns a success
' flag or a count. Any exception is written to Trace and turned into False or 0, so callers see a
' failure rather than an exception. The replacement method runs its steps as separate statements
' in a fixed order, and a False result from one step skips the steps after it.
Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports System.Data.SQLite
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Moves everything recorded under OldMac onto BoxRec.MacNum, then renames the BOXES row and
    ''' resets its replacement flags. The result is True only if every gated step succeeded.
    ''' SecureCleaned reports what SecureBoxes_DeleteBox did with the new MAC's secure entry.
    ''' DoSynchDevice decides whether ResetRequired is cleared or the IP address from BoxRec is
    ''' stored. ItemRules may be Nothing, and then no type change, channel mode, input config or
    ''' auto destination step runs.
    ''' </summary>
    Public Function Devices_ReplaceDevice(ByVal OldMac As String, ByVal BoxRec As DataItems.dbBox, ByVal ItemRules As ReplaceRules, _
                                          ByVal DoSynchDevice As Boolean, ByRef SecureCleaned As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Dim CmdText As String
        Dim NewMac As String
        Dim DevType As Integer
        Dim SqlNewMac As String
        Dim SqlOldMac As String
        Dim dbCommand As DbCommand
        Dim BoxUpdateCount As Integer
        Dim ChangeDevType As Boolean = False
        Dim DoSetOneWayFlag As Boolean
        Dim dbInput As DataItems.dbInput = Nothing
        Dim dbChan As DataItems.dbChannel = Nothing
        Dim dbSIPChan As DataItems.dbSIPChannel = Nothing
        Dim ChangeInputs As Boolean
        Dim CommState As Integer
        ' ManualSecure starts False. The same variable is handed first to both EncryptComms_Delete
        ' calls and then to the one-way flag calls.
        Dim ManualSecure As Boolean

        Try
            ' ReturnVal is the gate for every block below. Each block tests it first, so the first
            ' step that fails causes all later steps to be skipped.
            ReturnVal = True
            SecureCleaned = False
            NewMac = BoxRec.MacNum
            DevType = BoxRec.DevType
            ' The FixString forms are used only inside SQL text built by concatenation. The helper
            ' calls below receive the raw OldMac and NewMac.
            SqlNewMac = FixString(NewMac)
            SqlOldMac = FixString(OldMac)

            '------------------------------------------------------------
            ' these are all done in separate SQL statements
            '------------------------------------------------------------
            dbCommand = GetDbCommand()
            ' One command object is reused for all the literal UPDATE statements. This Finally
            ' disposes it on every path, and the outer Catch turns any exception into a False
            ' result.
            Try
                '----------------------------------------------------------------------
                ' We make changes in all tables before changing the BOX table
                ' If we can't find the new device then something else happened 
                ' and changes aren't made to anything
                '----------------------------------------------------------------------
                If ReturnVal Then
                    ' A blank old or new MAC fails at once, before any table is touched. Both
                    ' checks are evaluated, and IsNullOrWhiteSpace accepts Nothing.
                    If String.IsNullOrWhiteSpace(OldMac) Or String.IsNullOrWhiteSpace(NewMac) Then
                        ReturnVal = False
                    Else
                        ' Any existing BOXES record for the new MAC is removed first, so that
                        ' after the rename near the end only one BOXES row carries NewMac.
                        If Not Boxes_Delete(NewMac) Then
                            ReturnVal = False
                        End If
                    End If
                End If
                If ReturnVal Then
                    ' The new MAC's secure entry is deleted before the old MAC's entry is renamed
                    ' to it. This order keeps two SECUREBOXES rows from sharing NewMac.
                    If Not SecureBoxes_DeleteBox(NewMac, SecureCleaned) Then
                        ReturnVal = False
                    Else
                        CmdText = "UPDATE SECUREBOXES SET MacNum=" & "'"
                        CmdText &= SqlNewMac & "'" & " WHERE (MacNum=" & "'" & SqlOldMac & "')"
                        dbCommand.CommandText = CmdText
                        ' The affected row count is not checked here. An old MAC with no secure
                        ' entry updates zero rows and still counts as success.
                        PerformCommand(dbCommand)
                    End If
                End If
                If ReturnVal Then
                    ' Each list helper rewrites its own table from OldMac to NewMac. A False
                    ' result from any one of them stops the replacement before the BOXES row
                    ' changes.
                    If Not CodeList_ReplaceDevice(OldMac, NewMac) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    If Not BoxList_ReplaceDevice(OldMac, NewMac) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    If Not SIPAddressList_ReplaceDevice(OldMac, NewMac) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    If Not Lockdown_ReplaceDevice(OldMac, NewMac) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    If Not ExtSuperList_ReplaceDevice(OldMac, NewMac) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    If Not GroupMemList_ReplaceDevice(OldMac, NewMac) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    ' These four renames of STATICCACHE, GROUPS, FLASHGROUPS and SCOPEITEMS ignore
                    ' the row count. They cannot set ReturnVal to False, and only an exception,
                    ' through the outer Catch, can fail them.
                    CmdText = "UPDATE STATICCACHE SET MacNum=" & "'"
                    CmdText &= SqlNewMac & "'" & " WHERE (MacNum=" & "'" & SqlOldMac & "')"
                    dbCommand.CommandText = CmdText
                    PerformCommand(dbCommand)
                End If
                If ReturnVal Then
                    CmdText = "UPDATE GROUPS SET MacNum=" & "'"
                    CmdText &= SqlNewMac & "'" & " WHERE (MacNum=" & "'" & SqlOldMac & "')"
                    dbCommand.CommandText = CmdText
                    PerformCommand(dbCommand)
                End If
                If ReturnVal Then
                    CmdText = "UPDATE FLASHGROUPS SET MacNum=" & "'"
                    CmdText &= SqlNewMac & "'" & " WHERE (MacNum=" & "'" & SqlOldMac & "')"
                    dbCommand.CommandText = CmdText
                    PerformCommand(dbCommand)
                End If
                If ReturnVal Then
                    CmdText = "UPDATE SCOPEITEMS SET MacNum=" & "'"
                    CmdText &= SqlNewMac & "'" & " WHERE (MacNum=" & "'" & SqlOldMac & "')"
                    dbCommand.CommandText = CmdText
                    PerformCommand(dbCommand)
                End If

                If ReturnVal Then
                    ' Data tied to the old hardware is deleted rather than moved: stored
                    ' DeviceCommand files, version info and VM info. The replacement then starts
                    ' without them.
                    If Not FileStore_Delete(OldMac, CInt(FileStoreTypes.DeviceCommand)) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    If Not VersionInfo_Delete(OldMac) Then
                        ReturnVal = False
                    End If
                End If
                If ReturnVal Then
                    If Not VMInfo_Delete(OldMac) Then
                        ReturnVal = False
                    End If
                End If

                '-----------------------------------------------------------------------
                ' remove any secure communications records
                '-----------------------------------------------------------------------
                If ReturnVal Then
                    ' The DynamicBoot and InputPasswords encryption records for OldMac are both
                    ' removed. The second delete runs only if the first one succeeded.
                    If Not EncryptComms_Delete(OldMac, EncryptRecTypes.DynamicBoot, ManualSecure) Then
                        ReturnVal = False
                    Else
                        If Not EncryptComms_Delete(OldMac, EncryptRecTypes.InputPasswords, ManualSecure) Then
                            ReturnVal = False
                        End If
                    End If
                End If

                '-----------------------------------------------------------------------------------
                ' Actually change the box
                '-----------------------------------------------------------------------------------
                If ReturnVal Then
                    ' The existing BOXES row is renamed, so its other stored settings carry over
                    ' to the new MAC. The verification, firmware suggestion, unsecure-asked,
                    ' recovered and default-group flags are cleared, while replaced and
                    ' update-required are set. BoxRec's software version goes into the Replace
                    ' columns.
                    CmdText = "UPDATE BOXES SET MacNum='" & SqlNewMac & "', "
                    CmdText &= "WasVerified=" & FixBool(False) & ", "
                    CmdText &= "WasReplaced=" & FixBool(True) & ", "
                    CmdText &= "UpdateRequired=" & FixBool(True) & ", "
                    CmdText &= "FirmSuggest=" & FixBool(False) & ", "
                    CmdText &= "ReplaceMajor=" & BoxRec.SoftwareMajor & ", "
                    CmdText &= "ReplaceMinor=" & BoxRec.SoftwareMinor & ", "
                    CmdText &= "ReplaceBuild=" & BoxRec.SoftwareBuild & ", "
                    CmdText &= "ToolVersMajor=" & BoxRec.ToolVersMajor & ", "
                    CmdText &= "ToolVersMinor=" & BoxRec.ToolVersMinor & ", "
                    CmdText &= "ReplaceStartup='" & FixString(BoxRec.StartupRev) & "', "
                    CmdText &= "EncryptGroup='" & FixString(BoxRec.EncryptGroup) & "', "
                    CmdText &= "PlatformRev='" & FixString(BoxRec.PlatformRev) & "', "
                    CmdText &= "PlatformTag='" & FixString(BoxRec.PlatformTag) & "', "
                    CmdText &= "FirmwareTag='" & FixString(BoxRec.FirmwareTag) & "', "
                    CmdText &= "AskedUnsecure=" & FixBool(False) & ", "
                    CmdText &= "WasRecovered=" & FixBool(False) & ", "
                    CmdText &= "HasDefaultGroup=" & FixBool(False) & ", "
                    CmdText &= "OrigType=" & BoxRec.OrigType & ", "
                    ' When DoSynchDevice is True, ResetRequired is cleared and IPAddress is left
                    ' as stored. When it is False, BoxRec.IPAddr is written and ResetRequired
                    ' keeps its value.
                    If DoSynchDevice Then
                        CmdText &= "ResetRequired=" & FixBool(False) & ", "
                    Else
                        CmdText &= "IPAddress='" & FixString(BoxRec.IPAddr) & "', "
                    End If

                    ' If the device type reports always-secure communication for this platform
                    ' tag, UseSecure is forced to True. Otherwise it takes BoxRec.UseSecure.
                    Select Case DEVINFO.Item(DevType).AlwaysSecureComm(BoxRec.PlatformTag)
                        Case True
                            CmdText &= "UseSecure=" & FixBool(True) & ", "
                        Case Else
                            CmdText &= "UseSecure=" & FixBool(BoxRec.UseSecure) & ", "
                    End Select

                    ' The stored comm state is the one the device info gives for this type and
                    ' platform tag in the StateScanFound scan state.
                    CommState = CInt(DEVINFO.GetCommState(DevType, BoxRec.PlatformTag, ScanStates.StateScanFound, Nothing))
                    ' An Unknown state is stored as Indeterminate. Any other state from
                    ' GetCommState is stored unchanged.
                    If CommState = CommStates.Unknown Then
                        CommState = CommStates.Indeterminate
                    End If
                    ' CommState is the last column with no trailing comma. The optional DevType
                    ' column is therefore appended with a leading comma so the SET list stays
                    ' valid.
                    CmdText &= "CommState=" & CommState

                    If ItemRules IsNot Nothing Then
                        ' The type changes only when the rules name two different types and BoxRec
                        ' already has the new one. Example: OldDevType 3, NewDevType 5 and
                        ' BoxRec.DevType 5 appends DevType=5 and limits the WHERE to DevType=3.
                        ' With BoxRec.DevType 3, nothing is appended.
                        If ItemRules.OldDevType <> ItemRules.NewDevType And DevType = ItemRules.NewDevType Then
                            CmdText &= ", " & "DevType=" & CInt(ItemRules.NewDevType)
                            ChangeDevType = True
                        End If
                    End If

                    ' When the type changes, the WHERE also requires the stored type to equal
                    ' OldDevType. A unit stored with any other type matches no row, the count is
                    ' 0, and the method returns False. The lists above have already been moved to
                    ' the new MAC at that point; the per-device tables follow this row through their
                    ' foreign key to BOXES. A False result only skips the steps that follow.
                    CmdText &= " WHERE (MacNum=" & "'" & SqlOldMac & "')"

                    If ChangeDevType Then
                        CmdText &= (" AND (DevType=" & CInt(ItemRules.OldDevType) & ")")
                    End If
                    dbCommand.CommandText = CmdText
                    BoxUpdateCount = PerformCommand(dbCommand)
                    ' Exactly one renamed row is required. Zero, from a missing old MAC or a type
                    ' mismatch, makes the result False, and so does more than one.
                    If BoxUpdateCount <> 1 Then
                        '--------------------------------------------------------------------------
                        ' something else happened, so don't try to synchronize anything
                        '--------------------------------------------------------------------------
                        ReturnVal = False
                    End If
                End If

                If ReturnVal Then
                    If ItemRules IsNot Nothing Then
                        ' Channel mode is applied only when the rules ask for it and the device
                        ' type has a one-way mode. OneWay sets the flag and any other mode clears
                        ' it. The box-wide flag is written only after the per-channel flags
                        ' succeed.
                        If ItemRules.SetChannelMode Then
                            '---------------------------------------------------------------
                            ' need to see if we are changing one-way options
                            ' only for NetComms which have ChangeOneWay for the box
                            '---------------------------------------------------------------
                            If Me.DEVINFO.Item(DevType).OneWayMode <> OneWayModes.None Then
                                DoSetOneWayFlag = (ItemRules.ChannelMode = ChannelModes.OneWay)
                                If Not Channels_SetOneWayFlag(NewMac, DoSetOneWayFlag, ManualSecure) Then
                                    ReturnVal = False
                                ElseIf Not Boxes_SetOneWayGlobal(NewMac, DoSetOneWayFlag, ManualSecure) Then
                                    ReturnVal = False
                                End If
                            End If
                        End If
                    End If
                End If

                '-------------------------------------------------------
                ' we might set the InputConfig from the rules
                '-------------------------------------------------------
                If ReturnVal Then
                    If ItemRules IsNot Nothing Then
                        If ItemRules.SetInputConfig Then
                            ' The input config is applied only when the device type makes the
                            ' feature possible. It is stored on the box first. The properties
                            ' record is written only when the config is not Unknown, and only
                            ' after the box write succeeds.
                            If Me.DEVINFO.Item(DevType).UseInputConfig.FeaturePossible() Then
                                If Not Boxes_SetInputConfig(NewMac, CInt(ItemRules.InputConfig)) Then
                                    ReturnVal = False
                                ElseIf ItemRules.InputConfig <> InputConfigs.Unknown Then
                                    If Not Properties_SetInputConfig(NewMac, CInt(ItemRules.InputConfig)) Then
                                        ReturnVal = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                '----------------------------------------------------------------------------
                ' If we are replacing a digital converter with another digital converter
                ' AND we aren't currently sending input automatic destinations
                ' AND there were automatic destinations defined on the old device
                ' then detect this and add the destinations to the first input.
                ' This is necessary because the loss of the source box when replacing this
                ' encoder will stop any additional automatic destinations from being sent
                ' to the old channel dial codes.
                '----------------------------------------------------------------------------
                If ReturnVal Then
                    If ItemRules IsNot Nothing Then
                        If ItemRules.SetFirstInputAutoDests Then
                            '-------------------------------------------------------------
                            ' if this isn't a digiconverter then this would never be set 
                            ' by the wizard and there is nothing to do
                            '-------------------------------------------------------------
                            ChangeInputs = False
                            ' Input 0/0, channel 0 and SIP channel 0 are read under NewMac because
                            ' they already belong to the renamed box at this point. If input 0/0
                            ' cannot be read, nothing changes and the step still succeeds.
                            If Inputs_GetItem(dbInput, NewMac, 0, 0) Then
                                '---------------------------------------------------------------------------
                                ' only change if the current values are blank for the first input
                                '---------------------------------------------------------------------------
                                If String.IsNullOrWhiteSpace(dbInput.ValAuto) And String.IsNullOrWhiteSpace(dbInput.ValSec) Then
                                    If Channels_GetItem(dbChan, NewMac, 0) Then
                                        If Not String.IsNullOrWhiteSpace(dbChan.AutoDestination) Or Not String.IsNullOrWhiteSpace(dbChan.SecAutoDestination) Then
                                            ChangeInputs = True
                                            dbInput.ValAuto = dbChan.AutoDestination
                                            dbInput.ValSec = dbChan.SecAutoDestination
                                        End If
                                    End If
                                End If
                                ' The SIP pair follows the same rule on its own, using SIP channel
                                ' 0. Either pair, or both, can be filled by a single replacement.
                                If String.IsNullOrWhiteSpace(dbInput.SIPAuto) And String.IsNullOrWhiteSpace(dbInput.SIPSec) Then
                                    If SIPChannels_GetItem(dbSIPChan, NewMac, 0) Then
                                        If Not String.IsNullOrWhiteSpace(dbSIPChan.AutoDestination) Or Not String.IsNullOrWhiteSpace(dbSIPChan.SecAutoDestination) Then
                                            ChangeInputs = True
                                            dbInput.SIPAuto = dbSIPChan.AutoDestination
                                            dbInput.SIPSec = dbSIPChan.SecAutoDestination
                                        End If
                                    End If
                                End If
                                ' One Inputs_Update writes whichever pairs were filled. If neither
                                ' was filled, no write happens.
                                If ChangeInputs Then
                                    If Not Inputs_Update(dbInput) Then
                                        ReturnVal = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If ReturnVal Then
                    ' The file store for the new MAC is flagged to be sent. A failure here skips
                    ' only the ignore-list cleanup below.
                    If Not FileStore_SetSendFile(NewMac, True) Then
                        ReturnVal = False
                    End If
                End If


                '--------------------------------------------------------------
                ' delete from the ignore list no matter what
                '--------------------------------------------------------------
                If ReturnVal Then
                    ' The result of the ignore-list delete is not checked, so it cannot turn a
                    ' successful replacement into a failure.
                    IgnoreList_DeleteEntry(NewMac)
                End If

            Finally
                If dbCommand IsNot Nothing Then
                    dbCommand.Dispose()
                End If
            End Try

            ' Because the steps are separate statements, a False result can come back with the
            ' lists and other tables already pointing at NewMac.
            Devices_ReplaceDevice = ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Devices_ReplaceDevice = False
        End Try
    End Function

    ''' <summary>
    ''' Runs every synchronization step even when an earlier step fails. Each step's result only
    ''' sets SyncErrors, and the method returns True only if no step reported failure. SingleMac
    ''' narrows some list rebuilds to one device. ForceCache and CacheCodeLength control the static
    ''' cache.
    ''' </summary>
    Public Function Devices_Synchronize_Data(ByVal ForceCache As Boolean, ByVal SingleMac As String, ByVal CacheCodeLength As Integer) As Boolean
        Dim ReturnVal As Boolean
        Dim Result As Boolean
        Dim SyncErrors As Boolean
        Dim CreateCache As Boolean
        Dim DeletedAMacNum As Boolean
        Dim IPAddedList As List(Of String) = Nothing

        Try
            SyncErrors = False
            ' Unlike Devices_ReplaceDevice, a failed step here does not stop later steps. Each
            ' failure is only recorded.
            Result = Devices_RemoveAllUnloadedData(False)
            If Result = False Then SyncErrors = True
            Result = CIDRinging_Synchronize()
            If Result = False Then SyncErrors = True
            Result = CodeTrans_Synchronize()
            If Result = False Then SyncErrors = True
            ' Each global port or address setting is synchronized by name with the value given
            ' here. The results are checked the same way as the other steps.
            Result = Network_SyncGlobalPort("SecSetupPort", 4120)
            If Not Result Then SyncErrors = True
            Result = Network_SyncGlobalPort("RouterPort", 4197)
            If Not Result Then SyncErrors = True
            Result = Network_SyncGlobalPort("debugport", 4121)
            If Not Result Then SyncErrors = True
            Result = Network_SyncGlobalPort("debugsecport", 4122)
            If Not Result Then SyncErrors = True
            Result = Network_SyncGlobalAddress("debugmcast", "239.1.1.5")
            If Not Result Then SyncErrors = True
            Result = Network_SyncTOSBits()
            If Not Result Then SyncErrors = True
            ' Build_List_Single_Only decides, for each missing-list condition, whether only
            ' SingleMac is rebuilt. Otherwise an empty MAC is passed, or the overload without a
            ' MAC is used, so every device is rebuilt.
            If Build_List_Single_Only(SingleMac, DevConditionTypes.MissingBoxList) Then
                Result = BoxList_Synchronize(SingleMac)
            Else
                Result = BoxList_Synchronize("")
            End If
            If Result = False Then SyncErrors = True

            If Build_List_Single_Only(SingleMac, DevConditionTypes.MissingEncList) Then
                Result = CodeList_Synchronize(SingleMac)
            Else
                Result = CodeList_Synchronize("")
            End If
            If Not Result Then SyncErrors = True

            If Build_List_Single_Only(SingleMac, DevConditionTypes.MissingSipLit) Then
                Result = SIPAddressList_Synchronize(SingleMac, IPAddedList)
            Else
                Result = SIPAddressList_Synchronize("", IPAddedList)
            End If
            If Not Result Then SyncErrors = True

            ' The static cache is built when ForceCache is set. It is also built when some box
            ' meets the StaticCache condition and the cache has 0 entries. If no box meets that
            ' condition, all entries are deleted. Example: ForceCache False, a matching box and 12
            ' entries means neither a build nor a delete happens.
            CreateCache = False
            If ForceCache Then
                CreateCache = True
            ElseIf Boxes_ExistForDevCondition(DevConditionTypes.StaticCache) Then
                If StaticCache_GetNumEntries() = 0 Then
                    CreateCache = True
                End If
            Else
                Result = StaticCache_DeleteAll(DeletedAMacNum)
                If Not Result Then SyncErrors = True
            End If


            If CreateCache Then
                ' DeletedAMacNum can be set only by the delete branch, which never builds. So on
                ' every build path it is still False when it is passed in.
                Result = StaticCache_Build(DeletedAMacNum, False, CacheCodeLength)
                If Not Result Then SyncErrors = True
            End If
            Result = Security_Synchronize(SingleMac, False)
            If Result = False Then SyncErrors = True

            Result = Boxes_SyncFirmSuggest()
            If Result = False Then SyncErrors = True

            Result = Inputs_SynchFunctions(SingleMac)
            If Result = False Then SyncErrors = True

            Result = FlashGroups_Validate(True, False)
            If Result = False Then SyncErrors = True

            If Build_List_Single_Only(SingleMac, DevConditionTypes.MissingExtSuperList) Then
                Result = ExtSuperList_Synchronize(SingleMac)
            Else
                Result = ExtSuperList_Synchronize()
            End If
            If Result = False Then SyncErrors = True


            If Build_List_Single_Only(SingleMac, DevConditionTypes.MissingLockdownList) Then
                Result = Lockdown_Synchronize(SingleMac)
            Else
                Result = Lockdown_Synchronize()
            End If
            If Result = False Then SyncErrors = True


            ' The overall result is the inverse of SyncErrors. Details of which step failed appear
            ' only through the steps themselves.
            ReturnVal = Not SyncErrors

            Devices_Synchronize_Data = ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Devices_Synchronize_Data = False
        End Try
    End Function

    ''' <summary>
    ''' For each route type in UpdateRoutes, compares the address and port from the old and new
    ''' network records, then rewrites matching router inputs and outputs of MacNum. A Nothing or
    ''' empty UpdateRoutes returns True with no change.
    ''' </summary>
    Public Function Devices_UpdateMultiRoutes(ByVal MacNum As String, OldRec As dbNetwork, NewRec As dbNetwork, UpdateRoutes As List(Of NetPortTypes)) As Boolean
        Dim ReturnVal As Boolean
        Dim Result As Boolean
        Dim ChangeInputs As Boolean
        Dim OldAddr As String
        Dim NewAddr As String
        Dim Index As Integer
        Dim RouteType As NetPortTypes
        Dim OldPort As Integer
        Dim NewPort As Integer

        Try
            ReturnVal = True

            ' only indications entries get changed
            If UpdateRoutes IsNot Nothing Then
                If UpdateRoutes.Count > 0 Then
                    ' A missing record or an empty MacNum fails the whole call. All three checks
                    ' are evaluated, so a Nothing MacNum raises an exception, and the Catch
                    ' returns False.
                    If OldRec Is Nothing Or NewRec Is Nothing Or MacNum.Length = 0 Then
                        ReturnVal = False
                    Else
                        For Index = 0 To UpdateRoutes.Count - 1
                            OldAddr = ""
                            NewAddr = ""
                            OldPort = 0
                            NewPort = 0
                            ChangeInputs = False
                            RouteType = UpdateRoutes(Index)

                            OldAddr = OldRec.GetAddress(RouteType)
                            NewAddr = NewRec.GetAddress(RouteType)
                            OldPort = OldRec.GetPort(RouteType)
                            NewPort = NewRec.GetPort(RouteType)
                            '----------------------------------------------------------------------
                            ' we update SIPADDRESSES and INPUT/OUTPUT entries which really refer
                            ' to the old/new paths.  We normally just change the Addr, but if the
                            ' port changes then we can change the port unless there is a
                            ' conflict
                            '----------------------------------------------------------------------
                            If OldAddr.Length > 0 And NewAddr.Length > 0 And OldPort > 0 And NewPort > 0 Then
                                ' When the port changes, the update runs only if NewPort is not
                                ' already used by this unit's router inputs. A conflicting port
                                ' skips this route type silently and does not fail. Example: old
                                ' port 5000 and new port 5001 update only while 5001 is free.
                                If OldPort <> NewPort Then
                                    If Not RouterInputs_PortUsed(MacNum, NewPort) Then
                                        ChangeInputs = True
                                    End If
                                Else
                                    ' When the port is unchanged, the update runs only if the
                                    ' addresses differ by a case-sensitive binary comparison.
                                    If StrComp(OldAddr, NewAddr, CompareMethod.Binary) <> 0 Then
                                        ChangeInputs = True
                                    End If
                                End If

                                If ChangeInputs Then
                                    ' Inputs and outputs are both attempted even if the inputs
                                    ' update fails. A failure marks the result False, but the loop
                                    ' goes on with the remaining route types.
                                    Result = RouterInputs_UpdateMultiRoutes(MacNum, OldAddr, OldPort, NewAddr, NewPort)
                                    If Not Result Then
                                        ReturnVal = False
                                    End If

                                    Result = RouterOutputs_UpdateMultiRoutes(MacNum, OldAddr, OldPort, NewAddr, NewPort)
                                    If Not Result Then
                                        ReturnVal = False
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            Devices_UpdateMultiRoutes = ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Devices_UpdateMultiRoutes = False
        End Try
    End Function

    ''' <summary>
    ''' Replaces OldAddr with NewAddr in router inputs and then router outputs. AnyChanged is True
    ''' if either table reports a change. Either table failing makes the result False, but the other
    ''' is still attempted.
    ''' </summary>
    Public Function Devices_UpdateRouteAddress(ByVal NewAddr As String, ByVal OldAddr As String, ByRef AnyChanged As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Dim Result As Boolean
        Dim MadeChange As Boolean

        Try
            ReturnVal = True
            AnyChanged = False
            '-----------------------------------------------------------------
            ' we update SIPADDRESSES and INPUT/OUTPUT entries
            '-----------------------------------------------------------------
            MadeChange = False
            ' Only runs when some box meets the RouterVals condition. Otherwise the result is
            ' True and AnyChanged stays False.
            If Boxes_ExistForDevCondition(DevConditionTypes.RouterVals) Then
                Result = RouterInputs_UpdateRouteAddress(NewAddr, OldAddr, MadeChange)
                If Not Result Then
                    ReturnVal = False
                End If
                If MadeChange Then
                    AnyChanged = True
                End If

                ' MadeChange is reset so that the outputs call reports only its own changes. The
                ' inputs result was already folded into AnyChanged.
                MadeChange = False
                Result = RouterOutputs_UpdateRouteAddress(NewAddr, OldAddr, MadeChange)
                If Not Result Then
                    ReturnVal = False
                End If
                If MadeChange Then
                    AnyChanged = True
                End If
            End If

            Devices_UpdateRouteAddress = ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Devices_UpdateRouteAddress = False
        End Try
    End Function

    ''' <summary>
    ''' Inserts the records one at a time through a single parameterized command, clearing the
    ''' parameters before each record. Each insert must affect exactly 1 row. A failed insert marks
    ''' the result False but does not stop the rest. A Nothing or empty list returns True without
    ''' touching the table.
    ''' </summary>
    Public Function DevSuperItems_Add(Recs As List(Of dbDevSuperItem)) As Boolean
        Dim CmdText As String
        Dim ReturnVal As Boolean
        Dim dbCommand As DbCommand
        Dim TestResult As Integer
        Dim Rec As DataItems.dbDevSuperItem

        Try
            ReturnVal = True
            If Recs IsNot Nothing Then
                If Recs.Count > 0 Then
                    CmdText = "INSERT INTO DEVSUPERITEMS ([MacNum], [ItemText], [ItemType]) VALUES (?,?,?)"
                    dbCommand = GetDbCommand(CmdText)
                    Try
                        For Each Rec In Recs
                            dbCommand.Parameters.Clear()
                            dbCommand.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                            dbCommand.Parameters.Add(GetDbParameter("@ItemText", Rec.ItemText))
                            dbCommand.Parameters.Add(GetDbParameter("@ItemType", Rec.ItemType))
                            TestResult = PerformCommand(dbCommand)
                            If TestResult <> 1 Then
                                ReturnVal = False
                            End If
                        Next
                    Finally
                        If dbCommand IsNot Nothing Then
                            dbCommand.Dispose()
                        End If
                    End Try
                End If
            End If
            DevSuperItems_Add = ReturnVal
        Catch ex As Exception
            DevSuperItems_Add = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns True whether or not any rows matched, so deleting under a MAC with no items still
    ''' counts as success.
    ''' </summary>
    Public Function DevSuperItems_DeleteAll(ByVal MacNum As String) As Boolean
        Dim CmdText As String

        Try
            CmdText = "DELETE FROM DEVSUPERITEMS " &
                "WHERE (MacNum='" & FixString(MacNum) & "')"
            PerformCommand(CmdText)
            DevSuperItems_DeleteAll = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            DevSuperItems_DeleteAll = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the items of the given type for the MAC. RecsChanged is True when at least one
    ''' row was removed, and success does not depend on the count.
    ''' </summary>
    Public Function DevSuperItems_DeleteType(ByVal MacNum As String, ByVal ItemType As DevSuperModes,
                                             ByRef RecsChanged As Boolean) As Boolean
        Dim CmdText As String

        Try
            RecsChanged = False
            CmdText = "DELETE FROM DEVSUPERITEMS " &
                "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                "(ItemType=" & CInt(ItemType) & ")"
            If PerformCommand(CmdText) > 0 Then
                RecsChanged = True
            End If
            DevSuperItems_DeleteType = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            DevSuperItems_DeleteType = False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 both when the MAC has no items and when the query throws, so callers cannot tell
    ''' the two apart.
    ''' </summary>
    Public Function DevSuperItems_GetNumItems(ByVal MacNum As String) As Integer
        Dim ReturnVal As Integer
        Dim CmdText As String

        Try
            ReturnVal = 0
            CmdText = "SELECT COUNT(*) FROM DEVSUPERITEMS " &
                "WHERE (MacNum='" & FixString(MacNum) & "')"
            ReturnVal = ExecuteIntQuery(CmdText)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return ReturnVal
    End Function

    ''' <summary>
    ''' Returns the item texts of one type for a MAC as a set. Items is replaced with a new empty
    ''' set before the query, so a caller gets an empty set rather than Nothing even when the method
    ''' fails.
    ''' </summary>
    Public Function DevSuperItems_GetValues(ByVal MacNum As String, ByVal ItemType As DevSuperModes,
                                            ByRef Items As HashSet(Of String)) As Boolean

        Dim ReturnVal As Boolean
        Dim CmdText As String
        Dim DT As DataTable
        Dim ItemText As String

        Try
            ReturnVal = True
            Items = New HashSet(Of String)
            CmdText = "SELECT * FROM DEVSUPERITEMS " &
                   "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                   "(ItemType=" & CInt(ItemType) & ") ORDER BY ItemText"
            DT = FillDataTable("DEVSUPERITEMS", CmdText)
            Try
                For Each Row As DataRow In DT.Rows
                    ItemText = CStr(Row.Item("ItemText"))
                    ' Duplicate ItemText values collapse into a single entry in the set.
                    Items.Add(ItemText)
                Next
            Finally
                If DT IsNot Nothing Then
                    DT.Dispose()
                End If
            End Try

            DevSuperItems_GetValues = ReturnVal
        Catch ex As Exception
            DevSuperItems_GetValues = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Builds an N-by-2 array for one MAC and item type: column 0 holds the stored ItemText and
    ''' column 1 a display name looked up from other tables. NumRecs is set to N. Only LinkUnit and
    ''' CodeToChannel are supported. Any other type, or an exception, yields False with Items
    ''' Nothing and NumRecs 0.
    ''' </summary>
    Public Function DevSuperItems_GetWithNames(ByVal MacNum As String, ByVal ItemType As DevSuperModes,
                                               ByRef Items As String(,), ByRef NumRecs As Integer) As Boolean
        Dim ReturnVal As Boolean
        Dim CmdText As String
        Dim DT As DataTable
        Dim ItemText As String
        Dim ItemName As String
        Dim LookupFieldName As String
        Dim NameFieldName As String
        Dim Index As Integer
        Dim DR As DataRow
        Dim Recs() As DataRow
        Dim LookupDT As DataTable
        Dim OtherFieldName As String
        Dim MatchDevType As Integer
        Dim VersionInfo As Version
        Dim DevFeatures As FeatureSet
        Dim RowCount As Integer
        Dim FTypes As List(Of FeatureTypes)
        Dim Sets As Dictionary(Of String, FeatureSet) = Nothing
        Dim MatchMac As String

        Try
            ReturnVal = True
            Items = Nothing
            NumRecs = 0

            CmdText = "SELECT * FROM DEVSUPERITEMS " &
                    "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                    "(ItemType=" & CInt(ItemType) & ") ORDER BY ItemText"
            DT = FillDataTable("DEVSUPERITEMS", CmdText, True)
            Try
                RowCount = DT.Rows.Count
                If RowCount > 0 Then
                    ' Both bounds are upper indices. For example, 3 rows give Items(0..2, 0..1),
                    ' which is one row per stored item plus a text column and a name column.
                    ReDim Items(RowCount - 1, 1)
                    Select Case ItemType
                        Case DevSuperModes.LinkUnit
                            '--------------------------------------------------
                            ' only IP Addresses are valid
                            '--------------------------------------------------
                            CmdText = "SELECT A.* FROM AllIPSettings AS A " &
                                      "WHERE (EXISTS (SELECT D.* FROM DEVSUPERITEMS AS D " &
                                      "WHERE (D.MacNum='" & FixString(MacNum) & "') AND " &
                                      "(D.ItemType=" & CInt(ItemType) & ") AND " &
                                      "(D.ItemText=A.IPAddr)))"
                            LookupFieldName = "IPAddr"
                        Case DevSuperModes.CodeToChannel
                            '---------------------------------------
                            ' only dial codes are valid
                            '---------------------------------------
                            CmdText = "SELECT C.MacNum, C.Channel, C.DialCode, C.Description, " &
                                      "C.cidname, B.DevType, B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild " &
                                      "FROM CHANNELS AS C INNER JOIN BOXES AS B " &
                                      "ON C.MacNum=B.MacNum " &
                                      "WHERE (EXISTS (SELECT D.* FROM DEVSUPERITEMS AS D " &
                                      "WHERE (D.MacNum='" & FixString(MacNum) & "') AND " &
                                      "(D.ItemType=" & CInt(ItemType) & ") AND " &
                                      "(D.ItemText=C.DialCode)))"
                            LookupFieldName = "DialCode"
                            FTypes = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VPH)
                            ' Feature sets are loaded only when the VPH group (caller ID besides the model
                            ' flag) has feature types. Without them DevFeatures stays Nothing for
                            ' AllowChannelCID.
                            If FTypes.Count > 0 Then
                                Features_GetMultiSet(Sets, FTypes, Nothing, False)
                            End If
                        Case Else
                            ReturnVal = False
                            LookupFieldName = String.Empty
                    End Select

                    If ReturnVal Then
                        ' The lookup table is loaded once for all items and then filtered in
                        ' memory for each item. This avoids one query per row.
                        LookupDT = FillDataTable("LOOKUPTABLE", CmdText, True)
                        Try
                            For Index = 0 To RowCount - 1
                                DevFeatures = Nothing
                                ItemText = CStr(DT.Rows(Index).Item("ItemText"))
                                ItemName = String.Empty
                                '-------------------------------------------------
                                ' LookupDT is created with all fields from the lookup
                                '-------------------------------------------------
                                CmdText = String.Format("{0}='{1}'", LookupFieldName, ItemText)
                                Recs = LookupDT.Select(CmdText)
                                ' A name is taken only when exactly one lookup row matches. With
                                ' zero or several matches the row keeps its ItemText and gets an
                                ' empty name.
                                If Recs.Length = 1 Then
                                    DR = Recs(0)
                                    NameFieldName = String.Empty
                                    OtherFieldName = String.Empty
                                    Select Case ItemType
                                        Case DevSuperModes.LinkUnit
                                            NameFieldName = "BoxName"
                                        Case DevSuperModes.CodeToChannel
                                            MatchMac = CStr(DR("MacNum"))
                                            MatchDevType = CInt(DR("DevType"))
                                            VersionInfo = Boxes_BuildSoftVers(DR)
                                            If Sets IsNot Nothing Then
                                                If Sets.ContainsKey(MatchMac) Then
                                                    DevFeatures = Sets(MatchMac)
                                                End If
                                            End If
                                            ' The caller ID name is used only when the channel's
                                            ' device type allows channel CID for its feature set
                                            ' and software version. Otherwise the name falls
                                            ' through to Description.
                                            If DEVINFO.Item(MatchDevType).AllowChannelCID(DevFeatures, VersionInfo) Then
                                                NameFieldName = "cidname"
                                            End If
                                            OtherFieldName = "Description"

                                    End Select
                                    ' Names resolve in order: the name field, then the other
                                    ' field, then an empty string. Example: a blank cidname with a
                                    ' Description present gives the Description.
                                    If String.IsNullOrWhiteSpace(ItemName) Then
                                        If Not String.IsNullOrWhiteSpace(NameFieldName) Then
                                            ItemName = CStr(DR(NameFieldName))
                                        End If
                                    End If
                                    If String.IsNullOrWhiteSpace(ItemName) Then
                                        If Not String.IsNullOrWhiteSpace(OtherFieldName) Then
                                            ItemName = CStr(DR(OtherFieldName))
                                        End If
                                    End If
                                    If String.IsNullOrWhiteSpace(ItemName) Then
                                        ItemName = String.Empty
                                    End If
                                End If

                                Items(Index, 0) = ItemText
                                Items(Index, 1) = ItemName
                            Next
                        Finally
                            If LookupDT IsNot Nothing Then
                                LookupDT.Dispose()
                            End If
                        End Try
                    End If
                End If
            Finally
                If DT IsNot Nothing Then
                    DT.Dispose()
                End If
            End Try

        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' This Finally sets NumRecs only on success. With zero stored rows the method returns
            ' True, Items stays Nothing and NumRecs is 0.
            If ReturnVal Then
                NumRecs = RowCount
            Else
                Items = Nothing
                NumRecs = 0
            End If
        End Try
        Return ReturnVal
    End Function

End Class
