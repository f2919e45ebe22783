' Copies a chosen set of settings from one source channel, identified by the form's m_MacNum and
' m_ItemNum, to a list of destination channels. CopyChannel first maps each selected copy item to
' need flags. These flags decide which source records to load and which destination feature groups
' to fetch. Every load is gated by a shared ok flag, so the first failure skips the rest. Each
' destination is then handled in its own database transaction, with the copy steps run in a fixed
' order and committed only if all succeed. Flags raised by committed destinations drive the work
' done after the loop and the overall result.
Imports VIP102BTool.modVIPTool
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmCopySettings
	Inherits System.Windows.Forms.Form

#Region "Member variables"

#End Region

#Region "Helper functions"

    ''' <summary>
    ''' Returns Success, Failed or Incomplete for the whole run and reports a result for each
    ''' destination row as it finishes. SuccessItems holds only the keys of rows that copied fully
    ''' without needing a line-out follow-up. RestoreData collects the previous type-description
    ''' text of each row whose description was changed, keyed by the row's ItemKey.
    ''' </summary>
    Private Function CopyChannel(ByVal CopyItems As HashSet(Of DeviceEnums.ItemsToCopy), ByVal DestItems As List(Of DataSupport.CopyDestItem), _
                                 ByRef SuccessItems As List(Of String), ByRef RestoreData As RestoreVals) As CopyResults

        ' xType, xItem and xVers are reloaded from each destination item at the start of its pass,
        ' so they always describe the destination currently being copied.
        Dim xType As Integer
        Dim xItem As Integer
        Dim xVers As Version
        ' Worked out once from the source device and channel, then written unchanged to every
        ' destination and used to build the new type description.
        Dim any1wayChange As Boolean
        ' Output of Inputs_CopySettings; it is overwritten by each destination's input copy.
        Dim srcInputNum As Integer
        ' Declared outside the Try so the outer Catch can still return Incomplete if a destination
        ' had already raised this flag before an exception.
        Dim needLineOutDisable As Boolean
        ' Kept outside the per-destination Try so the inner Catch can pass the transaction message
        ' to Transaction_Rollback.
        Dim msg As String = ""

        ' Source records are loaded once, before the destination loop, and stay Nothing unless a
        ' selected copy item needs them.
        Dim SrcChan As dbChannel = Nothing
        Dim SrcPort As dbSecurePort = Nothing
        ' A partial copy of SrcPort holding only the four override and source fields; it is
        ' retargeted to each destination before it is written.
        Dim SrcPort2 As dbSecurePort = Nothing
        Dim SrcSecChan As dbSecureChannel = Nothing
        Dim SrcPhone As dbVoipPhone = Nothing
        Dim SrcInput As dbInput = Nothing

        Dim CopyTypes As List(Of DeviceEnums.ItemsToCopy) = Nothing

        ' Destination feature sets keyed by device MAC, so every channel on the same device shares
        ' one lookup.
        Dim DestInfo As Dictionary(Of String, FeatureSet) = Nothing

        ' Collects only the input-related copy items; just this subset is handed to
        ' Inputs_CopySettings, while the other copy calls receive the full CopyItems set.
        Dim CopyList As HashSet(Of DeviceEnums.ItemsToCopy) = Nothing

        Dim DevTypes As Dictionary(Of Integer, dbDevType) = Nothing

        ' Filled for the source device by GetGroupMemberInfo and passed unchanged to
        ' PerformGroupMemCopy for each destination.
        Dim Groups As Dictionary(Of String, dbGroup) = Nothing
        Dim GroupMem As Dictionary(Of String, dbGroupMember) = Nothing
        Dim MemberList As Dictionary(Of String, Dictionary(Of String, dbGroup)) = Nothing

        Dim HuntInfo As List(Of dbHuntGroup) = Nothing

        Try

            ' Starts as Success; later steps only lower it to Failed or Incomplete.
            CopyChannel = CopyResults.Success
            SuccessItems = New List(Of String)
            RestoreData = New RestoreVals(TypeDescCol)

            ' ok gates each source-loading step below. Once one step fails, the later loads are
            ' skipped and gotInfo stays False.
            Dim ok As Boolean = True
            Dim needChannels As Boolean = False
            Dim needVPH As Boolean = False
            Dim needChanFunc As Boolean = False
            Dim needAudioPage As Boolean = False
            Dim needInputs As Boolean = False
            Dim needRawCrossPoint As Boolean = False
            Dim needPorts As Boolean = False
            Dim needSecPort As Boolean = False
            Dim needSecChan As Boolean = False
            Dim needAcceptInsecure As Boolean = False
            Dim needGroupMem As Boolean = False
            Dim needHuntGroups As Boolean = False
            Dim needHuntFeatures As Boolean = False
            Dim needAudioPatterns1_3 As Boolean = False
            Dim needAudioPatterns4_6 As Boolean = False
            Dim gotInfo As Boolean = False
            ' Reset inside the Try; any destination that commits with a line-out follow-up sets it
            ' again.
            needLineOutDisable = False
            Dim needSecSetup As Boolean = False
            ' Becomes True after the first committed destination that needed a page-group reset.
            ' This limits the device-wide GroupMemList update request to one successful call per
            ' run.
            Dim scanPageSources As Boolean = False

            '#Initialization

            CopyList = New HashSet(Of DeviceEnums.ItemsToCopy)
            ' When the selection is empty, no need flag is set and no destination opens a
            ' transaction. Each destination row that has a key is then reported as Failed, because
            ' succeedOK never becomes True.
            CopyTypes = CopyItems.ToList()

            'Get source channel info
            If (CopyTypes.Count > 0) Then

                For Each item As ItemsToCopy In CopyTypes

                    ' Every branch sets needChannels, so any non-empty selection loads data. Items
                    ' not listed here, such as VoipPageSoureServer, fall to Case Else and are
                    ' copied through Channels_CopySettings.
                    Select Case item
                        ' Source settings are copied through the secure port record, so the source
                        ' port is loaded.
                        Case ItemsToCopy.ChnlSourceSettings

                            needChannels = True
                            needPorts = True

                        ' Source permissions use the port's SuperSource value and its secure ID,
                        ' so the port is loaded here as well.
                        Case ItemsToCopy.ChnlSourcePermissions

                            needChannels = True
                            needSecPort = True

                        ' Destination permissions use the source's secure channel record and its
                        ' channel maps.
                        Case ItemsToCopy.ChnlDestPermissions

                            needChannels = True
                            needSecChan = True

                        Case ItemsToCopy.ChnlDestInsecure

                            needChannels = True
                            needAcceptInsecure = True

                        ' Input-level items are the only ones added to CopyList; they need the
                        ' source input record.
                        Case ItemsToCopy.AutoAnsVoiceAnn, _
                             ItemsToCopy.InputAccessLevels, _
                             ItemsToCopy.InputSuperLocal, _
                             ItemsToCopy.InputMixMinusOptions, _
                             ItemsToCopy.MicLevelAdjust

                            needChannels = True
                            needInputs = True
                            CopyList.Add(item)

                        Case ItemsToCopy.ChnlMode

                            needChannels = True
                            'Channel oneway is used to translate to input dest feature values
                            'for paging pc.  The one way setting is used by both and must
                            'be same for them to sync.
                            needAudioPage = True

                        Case ItemsToCopy.ChnlGroupMems

                            needChannels = True
                            needGroupMem = True

                        Case ItemsToCopy.HuntGroupDest

                            needChannels = True
                            needHuntGroups = True

                        ' These items go through Channels_CopySettings and also add the HuntGroups
                        ' feature group to the destination lookup.
                        Case ItemsToCopy.InputButtonTranslations, _
                             ItemsToCopy.OutputHWireSettings, _
                             ItemsToCopy.IntercomNetworkSettings, _
                             ItemsToCopy.ChanLinkSettings, _
                             ItemsToCopy.InputStandardFunctons

                            needChannels = True
                            needChanFunc = True
                            needHuntFeatures = True

                        ' Crosspoint mapping adds the Analog feature group to the destination
                        ' lookup.
                        Case ItemsToCopy.CrosspointMapping

                            needChannels = True
                            needChanFunc = True
                            needRawCrossPoint = True

                        ' Patterns 1 and 3 are checked against AudioPatternsPart1, while patterns
                        ' 4 to 6 below use AudioPatternsPart2.
                        Case ItemsToCopy.AudioPattern1, _
                             ItemsToCopy.AudioPattern3

                            needChannels = True
                            needChanFunc = True
                            needAudioPatterns1_3 = True

                        Case ItemsToCopy.AudioPattern4, _
                             ItemsToCopy.AudioPattern5, _
                             ItemsToCopy.AudioPattern6

                            needChannels = True
                            needChanFunc = True
                            needAudioPatterns4_6 = True

                        ' Phone items are copied from the source device's VoIP phone entry rather
                        ' than from the channel record.
                        Case ItemsToCopy.VPHIdleTimeout, _
                             ItemsToCopy.VPHXmtVol, _
                             ItemsToCopy.VPHPassCode, _
                             ItemsToCopy.VPHKeyTimeouts, _
                             ItemsToCopy.VPHCtrlKeys, _
                             ItemsToCopy.VPHCallTimer

                            needChannels = True
                            needVPH = True

                        Case Else

                            needChannels = True
                            needChanFunc = True

                    End Select

                Next

            End If

            ' Every load below runs only when the previous ones succeeded. A failure in any of
            ' them marks the whole run Failed before any destination is touched.
            If needChannels Then

                ' SrcChan is needed both by Channels_CopySettings and, for the ChnlMode item, by
                ' the one-way value worked out below.
                If ok AndAlso (needChanFunc Or needAudioPage) Then

                    If Not dbAccess.Channels_GetItem(SrcChan, m_MacNum, m_ItemNum) Then
                        ok = False
                    Else

                        If needAudioPage Then

                            ' Sets the one-way value written to every destination. For a Dual
                            ' device with a global one-way setting it comes from the form's
                            ' m_OneWayFlag, otherwise from the source channel. ChannelSpecific mode always
                            ' writes True, and any other mode writes False.
                            Select Case DEVINFO(m_DevType).OneWayMode
                                Case OneWayModes.Dual

                                    If (DEVINFO(m_DevType).OneWayGlobal) Then

                                        any1wayChange = m_OneWayFlag

                                    Else

                                        any1wayChange = SrcChan.OneWayFlag
                                    End If

                                Case OneWayModes.ChannelSpecific

                                    any1wayChange = True

                                Case Else

                                    any1wayChange = False

                            End Select

                        End If

                    End If

                End If

                If (ok) Then

                    If (needInputs) Then

                        ' Loads the source channel's input record, which Inputs_CopySettings later
                        ' copies from.
                        If Not dbAccess.Inputs_GetItem(SrcInput, m_MacNum, 0, m_ItemNum) Then
                            ok = False
                        End If

                    End If

                End If

                If (ok) Then

                    'Get source phone info
                    If needVPH Then

                        'Make sure the source phone entry is ready
                        If Not dbAccess.VoipPhone_GetItem(m_MacNum, SrcPhone) Then
                            ok = False
                        End If

                    End If

                End If

                If (ok) Then

                    'Get source ports info
                    If (needPorts Or needSecPort) Then

                        ' SrcPort itself is left intact because the permission path reads its
                        ' SuperSource and SecureID for every destination.
                        If Not dbAccess.SecurePorts_GetItem(m_MacNum, m_ItemNum, SrcPort) Then
                            ok = False
                        Else
                            ' Only these four fields are carried over; every other field of
                            ' SrcPort2 keeps the value of a freshly created dbSecurePort.
                            SrcPort2 = New dbSecurePort

                            SrcPort2.AllowOverride = SrcPort.AllowOverride
                            SrcPort2.RequireID = SrcPort.RequireID
                            SrcPort2.UserOverPort = SrcPort.UserOverPort
                            SrcPort2.SuperSource = SrcPort.SuperSource

                        End If

                    End If

                End If

                If (ok) Then

                    'Get source channel security info
                    If (needSecChan Or needAcceptInsecure) Then
                        ' One source secure-channel record serves both the accept-insecure copy
                        ' and the super-destination copy.
                        If Not dbAccess.SecureChannels_GetItem(m_MacNum, m_ItemNum, SrcSecChan) Then
                            ok = False
                        Else
                            ' This same object is later retargeted to each destination by setting
                            ' MacNum and Channel, so these source-specific text fields are blanked
                            ' first and are not passed on.
                            SrcSecChan.BoxName = ""
                            SrcSecChan.Description = ""
                            SrcSecChan.DialCode = ""
                        End If
                    End If

                End If

                If (ok) Then

                    'Get source group member info
                    If (needGroupMem) Then

                        ' Reads the source device's groups, group members and member list in one
                        ' call.
                        If Not GetGroupMemberInfo(m_MacNum, Groups, GroupMem, MemberList) Then
                            ok = False
                        End If

                    End If

                End If

                If (ok) Then

                    If (needHuntGroups) Then

                        ' HuntInfo holds the source channel's hunt group rows and is copied as a
                        ' whole to each destination.
                        If Not dbAccess.HuntGroups_GetItems(m_MacNum, m_ItemNum, HuntInfo) Then
                            ok = False
                        End If

                    End If

                End If

                If (ok) Then

                    'Get all device types
                    If Not dbAccess.DevTypes_GetAll(DevTypes) Then
                        ok = False
                    End If

                End If

                If (ok) Then

                    ' Destination MACs are de-duplicated, so two channels on one device cause a
                    ' single feature-set fetch.
                    Dim DestMacs As HashSet(Of String) = New HashSet(Of String)

                    If (DestItems IsNot Nothing) Then
                        For Each item As DataSupport.CopyDestItem In DestItems
                            DestMacs.Add(item.MacNum)
                        Next
                    End If


                    ' Codecs, GlobalVals and VolumeControls are always requested. The other groups are
                    ' added only when a selected item needs them.
                    Dim DestGroups As New List(Of DeviceEnums.FeatureGroups)

                    DestGroups.Add(DeviceEnums.FeatureGroups.Codecs)
                    DestGroups.Add(DeviceEnums.FeatureGroups.GlobalVals)
                    DestGroups.Add(DeviceEnums.FeatureGroups.VolumeControls)

                    If (needHuntFeatures) Then
                        DestGroups.Add(DeviceEnums.FeatureGroups.HuntGroups)
                    End If

                    If (needRawCrossPoint) Then
                        DestGroups.Add(DeviceEnums.FeatureGroups.Analog)
                    End If

                    If (needPorts Or needSecPort Or needSecChan Or needAcceptInsecure) Then
                        DestGroups.Add(DeviceEnums.FeatureGroups.Security)
                    End If

                    ' No need flag exists for this item, so the full CopyItems set is checked
                    ' directly.
                    If (CopyItems.Contains(ItemsToCopy.VoipPageSoureServer)) Then
                        DestGroups.Add(DeviceEnums.FeatureGroups.VoipServer)
                    End If

                    If (needAudioPatterns1_3) Then
                        DestGroups.Add(DeviceEnums.FeatureGroups.AudioPatternsPart1)
                    End If

                    If (needAudioPatterns4_6) Then
                        DestGroups.Add(DeviceEnums.FeatureGroups.AudioPatternsPart2)
                    End If

                    If (needVPH) Then
                        DestGroups.Add(DeviceEnums.FeatureGroups.VPH)
                    End If

                    Dim DestTypes As List(Of DeviceEnums.FeatureTypes)

                    ' The chosen groups are expanded into individual feature types for a single
                    ' multi-device query.
                    DestTypes = GetFeatureTypesForGroups(DestGroups)

                    ' With no destinations, the fetch is skipped and DestInfo stays Nothing. Each
                    ' destination then works with a Nothing feature set.
                    If (DestTypes.Count > 0 And DestMacs.Count > 0) Then

                        If Not dbAccess.Features_GetMultiSet(DestInfo, DestTypes, DestMacs, False) Then
                            ok = False
                        End If

                    End If

                End If

            End If

            ' gotInfo records whether all source loading succeeded. If it did not, every
            ' destination in the loop below fails without touching the database.
            If (ok) Then
                gotInfo = True
            Else
                CopyChannel = CopyResults.Failed
            End If

            ' Destinations are processed one at a time. A failure or exception on one does not
            ' stop the loop; only the stop button does.
            If (DestItems IsNot Nothing) Then
                If (DestItems.Count > 0) Then

                    For Each item As DataSupport.CopyDestItem In DestItems

                        Dim devMac As String
                        Dim succeedOK As Boolean
                        Dim doLineOutDisable As Boolean

                        ' Per-destination flags are declared inside the Try, so every destination
                        ' starts with them cleared.
                        Try

                            msg = ""

                            ok = True

                            Dim PageSrcInChanged As Boolean = False
                            Dim needCommit As Boolean = False
                            Dim tempCommit As Boolean = False
                            Dim copyOK As Boolean
                            succeedOK = False
                            Dim needSecStampUpdate As Boolean = False
                            Dim doWelcomeVox As Boolean = False
                            Dim needStndDisable As Boolean = False
                            doLineOutDisable = False
                            Dim updateDesc As Boolean = False
                            Dim need1WayReset As Boolean = False
                            Dim needPgGrpReset As Boolean = False
                            Dim needSecStampSync As Boolean = False

                            Dim PgOnly As Boolean = False
                            Dim anyChange As Boolean

                            ' Checked before each destination. Exit For still runs the Finally, so
                            ' the current row is reported as Failed, the remaining rows get no
                            ' result, and the security sync after the loop still runs.
                            If (m_StopPressed) Then

                                CopyChannel = CopyResults.Failed
                                Exit For

                            End If

                            If (Not gotInfo) Then
                                ok = False
                            Else

                                Dim CopyFeatures As FeatureSet = Nothing

                                devMac = item.MacNum
                                xItem = item.ItemNum
                                xType = item.DevType
                                xVers = item.VersObj

                                ' A device missing from DestInfo leaves CopyFeatures as Nothing,
                                ' and that Nothing is what is passed to the DEVINFO feature checks
                                ' and copy calls.
                                If DestInfo IsNot Nothing AndAlso DestInfo.ContainsKey(devMac) Then
                                    CopyFeatures = DestInfo.Item(devMac)
                                End If

                                Dim copyInputStyle As InputConfigStyles = DEVINFO(xType).GetInputConfigStyle(CopyFeatures, xVers)

                                If CopyFeatures IsNot Nothing Then
                                    ' The destination is page-only when the device supports the
                                    ' page-only list and its channel number appears in
                                    ' GB_PageOnlyChans. A page-only channel never has its one-way
                                    ' flag written.
                                    If (DEVINFO(xType).PageOnlyChans.HasFeature(CopyFeatures, xVers)) Then
                                        If (CopyFeatures.GetFeatStringValues(FeatureTypes.GB_PageOnlyChans).Contains(xItem)) Then
                                            PgOnly = True
                                        End If
                                    End If
                                End If

                                If needChannels Then

                                    ' Each destination gets its own transaction. If the
                                    ' transaction cannot begin, no step runs, no rollback is
                                    ' issued, and the row fails.
                                    If Not dbAccess.Transaction_Begin(msg) Then
                                        ok = False
                                    Else

                                        If ok Then

                                            If needAudioPage Then

                                                ' When the device allows the line-out toggle, the
                                                ' one-way value is not written here at all. The
                                                ' destination is instead marked for the line-out
                                                ' follow-up, which makes its result Incomplete.
                                                If (DEVINFO(xType).AllowLineOutToggle(CopyFeatures, xVers)) Then
                                                    doLineOutDisable = True
                                                ElseIf PgOnly = False Then

                                                    If (DEVINFO(xType).AllowOneWayToggle(xVers)) Then

                                                        Dim oneWayGlobal As Boolean = DEVINFO(xType).OneWayGlobal

                                                        If (ok) Then

                                                            ' Each write clears tempCommit first and reads it
                                                            ' back afterwards. A True value after a successful
                                                            ' call is turned into needCommit, which requests a
                                                            ' device update before the commit.
                                                            tempCommit = False

                                                            ' With a global one-way setting, the flag is written
                                                            ' for the whole device through the MAC-only
                                                            ' overload; otherwise only the destination channel
                                                            ' is written.
                                                            If (oneWayGlobal) Then
                                                                If Not dbAccess.Channels_SetOneWayFlag(devMac, any1wayChange, tempCommit) Then
                                                                    ok = False
                                                                End If
                                                            Else
                                                                If Not dbAccess.Channels_SetOneWayFlag(devMac, xItem, any1wayChange, tempCommit) Then
                                                                    ok = False
                                                                End If

                                                            End If

                                                            If ok And tempCommit Then
                                                                needCommit = True
                                                            End If

                                                        End If

                                                        If (ok) Then

                                                            If (oneWayGlobal) Then
                                                                tempCommit = False
                                                                ' A global one-way change is also stored on the box.
                                                                ' If that write reports a change, the row's type
                                                                ' description is rebuilt after the commit, because
                                                                ' that text depends on the one-way value.
                                                                If Not dbAccess.Boxes_SetOneWayGlobal(devMac, any1wayChange, tempCommit) Then
                                                                    ok = False
                                                                Else
                                                                    If tempCommit Then
                                                                        needCommit = True
                                                                        updateDesc = True
                                                                    End If
                                                                End If

                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                        If ok Then

                                            If needChanFunc Then

                                                tempCommit = False

                                                anyChange = False

                                                ' Besides copying, this call reports whether a
                                                ' one-way volume reset, a welcome VOX step or a
                                                ' standard-function disable is needed, and whether
                                                ' anything changed.
                                                If Not dbAccess.Channels_CopySettings(SrcChan, item, CopyFeatures, CopyItems, tempCommit, need1WayReset, _
                                                                                      doWelcomeVox, needStndDisable, anyChange) Then
                                                    ok = False
                                                Else

                                                    If (tempCommit) Then
                                                        needCommit = True
                                                    End If

                                                    ' Any actual channel change also marks the
                                                    ' destination for the line-out follow-up, so a row
                                                    ' whose settings really changed ends up Incomplete
                                                    ' rather than Success.
                                                    If (anyChange) Then
                                                        doLineOutDisable = True
                                                    End If

                                                End If

                                            End If

                                        End If

                                        If ok Then

                                            If needInputs Then

                                                tempCommit = False

                                                anyChange = False

                                                ' Receives CopyList rather than CopyItems, so only
                                                ' the input-level items are copied here.
                                                If Not dbAccess.Inputs_CopySettings(SrcInput, item, CopyFeatures, CopyList, True, tempCommit, _
                                                                                    PageSrcInChanged, srcInputNum, anyChange) Then

                                                    ' A failed input copy is tolerated when the call
                                                    ' reports that the page source input changed; ok
                                                    ' then stays True and the later steps still run.
                                                    If Not PageSrcInChanged Then
                                                        ok = False
                                                    End If

                                                Else

                                                    If (tempCommit) Then
                                                        needCommit = True
                                                    End If

                                                    If (anyChange) Then
                                                        doLineOutDisable = True
                                                    End If
                                                End If
                                            End If

                                        End If

                                        If ok Then

                                            If needHuntGroups Then

                                                tempCommit = False

                                                ' Copies the source hunt groups to this destination
                                                ' using the current code length.
                                                If Not dbAccess.HuntGroups_Copy(HuntInfo, item, CURRENT_CODE_LENGTH, tempCommit) Then
                                                    ok = False
                                                Else
                                                    If (tempCommit) Then
                                                        needCommit = True
                                                    End If
                                                End If
                                            End If

                                        End If

                                        If (ok) Then

                                            If needChanFunc Then

                                                ' The standard input function is disabled only when
                                                ' all of these hold: the copy asked for the welcome
                                                ' VOX step, the device has channel VOX, VOX audio
                                                ' toggling is enforced for its input style, it uses
                                                ' standard inputs, and the copy reported that the
                                                ' disable is needed. This step never sets
                                                ' needCommit.
                                                If doWelcomeVox Then

                                                    If DEVINFO(xType).HasChannelVOX And EnforceVoxAudioToggle(copyInputStyle) Then

                                                        If (DEVINFO(xType).InputStyle = InputStyles.Standard) Then

                                                            If needStndDisable AndAlso Not dbAccess.Inputs_DisableStndFunction(devMac, xItem, 0, copyInputStyle) Then
                                                                ok = False
                                                            End If

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                        If (ok) Then

                                            If needVPH Then

                                                ' Phone settings are skipped without error on
                                                ' devices that do not allow VPH; the destination can
                                                ' still succeed.
                                                If DEVINFO(xType).AllowVPH(CopyFeatures, xVers) Then

                                                    tempCommit = False

                                                    If Not dbAccess.VoipPhone_Copy(SrcPhone, item, CopyFeatures, CopyItems, tempCommit) Then
                                                        ok = False
                                                    Else
                                                        If (tempCommit) Then
                                                            needCommit = True
                                                        End If
                                                    End If

                                                End If

                                            End If

                                        End If

                                        If ok Then

                                            If (needPorts) Then

                                                ' Devices without secure-source support skip this
                                                ' step silently rather than failing.
                                                If DEVINFO(xType).SecureSource.HasFeature(CopyFeatures, xVers) Then

                                                    tempCommit = False

                                                    ' The shared SrcPort2 object is pointed at this
                                                    ' destination before each update, overwriting the
                                                    ' previous destination's MAC and channel.
                                                    SrcPort2.MacNum = devMac
                                                    SrcPort2.Channel = xItem

                                                    If Not dbAccess.SecurePorts_Update(SrcPort2, tempCommit) Then
                                                        ok = False
                                                    Else

                                                        If (tempCommit) Then

                                                            needCommit = True
                                                            needSecStampUpdate = True

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                        If (ok) Then

                                            If (needAcceptInsecure) Then

                                                If DEVINFO(xType).SecureDest.HasFeature(CopyFeatures, xVers) Then

                                                    ' copyOK is True when the destination supports
                                                    ' accept-insecure.
                                                    copyOK = DEVINFO(xType).SecureAcceptInsecure.HasFeature(CopyFeatures, xVers)

                                                    ' A False value is written even to a destination
                                                    ' without accept-insecure support, but a True value
                                                    ' only goes to one that supports it. For example, a
                                                    ' source value of True is skipped for an unsupported
                                                    ' device. A source value of False is written to it,
                                                    ' but without raising the commit or stamp flags.
                                                    If (copyOK = True Or SrcSecChan.AcceptInsecure = False) Then

                                                        tempCommit = False

                                                        SrcSecChan.MacNum = devMac
                                                        SrcSecChan.Channel = xItem

                                                        If Not dbAccess.SecureChannels_UpdateAcceptInsecure(SrcSecChan, tempCommit) Then
                                                            ok = False
                                                        Else
                                                            If tempCommit And copyOK Then
                                                                needCommit = True
                                                                needSecStampUpdate = True
                                                            End If
                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                        If (ok) Then

                                            If needSecChan Then

                                                ' Both the super-destination value and the source
                                                ' channel's security maps are copied to the
                                                ' destination channel. Either change requests a
                                                ' secure stamp update and a security sync after the
                                                ' loop.
                                                If DEVINFO(xType).SecureDest.HasFeature(CopyFeatures, xVers) Then

                                                    If (ok) Then

                                                        tempCommit = False

                                                        SrcSecChan.MacNum = devMac
                                                        SrcSecChan.Channel = xItem

                                                        If Not dbAccess.SecureChannels_UpdateSuperDest(SrcSecChan, tempCommit) Then
                                                            ok = False
                                                        Else
                                                            If (tempCommit) Then
                                                                needCommit = True
                                                                needSecStampUpdate = True
                                                                needSecStampSync = True
                                                            End If
                                                        End If

                                                    End If

                                                    If (ok) Then

                                                        tempCommit = False

                                                        ' This overload copies maps by source and
                                                        ' destination MAC and channel, unlike the secure-ID
                                                        ' overload used in the permissions block below.
                                                        If Not dbAccess.SecureChannelMaps_Copy(m_MacNum, m_ItemNum, devMac, xItem, tempCommit) Then
                                                            ok = False
                                                        Else
                                                            If tempCommit Then
                                                                needCommit = True
                                                                needSecStampUpdate = True
                                                                needSecStampSync = True
                                                            End If
                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                        If (ok) Then

                                            If (needSecPort) Then

                                                If DEVINFO(xType).SecureSource.HasFeature(CopyFeatures, xVers) Then

                                                    Dim SecureID As Integer

                                                    If (ok) Then

                                                        'Obtain the ID for the dest channel info
                                                        SecureID = dbAccess.SecurePorts_GetID(devMac, xItem)

                                                        If (SecureID < 8) Then
                                                            ok = False
                                                        End If

                                                    End If

                                                    If (ok) Then

                                                        tempCommit = False

                                                        ' The permission writes below raise only
                                                        ' needSecStampSync, not needCommit. On their own
                                                        ' they do not request a device update before the
                                                        ' commit; they are handled by the security sync
                                                        ' after the loop.
                                                        If Not dbAccess.SecureIDS_SetSuperSource(SecureID, SrcPort.SuperSource, tempCommit) Then
                                                            ok = False
                                                        Else
                                                            If (tempCommit) Then
                                                                needSecStampSync = True
                                                            End If
                                                        End If

                                                    End If

                                                    If (ok) Then

                                                        tempCommit = False

                                                        ' Channel maps and group maps are copied from the
                                                        ' source port's secure ID to the destination's ID.
                                                        If Not dbAccess.SecureChannelMaps_Copy(SrcPort.SecureID, SecureID, tempCommit) Then
                                                            ok = False
                                                        Else
                                                            If (tempCommit) Then
                                                                needSecStampSync = True
                                                            End If
                                                        End If

                                                    End If

                                                    If (ok) Then

                                                        tempCommit = False

                                                        If Not dbAccess.SecureGroupMaps_Copy(SrcPort.SecureID, SecureID, tempCommit) Then
                                                            ok = False
                                                        Else
                                                            If (tempCommit) Then
                                                                needSecStampSync = True
                                                            End If
                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                        If (ok) Then

                                            'Update the destination secure stamp if contact control settings are changed
                                            'so the contacts will be re-read.
                                            If (needSecStampUpdate) Then
                                                If Not dbAccess.SecureBoxes_SetSecureStamp(devMac) Then
                                                    ok = False
                                                End If
                                            End If

                                        End If

                                        If (ok) Then

                                            If needGroupMem Then

                                                ' Copies the source channel's group memberships onto
                                                ' this destination using the group data loaded
                                                ' before the loop, and reports whether page groups
                                                ' need a reset.
                                                If Not PerformGroupMemCopy(m_MacNum, m_ItemNum, item, False, Groups, GroupMem, MemberList, needPgGrpReset) Then
                                                    ok = False
                                                Else
                                                    If (needPgGrpReset) Then
                                                        needCommit = True
                                                        If Not scanPageSources Then
                                                            ' The device-condition update request is issued only
                                                            ' until one destination has committed with a
                                                            ' page-group reset; after that scanPageSources
                                                            ' suppresses it for the rest of the run.
                                                            If Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.GroupMemList) Then
                                                                ok = False
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        End If

                                        If ok Then

                                            If (needCommit) Then
                                                ' Requests a device update inside the same
                                                ' transaction, so the request is rolled back
                                                ' together with the settings if the commit does not
                                                ' happen.
                                                If Not dbAccess.Boxes_SetUpdateRequired(True, devMac) Then
                                                    ok = False
                                                End If
                                            End If

                                        End If

                                        'Commit changes if channel operations were successful
                                        'Otherwise rollback the changes
                                        If Not ok Then
                                            dbAccess.Transaction_Rollback()
                                        Else

                                            ' A failed commit leaves succeedOK False, so the row
                                            ' is reported as Failed.
                                            If Not dbAccess.Transaction_Commit() Then
                                                ok = False
                                            Else

                                                msg = ""
                                                succeedOK = True

                                                ' These flags are moved to the run-level variables
                                                ' only after a successful commit, so work for
                                                ' rolled-back destinations is never triggered.
                                                If (needPgGrpReset) Then
                                                    scanPageSources = True
                                                End If

                                                If (doLineOutDisable) Then
                                                    needLineOutDisable = True
                                                End If

                                                If (needSecStampSync) Then
                                                    needSecSetup = True
                                                End If

                                                If (need1WayReset) Then
                                                    ' The volume state moves to FinalCommit only after
                                                    ' the one-way reset has actually been committed.
                                                    VOL_STATES.SetVolState(devMac, xItem, clsVolStates.VolStates.FinalCommit)
                                                End If

                                                ' The description is only rebuilt when the global
                                                ' one-way value was written, the destination's
                                                ' device type is known, and the list has a
                                                ' type-description column.
                                                If updateDesc AndAlso DevTypes IsNot Nothing AndAlso DevTypes.ContainsKey(xType) AndAlso TypeDescCol >= 0 Then

                                                    Dim ItemRef As ListViewItem = m_ListTracker.GetItem(item.ItemKey)

                                                    If (ItemRef IsNot Nothing) Then

                                                        Dim PrevDesc As String = ItemRef.SubItems.Item(TypeDescCol).Text
                                                        Dim NewDesc As String
                                                        NewDesc = DevTypes.Item(xType).Description
                                                        ' The new text combines the device type's stored
                                                        ' description with the one-way value that was
                                                        ' written, so it matches what the destination now
                                                        ' holds.
                                                        NewDesc = DEVINFO.BuildDevTypeDesc(NewDesc, xType, any1wayChange)

                                                        ' StrComp returns a non-zero value when the texts
                                                        ' differ, and VB treats that as True. The row is
                                                        ' therefore updated, and its old text saved in
                                                        ' RestoreData, only when the description really
                                                        ' changes.
                                                        If (StrComp(PrevDesc, NewDesc)) Then

                                                            RestoreData.Values.Add(item.ItemKey, PrevDesc)
                                                            UpdateItemDesc(ItemRef, TypeDescCol, NewDesc)

                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        Catch ex As Exception

                            ' An exception fails only this destination; its transaction is rolled
                            ' back and the loop moves on to the next one.
                            ok = False

                            dbAccess.Transaction_Rollback(msg)
                            Trace.WriteLine(ex.ToString)

                        Finally

                            ' Rows without a key get no result update, are never added to
                            ' SuccessItems, and do not lower the overall result even when they
                            ' fail.
                            If (Len(item.ItemKey) > 0) Then


                                If (Not succeedOK) Then
                                    CopyChannel = CopyResults.Failed
                                    UpdateItemResult(item.ItemKey, CopyResults.Failed)
                                Else

                                    ' A committed destination that needs the line-out follow-up is
                                    ' shown as Incomplete and left out of SuccessItems.
                                    If (doLineOutDisable) Then
                                        needLineOutDisable = True
                                        UpdateItemResult(item.ItemKey, CopyResults.Incomplete)
                                    Else
                                        SuccessItems.Add(item.ItemKey)
                                        UpdateItemResult(item.ItemKey, CopyResults.Success)
                                    End If

                                End If

                            End If

                        End Try

                    Next 'End of loop to all destination items

                    ' The security mapping sync and secure stamp update run once after all
                    ' destinations, and only if at least one destination committed a security
                    ' change.
                    If (needSecSetup) Then
                        If Not dbAccess.Security_Synchronize_Mappings() Then
                            CopyChannel = CopyResults.Failed
                        End If

                        If Not dbAccess.Boxes_SetUpdateRequiredForSecureStamp() Then
                            CopyChannel = CopyResults.Failed
                        End If
                    End If

                End If
            End If

            ' Incomplete outranks Failed. For example, if one destination fails and another
            ' commits with the line-out follow-up, the run returns Incomplete.
            If (needLineOutDisable) Then
                CopyChannel = CopyResults.Incomplete
            End If

        Catch ex As Exception

            ' An exception outside the per-destination handling still returns Incomplete when a
            ' destination has already raised the line-out follow-up, and Failed otherwise.
            Trace.WriteLine(ex.ToString)

            If (needLineOutDisable) Then
                Return CopyResults.Incomplete
            End If

            Return CopyResults.Failed

        End Try

    End Function


#End Region

End Class
