' Copies one category of a source device's settings to a list of destination devices, with one
' function per category: talkback general settings, flasher options, hardware options and LED
' control. Each function first turns the selected ItemsToCopy values into local flags and reads
' the source data once, keyed by m_MacNum. It then walks DestItems and gives each destination its
' own transaction: it writes data adapted to that device's type, version and feature set, flags
' the box as update-required when something changed, and commits or rolls back. Each function
' reports per-destination outcomes through UpdateItemResult and the SuccessItems list. All four
' share the form's m_StopPressed flag, the dbAccess layer and the DEVINFO device table.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

#Region "Variable Declarations"
#End Region

#Region "Item Types Copy Functions"
    ''' <summary>
    ''' Copies the talkback general settings from the source device's properties record to each
    ''' destination. It returns Failed if the source read fails, if any destination fails, if stop
    ''' is pressed or if an exception is thrown. Otherwise it returns Success, including when
    ''' DestItems is Nothing or empty.
    ''' </summary>
    Private Function CopyTalkback(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults
        ' Holds the transaction handle across the Try so the catch handler can roll back whatever
        ' transaction was open when an exception was thrown.
        Dim trans As String = ""

        Try
            Dim TbData As dbProperties = Nothing
            ' Assigned inside the Try because it is ByRef, so after an exception the caller still
            ' receives the keys of destinations that were committed before the throw.
            SuccessItems = New List(Of String)
            Dim Rollback As Boolean = False, Update As Boolean = False, SetUpdate As Boolean, ItemUpdate As Boolean
            Dim Error_Renamed As Boolean = False, UpdateReq As Boolean = False
            Dim RtnValue As Boolean

            'Check if the source device uses the global door time
            Dim SrcNoGlobalDoor As Boolean = False
            ' Decided once from the source device's type, version and relay count; this result
            ' feeds the per-destination door-time decision further down.
            If Not DEVINFO(m_DevType).UseGlobalDoorTime(m_VersObj, m_NumRelays) Then
                SrcNoGlobalDoor = True
            End If

            'Are we copying General Settings
            Dim CopyGenSet As Boolean = False
            ' Only ItemsToCopy.TBSettings matters here; any other selected item leaves CopyGenSet
            ' False, and then no destination is written.
            Dim CopyItemList As List(Of ItemsToCopy) = CopyItems.ToList()
            If CopyItemList.Count > 0 Then
                For Each CopyItem As ItemsToCopy In CopyItemList
                    If CopyItem = ItemsToCopy.TBSettings Then
                        CopyGenSet = True
                        UpdateReq = True
                    End If
                Next CopyItem
            End If

            'Get the talkback data if copying general settings
            If CopyGenSet Then
                ' The single source read for the whole run; if it fails, Update becomes False
                ' below and every destination is reported as failed without any write.
                If UpdateReq AndAlso Not Error_Renamed AndAlso Not dbAccess.Properties_GetItem(TbData, m_MacNum) Then
                    Error_Renamed = True
                End If
            End If

            ' Captured before the loop so a failure at one destination does not stop later
            ' destinations from being attempted; only a source-side error blocks them all.
            Update = Not Error_Renamed
            Dim destmac As String
            Dim destDevType As Integer
            Dim destVers As Version
            Dim NumRelays As Integer
            Dim doGettoneData As Boolean
            ' Each destination is independent: it gets its own transaction, so a failure rolls
            ' back only that device's changes and earlier commits stay in place.
            If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then
                For Each DestItem As CopyDestItem In DestItems
                    trans = ""
                    Rollback = False
                    ItemUpdate = False
                    ' The stop check runs before each destination; destinations after it get no
                    ' result from UpdateItemResult and are not added to SuccessItems.
                    If m_StopPressed Then
                        Error_Renamed = True
                        Exit For
                    End If
                    ' With a failed source read no transaction is opened; marking Rollback routes
                    ' the item to the Failed branch at the bottom of the loop.
                    If Not Update Then
                        Rollback = True
                    Else
                        destmac = DestItem.MacNum
                        destDevType = DestItem.DevType
                        destVers = DestItem.VersObj

                        ' When TBSettings is not selected, nothing is written and the destination
                        ' still falls through to the Success branch.
                        If CopyGenSet Then
                            'Start up a transaction and copy the data
                            If Not dbAccess.Transaction_Begin(trans) Then
                                Rollback = True
                            Else
                                If Not Rollback Then
                                    If UpdateReq Then
                                        doGettoneData = False
                                        ' The one source object is retargeted for each destination
                                        ' by overwriting its MacNum, so the record written is the
                                        ' source data under the destination's key.
                                        TbData.MacNum = destmac
                                        ' doGettoneData becomes True if the source does not use
                                        ' global door time, or if the destination does not, or if
                                        ' the door time needs extended support that the
                                        ' destination lacks; it is passed to Properties_UpdateTB.
                                        If SrcNoGlobalDoor Then
                                            doGettoneData = True
                                        Else
                                            ' The destination's relay count is read from the
                                            ' database rather than from DestItem because
                                            ' UseGlobalDoorTime depends on it.
                                            NumRelays = dbAccess.Boxes_GetNumRelays(destmac)

                                            If Not DEVINFO(destDevType).UseGlobalDoorTime(destVers, NumRelays) Then
                                                doGettoneData = True
                                            Else
                                                ' Example: with a source door time of 8 and a
                                                ' destination that uses global door time but lacks
                                                ' DoorTimeExt for its version, doGettoneData is
                                                ' True; with a door time of 5 it stays False
                                                ' whatever the extension support.
                                                If TbData.DoorTime > 5 Then
                                                    'Door times above 5 seconds need extended global door time support
                                                    If Not DEVINFO(destDevType).DoorTimeExt.HasFeature(destVers) Then
                                                        doGettoneData = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' ItemUpdate is set on any successful write, not only on a
                                        ' reported change, so each destination written here is
                                        ' flagged update-required.
                                        If Not dbAccess.Properties_UpdateTB(TbData, doGettoneData) Then
                                            Rollback = True
                                        Else
                                            'Set the updated flag if the talkback data was updated
                                            ItemUpdate = True
                                        End If
                                    End If
                                End If

                                'Set the update required flag on this item if any changes were successfully made
                                If Not Rollback Then
                                    If ItemUpdate Then
                                        ' Runs inside the same transaction, so if setting the flag
                                        ' fails the talkback write is undone with it.
                                        SetUpdate = dbAccess.Boxes_SetUpdateRequired(True, destmac)
                                        If Not SetUpdate Then
                                            Rollback = True
                                        End If
                                    End If
                                End If

                                'Process the transaction (rollback or commit)
                                If Rollback Then
                                    ' The rollback happens inside this transaction's scope; trans
                                    ' still holds its handle, which lets the catch handler see it
                                    ' if a later call throws.
                                    dbAccess.Transaction_Rollback()
                                Else
                                    ' A failed commit counts as a failure for this destination
                                    ' even though every write before it succeeded.
                                    RtnValue = dbAccess.Transaction_Commit()
                                    If Not RtnValue Then
                                        Rollback = True
                                    Else
                                        ' Clearing trans after a successful commit keeps the catch
                                        ' handler from being passed the handle of a transaction
                                        ' that has already been committed.
                                        trans = ""
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Any failure, including a source-read failure or a failed commit, makes the
                    ' whole function return Failed. Other destinations keep their own results.
                    If Rollback Then
                        Error_Renamed = True
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                    Else
                        SuccessItems.Add(DestItem.ItemKey)
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                    End If
                Next DestItem
            End If

            ' Error_Renamed covers a source-read failure, any failed destination and a stop
            ' request.
            If Error_Renamed Then
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If
        Catch ex As Exception
            ' Records the exception text through Trace and reports Failed; destinations committed
            ' before the throw keep their changes.
            dbAccess.Transaction_Rollback(trans)
            Trace.WriteLine(ex.ToString())

            Return CopyResults.Failed
        End Try
    End Function

    ''' <summary>
    ''' Copies flasher settings from the source flasher (m_MacNum, m_ItemNum) to each destination
    ''' flasher item: flash on calls, use flash groups, audio and text. Each destination gets only
    ''' the parts its device type, version and feature set support. When the use-groups setting is
    ''' copied and the source uses groups, the destination's audio and text are reset to defaults
    ''' instead of copied.
    ''' </summary>
    Private Function CopyFlasher(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults
        Dim trans As String = ""

        Try
            Dim flasherData As dbFlasher = Nothing
            SuccessItems = New List(Of String)
            Dim Error_Renamed As Boolean = False, DoCopy As Boolean, RtnValue As Boolean, SetUpdate As Boolean

            'Are we copying Items - Audio/Text Files, Flash On Calls or Flasher Options
            Dim CopyItemOpt As Boolean = False, CopyAudio As Boolean = False, CopyText As Boolean = False, CopyOnCalls As Boolean = False, CopyUseGroups As Boolean = False

            ' The HashSet is copied into a list before scanning. Selected values that are not
            ' flasher items fall through the Select and set no flag.
            Dim CopyItemList As New List(Of ItemsToCopy)(CopyItems)
            If CopyItemList.Count > 0 Then
                For Each CopyItem As ItemsToCopy In CopyItemList
                    ' Every flasher item sets CopyItemOpt, which gates loading the source flasher.
                    ' FlasherUseGroups maps to the use-groups setting and FlasherOnCalls to flash on
                    ' calls.
                    Select Case CopyItem
                        Case ItemsToCopy.FlasherUseGroups
                            CopyItemOpt = True
                            CopyUseGroups = True
                        Case ItemsToCopy.FlasherAudio
                            CopyItemOpt = True
                            CopyAudio = True
                        Case ItemsToCopy.FlasherText
                            CopyItemOpt = True
                            CopyText = True
                        Case ItemsToCopy.FlasherOnCalls
                            CopyItemOpt = True
                            CopyOnCalls = True
                    End Select
                Next CopyItem
            End If

            ' Stays Nothing unless flash on calls is selected, in which case FeatureSet is Nothing
            ' for every destination.
            Dim DestFeatureSets As Generic.Dictionary(Of String, FeatureSet) = Nothing

            'Get the item data if copying flasher options or settings
            If CopyItemOpt Then
                If Not Error_Renamed Then
                    ' The source flasher read that supplies every value written below; if it
                    ' fails, Update becomes False and each destination is reported as failed.
                    If Not dbAccess.Flashers_GetItem(flasherData, m_MacNum, m_ItemNum) Then
                        Error_Renamed = True
                    End If
                End If

                'Get the destination feature sets if copying flash on calls
                If (CopyOnCalls) Then
                    If Not Error_Renamed AndAlso Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then
                        ' Several destination items can share one device MAC, so a HashSet holds
                        ' each MAC once before the single bulk feature query.
                        Dim Macs As New Generic.HashSet(Of String)
                        For Each DestItem As CopyDestItem In DestItems
                            Dim DestMac As String = DestItem.MacNum
                            Macs.Add(DestMac)
                        Next DestItem
                        Dim FeatTypes As New Generic.List(Of FeatureTypes)
                        FeatTypes.Add(VoipDeviceInfo.DeviceEnums.FeatureTypes.GB_FlashOnCalls)
                        ' Only the GB_FlashOnCalls feature type is requested, since that is the
                        ' only feature consulted per destination in this function.
                        If Not dbAccess.Features_GetMultiSet(DestFeatureSets, FeatTypes, Macs, False) Then
                            Error_Renamed = True
                        End If
                    End If
                End If
            End If

            ' Fixed before the loop, so only source-side errors block every destination; errors at
            ' one destination leave the others to be attempted.
            Dim Update As Boolean = Not Error_Renamed
            Dim DoGroupOpt As Boolean

            'Create a Default Flasher Object to set default values
            Dim defFlasher As New dbFlasher
            ' Built once with FlashStyles.Both so it carries default values for both audio and
            ' text; it is written instead of the source data when flash groups take over audio and
            ' text.
            modDefaultVIP.InitDefaults(defFlasher, FlashStyles.Both)

            'Are there destination items to copy the data to
            If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then
                For Each DestItem As CopyDestItem In DestItems
                    trans = ""
                    ' Declared inside the loop so each destination starts with cleared change and
                    ' rollback flags; DoGroupOpt and FeatureSet are reset explicitly for the same
                    ' reason.
                    Dim Rollback As Boolean = False
                    Dim UpdateData As Boolean = False, UpdateReq As Boolean = False, UseGroups As Boolean = False
                    Dim DestDevType As Integer
                    Dim DestVers As Version
                    Dim DestMac As String
                    Dim DestItemNum As Integer
                    Dim CanAudio As Boolean
                    Dim CanText As Boolean
                    Dim HasFlashGroup As Boolean
                    Dim HasFlashCalls As Boolean
                    Dim FeatureSet As FeatureSet
                    DoGroupOpt = False
                    FeatureSet = Nothing
                    If m_StopPressed Then
                        Error_Renamed = True
                        Exit For
                    End If

                    If Not Update Then
                        Rollback = True
                    Else
                        'Get the Destination Mac, Item Number, Device Type and Version
                        DestMac = DestItem.MacNum
                        DestItemNum = DestItem.ItemNum
                        DestDevType = DestItem.DevType
                        DestVers = DestItem.VersObj

                        ' A destination whose MAC is missing from the feature sets keeps
                        ' FeatureSet as Nothing, and that is what is passed to
                        ' FlashOnCalls.HasFeature.
                        If Not DestFeatureSets Is Nothing AndAlso DestFeatureSets.ContainsKey(DestMac) Then
                            FeatureSet = DestFeatureSets.Item(DestMac)
                        End If

                        'Check can flash audio/text for this flasher device
                        HasFlashCalls = False
                        ' Audio and text capability come from the destination's device type alone;
                        ' group support also depends on the destination's version.
                        Dim FlashStyle As FlashStyles = DEVINFO(DestDevType).FlashStyle
                        CanAudio = DeviceInfo.CanFlashAudio(FlashStyle)
                        CanText = DeviceInfo.CanFlashText(FlashStyle)
                        HasFlashGroup = DEVINFO(DestDevType).FlashGroups.HasFeature(DestVers)

                        'Check if this destination device type supports flash on calls
                        If (CopyOnCalls) Then
                            ' Flash on calls is checked only on destinations that can flash audio;
                            ' otherwise HasFlashCalls stays False and that part is skipped.
                            If (CanAudio) Then
                                HasFlashCalls = DEVINFO(DestDevType).FlashOnCalls.HasFeature(FeatureSet, DestVers)
                            End If
                        End If

                        ' The one source flasher and the one default flasher are both retargeted
                        ' to the destination's MAC and item number before any write, so each write
                        ' lands on the destination item.
                        flasherData.MacNum = DestMac
                        flasherData.FlashNum = DestItemNum
                        defFlasher.MacNum = DestMac
                        defFlasher.FlashNum = DestItemNum

                        ' DoGroupOpt is True when at least one selected item is supported here.
                        ' Example: if only FlasherText is selected and the destination's flash
                        ' style cannot show text, it stays False, no transaction opens and the
                        ' item is reported as Success.
                        If (CopyUseGroups And HasFlashGroup) Then
                            DoGroupOpt = True
                        ElseIf (CopyAudio And CanAudio) Then
                            DoGroupOpt = True
                        ElseIf (CopyText And CanText) Then
                            DoGroupOpt = True
                        ElseIf (CopyOnCalls And HasFlashCalls) Then
                            DoGroupOpt = True
                        End If

                        ' CopyItemOpt is also required so no transaction is opened when no flasher
                        ' item was selected.
                        If CopyItemOpt And DoGroupOpt Then
                            'Start up a transaction and copy the data
                            If Not dbAccess.Transaction_Begin(trans) Then
                                Rollback = True
                            End If
                            If Not Rollback Then
                                'Copy flash on calls if supported by this item
                                If CopyOnCalls And HasFlashCalls Then
                                    RtnValue = False
                                    ' DoCopy reports whether the call succeeded and RtnValue
                                    ' whether it changed anything; only a change raises UpdateReq.
                                    DoCopy = dbAccess.Flashers_UpdateOnCalls(flasherData, RtnValue)
                                    If Not DoCopy Then
                                        Rollback = True
                                    ElseIf RtnValue Then
                                        UpdateReq = True
                                    End If
                                End If

                                Dim DoUpdate As Boolean
                                If Not Rollback Then
                                    ' UseGroups records that the group setting was written at all;
                                    ' UpdateData records that it actually changed, and the
                                    ' validation step below needs that.
                                    If CopyUseGroups And HasFlashGroup Then
                                        RtnValue = False
                                        UseGroups = True
                                        DoUpdate = dbAccess.Flashers_UpdateUseGroups(flasherData, RtnValue)
                                        If Not DoUpdate Then
                                            Rollback = True
                                        ElseIf RtnValue Then
                                            UpdateReq = True
                                            UpdateData = True
                                        End If
                                    End If
                                End If

                                If Not Rollback Then
                                    ' Checks the source's UseGroups value, now written to the
                                    ' destination; when it is False the destination box's flash
                                    ' groups are deleted inside the same transaction.
                                    If UseGroups And Not flasherData.UseGroups Then
                                        'Flash group setting was copied and the copied item doesn't use flash groups, so delete any flash groups for this item
                                        RtnValue = False
                                        DoUpdate = dbAccess.FlashGroups_DeleteBox(DestMac, True, RtnValue)
                                        If Not DoUpdate Then
                                            Rollback = True
                                        ElseIf RtnValue Then
                                            UpdateReq = True
                                        End If
                                    End If
                                End If

                                ' Validate flash groups if the flash group setting was copied and changed and the flasher doesn't use flash groups.
                                If Not Rollback AndAlso UseGroups And UpdateData And Not flasherData.UseGroups Then
                                    ' Runs only when the group setting really changed to not using
                                    ' groups, so an unchanged setting skips this validation.
                                    If Not dbAccess.FlashGroups_Validate(False, True) Then
                                        Rollback = True
                                    End If
                                End If

                                If Not Rollback Then
                                    ' Runs for any destination that can flash audio, even when
                                    ' audio itself was not selected, because a copied use-groups
                                    ' setting may require the reset below.
                                    If CanAudio Then
                                        RtnValue = False
                                        ' When groups were copied and the source uses them, the
                                        ' destination's audio is reset to defaults with False as
                                        ' the second argument; otherwise the source audio is
                                        ' written with the destination's group support.
                                        If UseGroups And flasherData.UseGroups Then
                                            DoUpdate = dbAccess.Flashers_UpdateAudio(defFlasher, False, RtnValue)
                                            If Not DoUpdate Then
                                                Rollback = True
                                            End If
                                        ElseIf CopyAudio Then
                                            DoUpdate = dbAccess.Flashers_UpdateAudio(flasherData, HasFlashGroup, RtnValue)
                                            If Not DoUpdate Then
                                                Rollback = True
                                            End If
                                        End If
                                        ' RtnValue is cleared before the branch, so UpdateReq
                                        ' rises only when the chosen call reports a change; it
                                        ' stays False when neither branch ran.
                                        If RtnValue Then
                                            UpdateReq = True
                                        End If
                                    End If
                                End If

                                If Not Rollback Then
                                    ' Mirrors the audio step for text: defaults when groups took
                                    ' over, source text when text was selected, and nothing
                                    ' otherwise.
                                    If CanText Then
                                        RtnValue = False
                                        If UseGroups And flasherData.UseGroups Then
                                            DoUpdate = dbAccess.Flashers_UpdateText(defFlasher, False, RtnValue)
                                            If Not DoUpdate Then
                                                Rollback = True
                                            End If
                                        ElseIf CopyText Then
                                            DoUpdate = dbAccess.Flashers_UpdateText(flasherData, HasFlashGroup, RtnValue)
                                            If Not DoUpdate Then
                                                Rollback = True
                                            End If
                                        End If
                                        If RtnValue Then
                                            UpdateReq = True
                                        End If
                                    End If
                                End If

                                'Set the update required flag on this item if any changes were successfully made
                                If Not Rollback Then
                                    ' UpdateReq collects change reports from every step above; the
                                    ' flag is set only when at least one write reported a change.
                                    If UpdateReq Then
                                        SetUpdate = dbAccess.Boxes_SetUpdateRequired(True, DestMac)
                                        If Not SetUpdate Then
                                            Rollback = True
                                        End If
                                    End If
                                End If

                                'Process the transaction (rollback or commit)
                                If Rollback Then
                                    ' Undoes every write made for this destination, including any
                                    ' flash group deletion.
                                    dbAccess.Transaction_Rollback()
                                Else
                                    Dim RB As Boolean
                                    RB = dbAccess.Transaction_Commit()
                                    If Not RB Then
                                        Rollback = True
                                    Else
                                        trans = ""
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' A destination where nothing was supported never entered the transaction and
                    ' reaches the Success branch here.
                    If Rollback Then
                        Error_Renamed = True
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                    Else
                        SuccessItems.Add(DestItem.ItemKey)
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                    End If
                Next DestItem
            End If

            If Error_Renamed Then
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If
        Catch ex As Exception
            dbAccess.Transaction_Rollback(trans)
            Trace.WriteLine(ex.ToString())

            Return CopyResults.Failed
        End Try
    End Function

    ''' <summary>
    ''' Copies hardware option settings from the source box to each destination: the number of
    ''' flashers and three enable settings. Each is written only when the option list for that
    ''' destination's model, features, version and channel count includes it. Source values are read
    ''' once; each destination's writes share a single transaction.
    ''' </summary>
    Private Function CopyHwOptions(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults
        Dim trans As String = ""

        Try
            Dim BoxData As dbBox = Nothing
            Dim PolyData As dbPolycom = Nothing
            Dim CistData As dbCistera = Nothing
            Dim FlashData As dbFlasher = Nothing
            Dim SynAppsMainData As dbSynAppsMain = Nothing
            SuccessItems = New List(Of String)
            ' Non-hardware items fall through the Select; every hardware item sets CopyConfigs,
            ' and without it no source read and no destination write takes place.
            Dim CopyItemList As New List(Of ItemsToCopy)(CopyItems)
            Dim Rollback As Boolean = False, Update As Boolean = False, DoUpdate As Boolean, SetUpdate As Boolean, UpdateReq As Boolean
            Dim Error_Renamed As Boolean = False, RtnValue As Boolean
            Dim NumFlashers As Integer = 0
            'Are we copying HW Options - Num Flashers, Polycom Enabled, Cistera Enabled or SynApps Enabled
            Dim CopyNumFlashers As Boolean = False, CopyConfigs As Boolean = False
            Dim CopyPolyEnabled As Boolean = False, CopyCistEnabled As Boolean = False, CopySynAppsEnabled As Boolean = False
            Dim PolyEnabled As Boolean = False, CistEnabled As Boolean = False, SynAppsEnabled As Boolean = False

            If CopyItemList.Count > 0 Then
                For Each CopyItem As ItemsToCopy In CopyItemList
                    Select Case CopyItem
                        ' HwOptionFlasher maps to the number of flashers. Every item here sets
                        ' CopyConfigs, which gates all source reads.
                        Case ItemsToCopy.HwOptionFlasher
                            CopyConfigs = True
                            CopyNumFlashers = True
                        Case ItemsToCopy.HwOptionPolycom
                            CopyConfigs = True
                            CopyPolyEnabled = True
                        Case ItemsToCopy.HwOptionCistera
                            CopyConfigs = True
                            CopyCistEnabled = True
                        Case ItemsToCopy.HwOptionSynApps
                            CopyConfigs = True
                            CopySynAppsEnabled = True
                    End Select
                Next CopyItem
            End If

            Dim DestFeatureSets As Generic.Dictionary(Of String, FeatureSet) = Nothing

            If CopyConfigs Then
                ' The whole box record is read, but only its flasher count is kept for copying.
                If CopyNumFlashers Then
                    If Not Error_Renamed Then
                        If Not dbAccess.Boxes_GetItem(BoxData, m_MacNum) Then
                            Error_Renamed = True
                        Else
                            'Save the number of flashers
                            NumFlashers = BoxData.Flashers
                        End If
                    End If
                End If

                If CopyPolyEnabled Then
                    If Not Error_Renamed Then
                        ' The three enable reads return plain Booleans and cannot set
                        ' Error_Renamed, so only the box read and the feature query can block the
                        ' run.
                        PolyEnabled = dbAccess.Polycom_IsEnabled(m_MacNum)
                    End If
                End If

                If CopyCistEnabled Then
                    If Not Error_Renamed Then
                        CistEnabled = dbAccess.Cistera_IsEnabled(m_MacNum)
                    End If
                End If

                If CopySynAppsEnabled Then
                    If Not Error_Renamed Then
                        SynAppsEnabled = dbAccess.SynAppsMain_IsEnabled(m_MacNum)
                    End If
                End If

                'Get the destination feature sets for the board options and option activations
                If Not Error_Renamed Then
                    ' The MAC set is built without checking Count, so an empty DestItems still
                    ' runs the feature query, with an empty set.
                    Dim Macs As New Generic.HashSet(Of String)
                    If Not DestItems Is Nothing Then
                        For Each DestItem As CopyDestItem In DestItems
                            Macs.Add(DestItem.MacNum)
                        Next DestItem
                    End If
                    ' Feature types from two feature groups are fetched for all destinations in
                    ' one call; GetHardwareOptions reads them per destination.
                    Dim FeatTypes As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroups(New Generic.List(Of FeatureGroups) From {
                        FeatureGroups.Polycom,
                        FeatureGroups.SynApps
                    })
                    If Not dbAccess.Features_GetMultiSet(DestFeatureSets, FeatTypes, Macs, False) Then
                        Error_Renamed = True
                    End If
                End If
            End If

            ' Taken after all source reads, so a failed read marks every destination as failed
            ' without opening any transaction.
            Update = Not Error_Renamed
            Dim destmac As String
            Dim destModel As Integer
            Dim destVers As Version
            Dim numChans As Integer
            'Are there destination items to copy the data to
            If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then
                For Each DestItem As CopyDestItem In DestItems
                    trans = ""
                    ' Rollback and UpdateReq are shared with the whole function, so they are
                    ' cleared here to stop one destination's outcome reaching the next.
                    Rollback = False
                    UpdateReq = False
                    If m_StopPressed Then
                        Error_Renamed = True
                        Exit For
                    End If

                    If Not Update Then
                        Rollback = True
                    Else
                        'Get the Destination Mac, Device Type, Version and Number of Channels
                        Dim FeatureSet As FeatureSet = Nothing
                        destmac = DestItem.MacNum
                        destModel = DestItem.DevType
                        destVers = DestItem.VersObj
                        numChans = DestItem.NumChannels

                        ' A destination missing from the feature sets, or a run where they were
                        ' never fetched, passes FeatureSet as Nothing to GetHardwareOptions.
                        If Not DestFeatureSets Is Nothing Then
                            If DestFeatureSets.ContainsKey(destmac) Then
                                FeatureSet = DestFeatureSets.Item(destmac)
                            End If
                        End If

                        'If the device supports any of the copied items
                        If CopyConfigs Then
                            ' The returned list holds the option numbers this destination
                            ' supports; when it is Nothing no transaction is opened and the
                            ' destination is counted as a success with nothing written.
                            Dim itemOptList As List(Of Integer) = DEVINFO.GetHardwareOptions(destmac, CType(destModel, DeviceTypes), FeatureSet, destVers, numChans)

                            'If there are options to copy
                            If Not itemOptList Is Nothing Then
                                'UPDATE SECTION - If any items were copied then start an update transaction
                                If Not dbAccess.Transaction_Begin(trans) Then
                                    Rollback = True
                                Else
                                    If Not Rollback Then
                                        If CopyNumFlashers Then
                                            ' The flasher count is copied only when the
                                            ' destination's options contain 1; otherwise this step
                                            ' is skipped without failing.
                                            If itemOptList.Contains(1) Then
                                                DoUpdate = False
                                                Dim style As FlashStyles = DEVINFO(destModel).FlashStyle
                                                ' A new default flasher is built for the
                                                ' destination's own flash style on each pass, so it
                                                ' carries no values from an earlier destination.
                                                FlashData = New dbFlasher()
                                                modDefaultVIP.InitDefaults(FlashData, style)

                                                ' Set the destination mac after setting the defaults.
                                                FlashData.MacNum = destmac
                                                ' DoUpdate reports whether the flasher count
                                                ' actually changed, and only then is the box flagged
                                                ' update-required.
                                                If Not dbAccess.Flashers_SetOption(FlashData, NumFlashers, DoUpdate) Then
                                                    Rollback = True
                                                ElseIf DoUpdate Then
                                                    UpdateReq = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    If Not Rollback Then
                                        If CopyPolyEnabled Then
                                            ' Options 2, 3 and 4 each gate one enable setting and
                                            ' share one pattern: read the destination record,
                                            ' write only when the value differs, or add a new
                                            ' record when none is found.
                                            If itemOptList.Contains(2) Then
                                                ' A False return here leads to adding a new record
                                                ' rather than failing, so a destination without this
                                                ' record gets one built from defaults with the
                                                ' copied enable value.
                                                If dbAccess.Polycom_GetItem(destmac, PolyData) Then
                                                    If PolyData.PolyEnabled <> PolyEnabled Then
                                                        'Update the Polycom setting if it was different from the setting being copied
                                                        If Not dbAccess.Polycom_SetEnabled(destmac, PolyEnabled) Then
                                                            Rollback = True
                                                        Else
                                                            UpdateReq = True
                                                        End If
                                                    End If
                                                Else
                                                    ' Defaults are set first and the MAC and enable
                                                    ' value after them, so the added record carries the
                                                    ' destination key and the copied setting.
                                                    PolyData = New dbPolycom()
                                                    modDefaultVIP.InitDefaults(PolyData)
                                                    PolyData.MacNum = destmac
                                                    PolyData.PolyEnabled = PolyEnabled
                                                    If Not dbAccess.Polycom_AddEdit(PolyData) Then
                                                        Rollback = True
                                                    Else
                                                        UpdateReq = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    If Not Rollback Then
                                        If CopyCistEnabled Then
                                            If itemOptList.Contains(3) Then
                                                ' Same get-compare-or-add pattern as option 2; an
                                                ' equal value leaves UpdateReq untouched, so an
                                                ' unchanged destination is not flagged.
                                                If dbAccess.Cistera_GetItem(destmac, CistData) Then
                                                    If CistData.CistEnabled <> CistEnabled Then
                                                        'Update the Cistera setting if it was different from the setting being copied
                                                        If Not dbAccess.Cistera_SetEnabled(destmac, CistEnabled) Then
                                                            Rollback = True
                                                        Else
                                                            UpdateReq = True
                                                        End If
                                                    End If
                                                Else
                                                    CistData = New dbCistera()
                                                    modDefaultVIP.InitDefaults(CistData)
                                                    CistData.MacNum = destmac
                                                    CistData.CistEnabled = CistEnabled
                                                    If Not dbAccess.Cistera_AddEdit(CistData) Then
                                                        Rollback = True
                                                    Else
                                                        UpdateReq = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    If Not Rollback Then
                                        If CopySynAppsEnabled Then
                                            If itemOptList.Contains(4) Then
                                                ' Same pattern for option 4; a failed add or set
                                                ' rolls back any flasher or earlier enable changes
                                                ' already made to this destination.
                                                If dbAccess.SynAppsMain_GetItem(destmac, SynAppsMainData) Then
                                                    If SynAppsMainData.SynAppsEnabled <> SynAppsEnabled Then
                                                        'Update the SynApps setting if it was different from the setting being copied
                                                        If Not dbAccess.SynAppsMain_SetEnabled(destmac, SynAppsEnabled) Then
                                                            Rollback = True
                                                        Else
                                                            UpdateReq = True
                                                        End If
                                                    End If
                                                Else
                                                    SynAppsMainData = New dbSynAppsMain()
                                                    modDefaultVIP.InitDefaults(SynAppsMainData)
                                                    SynAppsMainData.MacNum = destmac
                                                    SynAppsMainData.SynAppsEnabled = SynAppsEnabled
                                                    If Not dbAccess.SynAppsMain_AddEdit(SynAppsMainData) Then
                                                        Rollback = True
                                                    Else
                                                        UpdateReq = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Set the update required flag on this item if any hardware options were updated
                                    If Not Rollback Then
                                        ' Set only when a write above reported a change or added a
                                        ' record, so destinations that already matched are left
                                        ' unflagged.
                                        If UpdateReq Then
                                            SetUpdate = dbAccess.Boxes_SetUpdateRequired(True, destmac)
                                            If Not SetUpdate Then
                                                Rollback = True
                                            End If
                                        End If
                                    End If

                                    If Rollback Then
                                        'Rollback the change
                                        dbAccess.Transaction_Rollback()
                                    Else
                                        ' A failed commit marks this destination as failed; the
                                        ' rollback flag drives the result below.
                                        RtnValue = dbAccess.Transaction_Commit()
                                        If Not RtnValue Then
                                            Rollback = True
                                        Else
                                            trans = ""
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Destinations with no supported options, or with nothing selected, reach the
                    ' Success branch without any write.
                    If Rollback Then
                        Error_Renamed = True
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                    Else
                        SuccessItems.Add(DestItem.ItemKey)
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                    End If
                Next DestItem
            End If

            ' Returns Success when DestItems is empty and no source read or feature query failed.
            If Error_Renamed Then
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If
        Catch ex As Exception
            ' Rolls back the transaction that was open when the exception was thrown; destinations
            ' committed earlier stay committed and remain in SuccessItems.
            dbAccess.Transaction_Rollback(trans)
            Trace.WriteLine(ex.ToString())

            Return CopyResults.Failed
        End Try
    End Function

    ''' <summary>
    ''' Copies the source device's LED control record to each destination in its own transaction,
    ''' flagging a destination update-required only when the write reports a change. Failures follow
    ''' the same rules as the other copy functions: a source-read failure fails every destination,
    ''' and a per-destination failure fails only that one.
    ''' </summary>
    Private Function CopyLedCtrl(CopyItems As HashSet(Of ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults
        Dim trans As String = ""

        Try
            Dim ledCtrl As dbLedCtrl = Nothing
            SuccessItems = New List(Of String)
            Dim Error_Renamed As Boolean = False, DoCopy As Boolean, RtnValue As Boolean

            'Are we copying Led Control
            Dim CopyLedControl As Boolean = False

            ' Only ItemsToCopy.LedCtrl is acted on; without it no source read happens and each
            ' destination is reported as Success with no write.
            Dim CopyItemList As New List(Of ItemsToCopy)(CopyItems)
            If CopyItemList.Count > 0 Then
                For Each CopyItem As ItemsToCopy In CopyItemList
                    Select Case CopyItem
                        Case ItemsToCopy.LedCtrl
                            CopyLedControl = True
                    End Select
                Next CopyItem
            End If

            'Get the led control data if copying led control
            If CopyLedControl Then
                If Not Error_Renamed Then
                    ' The one source read; its result is reused for all destinations by changing
                    ' only its MacNum.
                    If Not dbAccess.LedCtrl_GetItem(m_MacNum, ledCtrl) Then
                        Error_Renamed = True
                    End If
                End If
            End If

            ' Fixed before the loop, so a failed source read turns every destination into a
            ' failure while later per-destination errors do not block the others.
            Dim Update As Boolean = Not Error_Renamed

            'Are there destination items to copy the data to
            If Not DestItems Is Nothing AndAlso DestItems.Count > 0 Then
                For Each DestItem As CopyDestItem In DestItems
                    trans = ""
                    Dim Rollback As Boolean = False
                    Dim ItemUpdate As Boolean = False, UpdateReq As Boolean = False
                    Dim destMac As String
                    If m_StopPressed Then
                        Error_Renamed = True
                        Exit For
                    End If
                    If Not Update Then
                        Rollback = True
                    Else
                        destMac = DestItem.MacNum
                        ' No transaction is opened when LED control is not selected.
                        If CopyLedControl Then
                            'Start up a transaction and copy the data
                            If Not dbAccess.Transaction_Begin(trans) Then
                                Rollback = True
                            Else
                                If Not Rollback Then
                                    If CopyLedControl Then
                                        DoCopy = False
                                        ' The shared source record is retargeted to the
                                        ' destination MAC before each update, so the write
                                        ' replaces the destination's LED control with the source
                                        ' values.
                                        ledCtrl.MacNum = destMac
                                        ' DoCopy is cleared beforehand, so ItemUpdate is raised
                                        ' only when this call reports a change.
                                        If Not dbAccess.LedCtrl_Update(ledCtrl, DoCopy) Then
                                            Rollback = True
                                        ElseIf DoCopy Then
                                            'Set the updated flag if the led control was changed
                                            ItemUpdate = True
                                        End If
                                    End If
                                End If

                                'Set the update required flag on this item if any changes were successfully made
                                If Not Rollback Then
                                    If ItemUpdate Then
                                        ' UpdateReq holds the result of setting the flag here; a
                                        ' False result rolls back the LED control write made in
                                        ' the same transaction.
                                        UpdateReq = dbAccess.Boxes_SetUpdateRequired(True, destMac)
                                        If Not UpdateReq Then
                                            Rollback = True
                                        End If
                                    End If
                                End If

                                'Process the transaction (rollback or commit)
                                If Rollback Then
                                    dbAccess.Transaction_Rollback()
                                Else
                                    ' The destination counts as failed when the commit fails, even
                                    ' though its update call succeeded.
                                    RtnValue = dbAccess.Transaction_Commit()
                                    If Not RtnValue Then
                                        Rollback = True
                                    Else
                                        trans = ""
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Every failed destination sets Error_Renamed, which makes the function return
                    ' Failed even when others succeeded.
                    If Rollback Then
                        Error_Renamed = True
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                    Else
                        SuccessItems.Add(DestItem.ItemKey)
                        UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                    End If
                Next DestItem
            End If

            ' Success also covers the cases of no destinations and no selected LED item.
            If Error_Renamed Then
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If
        Catch ex As Exception
            ' Rolls back the open transaction on an exception and reports Failed; SuccessItems
            ' still lists destinations committed before the throw.
            dbAccess.Transaction_Rollback(trans)
            Trace.WriteLine(ex.ToString())

            Return CopyResults.Failed
        End Try
    End Function

#End Region

End Class
