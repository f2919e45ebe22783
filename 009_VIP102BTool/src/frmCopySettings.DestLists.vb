' Fills the destination list view lv1 on the copy-settings form with the targets that may receive
' settings copied from the source, either whole devices or single inputs. Each fill clears the
' list through m_ListTracker and loads boxes in the loaded scan state, device types and feature
' sets through dbAccess. It then decides for each candidate whether it is a legal destination and
' adds a row through m_ListTracker for each legal one, except the source itself. Both fills read
' form state that must be set beforehand: m_CopyType, m_DevType, m_MacNum, the source input
' position and config style, and the entries in clbFrom. A failed lookup or add sets the result to
' False but usually lets the fill go on. On every exit the fill ends the list update and passes
' the device types it collected to FillAvailDevTypes.
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport
Imports VoipDeviceInfo.VCSDevice

Partial Friend Class frmCopySettings
    Inherits Form

    'Fill Vip102 Destination List For Device
    Private Function FillDestListForDevice() As Boolean
        ' Builds one row per loaded device that can take the settings selected by m_CopyType, and
        ' skips the source device by MAC. allOk starts True and is only ever set to False, so one
        ' failure is reported without stopping the rows that can still be added; an exception
        ' instead returns False at once.
        Dim allOk As Boolean
        Dim rc As Boolean
        Dim I As Integer
        Dim testDev As Boolean
        Dim devDesc As String
        Dim boxMac As String
        Dim boxName As String
        Dim dType As Integer
        Dim IpAddr As String
        Dim devVersion As Version
        Dim oneWayFlag As Boolean
        Dim chans As Integer

        Dim boxFeatures As FeatureSet
        Dim timeRev As Boolean
        Dim copyItems As ItemsToCopy
        Dim inTmp As String
        Dim legalDest As Boolean
        Dim item As ListViewItem
        Dim fList As List(Of FeatureTypes)
        Dim gList As List(Of FeatureGroups)

        ' Holds the ItemsToCopy value of every entry in clbFrom; several copy types below qualify
        ' a destination only when a particular item is in this set.
        Dim copyItemSet As HashSet(Of ItemsToCopy)

        Dim icStuff As dbICMain = Nothing

        Dim cList As List(Of Integer)

        Dim boxCond As BoxConditions
        ' Collects the distinct device types of legal destinations for FillAvailDevTypes in the
        ' Finally block; it is still Nothing if an exception comes before it is created.
        Dim boxList As HashSet(Of Integer) = Nothing
        Dim boxData As List(Of dbBox) = Nothing
        Dim icData As Dictionary(Of String, dbICMain) = Nothing
        Dim dtData As Dictionary(Of Integer, dbDevType) = Nothing
        ' Feature sets keyed by MAC, loaded only for copy types that need features; for the others
        ' it stays Nothing and every boxFeatures below is Nothing.
        Dim setData As Dictionary(Of String, FeatureSet) = Nothing

        Try
            allOk = True

            ' BeginUpdate suspends repainting until the matching EndUpdate in Finally, which runs
            ' on every exit path.
            lv1.BeginUpdate()
            If m_ListTracker.ClearList() = False Then
                allOk = False
            End If

            ' Removing the custom comparer keeps it from being applied as each row is added during
            ' the fill.
            lv1.ListViewItemSorter = Nothing

            boxList = New HashSet(Of Integer)
            copyItemSet = New HashSet(Of VoipDeviceInfo.DeviceEnums.ItemsToCopy)

            ' Loops over Items rather than CheckedItems, so the set holds everything listed in
            ' clbFrom; each entry must be a clsItemForList whose ItemVal converts to ItemsToCopy,
            ' or the cast throws and the fill returns False.
            For I = 0 To clbFrom.Items.Count - 1
                copyItems = CType(CType(clbFrom.Items(I), clsItemForList).ItemVal, ItemsToCopy)
                copyItemSet.Add(copyItems)
            Next


            'First, get the full list of devices
            boxCond = New BoxConditions
            boxCond.UseScanState = True
            boxCond.ScanState = ScanStates.StateLoaded

            ' A failed box load adds no rows; only the column sizing and the Finally steps still
            ' run.
            If dbAccess.Boxes_GetAll(boxData, boxCond) = False Then
                allOk = False
            Else
                If boxData.Count > 0 Then
                    Dim fromDec As Boolean

                    ' Chooses the feature types that the checks below read, and fromDec marks
                    ' whether any feature set is needed at all. CopyTime takes two groups because
                    ' a destination can qualify through the IC_ checks or through the Sign_
                    ' checks.
                    gList = New List(Of FeatureGroups)()
                    Select Case m_CopyType
                        Case CopyTypes.CopyTime
                            fromDec = True
                            gList.Add(FeatureGroups.InformaCast)
                            gList.Add(FeatureGroups.SignDisplay)

                            fList = DeviceInfo.GetFeatureTypesForGroups(gList)

                        Case CopyTypes.CopySign
                            fromDec = True
                            fList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.SignDisplay)

                        Case CopyTypes.CopyInformaCast
                            fromDec = True
                            fList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.InformaCast)

                        Case CopyTypes.CopyHwOptions
                            fromDec = True
                            gList.Add(FeatureGroups.SynApps)
                            gList.Add(FeatureGroups.Polycom)

                            fList = DeviceInfo.GetFeatureTypesForGroups(gList)

                        Case CopyTypes.CopySynApps
                            fromDec = True
                            fList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.SynApps)

                        Case CopyTypes.CopyTalkback
                            fromDec = True
                            fList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.GlobalVals)

                        Case Else
                            fromDec = False
                            fList = Nothing
                    End Select

                    If fromDec = True Then
                        ' Loads the chosen feature types for all boxes with no MAC filter; after a
                        ' failure the loop still runs, with boxFeatures Nothing wherever setData
                        ' has no entry.
                        If dbAccess.Features_GetMultiSet(setData, fList, Nothing, False) = False Then
                            allOk = False
                        End If
                    End If

                    ' Type descriptions feed only the description column and boxList; if this load
                    ' fails, legal rows are still added but with an empty description and without
                    ' their types in boxList.
                    If dbAccess.DevTypes_GetAll(dtData) = False Then
                        allOk = False
                    End If

                    ' Per-box values are reset first so nothing from the previous box carries into
                    ' this box's decision.
                    For I = 0 To boxData.Count - 1
                        legalDest = False
                        devDesc = ""
                        boxFeatures = Nothing
                        timeRev = False

                        boxMac = boxData(I).MacNum
                        dType = boxData(I).DevType
                        boxName = boxData(I).BoxName
                        chans = boxData(I).Channels
                        IpAddr = boxData(I).IPAddr
                        oneWayFlag = boxData(I).OneWayFlag
                        ' This version is passed to every version-dependent test below.
                        devVersion = boxData(I).GetVersion

                        ' An unnamed box is shown by its MAC.
                        If Len(boxName) = 0 Then
                            boxName = boxMac
                        End If

                        If setData Is Nothing = False Then
                            If setData.ContainsKey(boxMac) = True Then
                                boxFeatures = setData(boxMac)
                            End If
                        End If

                        ' Each case decides legalDest for one copy type; a copy type with no case
                        ' here leaves every box illegal.
                        Select Case m_CopyType
                            ' Network settings can go to any loaded device, whatever its type.
                            Case CopyTypes.CopyNetwork
                                legalDest = True

                            ' A box qualifies by having the source's device type, by both types
                            ' using schedule info, or by both sharing the same LogLevelStyle; the
                            ' first true test wins.
                            Case CopyTypes.CopyProperties
                                If dType = m_DevType Then
                                    legalDest = True
                                ElseIf DEVINFO(dType).UseSchedInfo And DEVINFO(m_DevType).UseSchedInfo Then
                                    legalDest = True
                                ElseIf DEVINFO(dType).LogLevelStyle = DEVINFO(m_DevType).LogLevelStyle Then
                                    legalDest = True
                                Else
                                    legalDest = False
                                End If

                            Case CopyTypes.CopyTalkback
                                ' A talkback destination needs talkback values for its features
                                ' and version. It is withdrawn again when it is in one-way mode,
                                ' its type's OneWayMode is Dual and SupportsOneWayGlobal holds for
                                ' its version.
                                If DEVINFO(dType).UseTalkbackVals(boxFeatures, devVersion) = True Then
                                    legalDest = True
                                    If oneWayFlag = True AndAlso DEVINFO(dType).OneWayMode = OneWayModes.Dual Then
                                        If DEVINFO.SupportsOneWayGlobal(dType, devVersion) = True Then
                                            legalDest = False
                                        End If
                                    End If
                                End If

                            Case CopyTypes.CopyHwOptions
                                ' GetHardwareOptions lists the options this box has; Nothing
                                ' leaves the box illegal.
                                cList = DEVINFO.GetHardwareOptions(boxMac, CType(dType, DeviceTypes), boxFeatures, devVersion, chans)
                                If cList Is Nothing = False Then
                                    ' The box qualifies as soon as one of its options has its
                                    ' matching HwOption item in copyItemSet, and Exit For leaves
                                    ' the loop. For example, a box listing two options qualifies
                                    ' when only the second option's item is listed, after the
                                    ' first case finds nothing.
                                    For Each hwOption As HW_Options In cList
                                        Select Case hwOption
                                            Case HW_Options.Flasher
                                                If copyItemSet.Contains(ItemsToCopy.HwOptionFlasher) = True Then
                                                    legalDest = True
                                                    Exit For
                                                End If

                                            Case HW_Options.Polycom
                                                If copyItemSet.Contains(ItemsToCopy.HwOptionPolycom) = True Then
                                                    legalDest = True
                                                    Exit For
                                                End If

                                            Case HW_Options.Cistera
                                                If copyItemSet.Contains(ItemsToCopy.HwOptionCistera) = True Then
                                                    legalDest = True
                                                    Exit For
                                                End If

                                            Case HW_Options.SynApps
                                                If copyItemSet.Contains(ItemsToCopy.HwOptionSynApps) = True Then
                                                    legalDest = True
                                                    Exit For
                                                End If

                                        End Select
                                    Next
                                End If

                            Case CopyTypes.CopyLedCtrl
                                ' LED control is judged by device type and version only, with no
                                ' feature set.
                                If DEVINFO(dType).LedCtrl.HasFeature(devVersion) = True Then
                                    legalDest = True
                                End If

                            Case CopyTypes.CopyVideo
                                If DEVINFO(dType).HasVideo = True Then
                                    legalDest = True
                                End If

                            Case CopyTypes.CopyStrobe
                                ' Only devices with basic strobe properties qualify; a device
                                ' whose version supports StrobeAdvanced is excluded even though it
                                ' also has strobe properties.
                                If DEVINFO(dType).HasStrobeProps = True AndAlso DEVINFO(dType).StrobeAdvanced.HasFeature(devVersion) = False Then
                                    legalDest = True
                                End If

                            Case CopyTypes.CopyTime
                                ' Time settings need support at this version and the same
                                ' TimeLevel as the source type. Within that, the box is tried
                                ' through the IC_Main test, then the Sign_ tests, then the 24-hour
                                ' test, each only while legalDest is still False.
                                If DEVINFO(dType).HasTimeSettings(devVersion) = True AndAlso
                                        DEVINFO(dType).TimeLevel = DEVINFO(m_DevType).TimeLevel Then

                                    ' A box without IC_Main qualifies directly.
                                    If DEVINFO(dType).IC_Main.HasFeature(boxFeatures, devVersion) = False Then
                                        legalDest = True
                                    Else
                                        Dim hasNtp As Boolean
                                        Dim useServer As Boolean

                                        ' useServer starts as the opposite of IC_NtpOnly and
                                        ' hasNtp starts False, so a box with no stored IC record
                                        ' counts as not using NTP and qualifies.
                                        icStuff = Nothing
                                        hasNtp = False
                                        If DEVINFO(dType).IC_NtpOnly.HasFeature(boxFeatures, devVersion) = True Then
                                            useServer = False
                                        Else
                                            useServer = True
                                        End If

                                        ' icData is loaded on the first box that needs it and then
                                        ' reused; if the load leaves it Nothing, it is tried again
                                        ' on the next such box.
                                        If icData Is Nothing = True Then
                                            If dbAccess.ICMain_GetAll(icData) = False Then
                                                allOk = False
                                            End If
                                        End If

                                        If icData Is Nothing = False Then
                                            If icData.TryGetValue(boxMac, icStuff) Then
                                                If icStuff Is Nothing = False Then
                                                    hasNtp = icStuff.ICEnabled
                                                    ' UseServerTime replaces the default only when the
                                                    ' box lacks IC_NtpOnly but has IC_TimeCtrl;
                                                    ' otherwise useServer keeps the value set above.
                                                    If DEVINFO(dType).IC_NtpOnly.HasFeature(boxFeatures, devVersion) = False AndAlso
                                                       DEVINFO(dType).IC_TimeCtrl.HasFeature(boxFeatures, devVersion) = True Then

                                                        useServer = icStuff.UseServerTime
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The box qualifies unless IC is enabled and it also takes
                                        ' server time. Example: ICEnabled True, no IC_NtpOnly,
                                        ' IC_TimeCtrl present and UseServerTime True give hasNtp
                                        ' True and useServer True, so legalDest stays False and
                                        ' the sign checks decide. With IC_NtpOnly present,
                                        ' useServer is False and the box qualifies.
                                        If hasNtp = False Or useServer = False Then
                                            legalDest = True
                                        End If
                                    End If

                                    'If not yet a legal destination, check for a Sign.
                                    If legalDest = False AndAlso DEVINFO(dType).Sign_Main.HasFeature(boxFeatures, devVersion) = True Then

                                        ' timeRev records Sign_ClockFormat support and is read
                                        ' again by the 24-hour check; for boxes without Sign_Main
                                        ' it keeps the False set at the top of the loop.
                                        timeRev = DEVINFO(dType).Sign_ClockFormat.HasFeature(boxFeatures, devVersion)

                                        ' Clock format qualifies a sign only when it supports the
                                        ' format and SignClockFormat is listed in clbFrom.
                                        If legalDest = False AndAlso copyItemSet.Contains(ItemsToCopy.SignClockFormat) Then
                                            If timeRev = True Then
                                                legalDest = True
                                            End If
                                        End If

                                        ' Clock color is a separate route: a sign with
                                        ' Sign_ClockColor qualifies when SignClockColor is listed,
                                        ' even if clock format did not apply.
                                        If legalDest = False AndAlso copyItemSet.Contains(ItemsToCopy.SignClockColor) Then
                                            If DEVINFO(dType).Sign_ClockColor.HasFeature(boxFeatures, devVersion) = True Then
                                                legalDest = True
                                            End If
                                        End If
                                    End If

                                    ' The 24-hour format is considered only when the sign lacks
                                    ' the clock-format feature (timeRev False). A sign with that
                                    ' feature is judged only by SignClockFormat, so copying just
                                    ' PropFmt24Hour never qualifies it.
                                    If legalDest = False And timeRev = False Then
                                        ' Fmt24Hour is checked by version only, without the box's
                                        ' feature set.
                                        If copyItemSet.Contains(ItemsToCopy.PropFmt24Hour) Then
                                            If DEVINFO(dType).Fmt24Hour.HasFeature(devVersion) = True Then
                                                legalDest = True
                                            End If
                                        End If
                                    End If

                                End If

                            Case CopyTypes.CopyCistera
                                ' HasCistera depends on version and channel count, and the box
                                ' must also be enabled in the database, which is queried once per
                                ' such box.
                                If DEVINFO(dType).HasCistera(devVersion, chans) = True Then
                                    If dbAccess.Cistera_IsEnabled(boxMac) = True Then
                                        legalDest = True
                                    End If
                                End If

                            Case CopyTypes.CopyInformaCast
                                ' Any box with IC_Main for its features and version qualifies.
                                If DEVINFO(dType).IC_Main.HasFeature(boxFeatures, devVersion) = True Then
                                    legalDest = True
                                End If

                            Case CopyTypes.CopySynApps
                                ' SynApps_Main support is not enough on its own; the box must also
                                ' be enabled in the database.
                                If DEVINFO(dType).SynApps_Main.HasFeature(boxFeatures, devVersion) = True Then
                                    If dbAccess.SynAppsMain_IsEnabled(boxMac) = True Then
                                        legalDest = True
                                    End If
                                End If

                            Case CopyTypes.CopySign
                                ' Any of the three brightness features qualifies a sign at once.
                                ' Only a sign with none of them is judged on countdown, text color
                                ' and language, and each of those counts only when its item is
                                ' listed in clbFrom and the sign supports it.
                                If DEVINFO(dType).Sign_Main.HasFeature(boxFeatures, devVersion) = True Then
                                    'We can copy brightness
                                    If DEVINFO(dType).Sign_TimedBrightness.HasFeature(boxFeatures, devVersion) = True Then
                                        legalDest = True
                                    ElseIf DEVINFO(dType).Sign_LightSensor.HasFeature(boxFeatures, devVersion) = True Then
                                        legalDest = True
                                    ElseIf DEVINFO(dType).Sign_FixedBrightness.HasFeature(boxFeatures, devVersion) = True Then
                                        legalDest = True
                                    Else
                                        If legalDest = False And copyItemSet.Contains(ItemsToCopy.SignCountdown) Then
                                            If DEVINFO(dType).SignCD_Main.HasFeature(boxFeatures, devVersion) Then
                                                legalDest = True
                                            End If
                                        End If

                                        If legalDest = False And copyItemSet.Contains(ItemsToCopy.SignTextColor) Then
                                            If DEVINFO(dType).HasSignTextColor(boxFeatures, devVersion) = True Then
                                                legalDest = True
                                            End If
                                        End If

                                        If legalDest = False And copyItemSet.Contains(ItemsToCopy.SignLanguage) Then
                                            If DEVINFO(dType).Sign_Language.HasFeature(boxFeatures, devVersion) = True Then
                                                legalDest = True
                                            End If
                                        End If

                                    End If
                                End If
                        End Select


                        ' The description lookup and the boxList entry come before the
                        ' source-device test, so the source's own type reaches FillAvailDevTypes
                        ' when it is legal, even though it gets no row.
                        If legalDest = True Then
                            If dtData Is Nothing = False Then
                                If dtData.ContainsKey(dType) Then
                                    devDesc = dtData(dType).Description
                                    ' BuildDevTypeDesc combines the stored description with the
                                    ' device type and the one-way flag.
                                    devDesc = DEVINFO.BuildDevTypeDesc(devDesc, dType, oneWayFlag)

                                    If boxList.Contains(dType) = False Then
                                        boxList.Add(dType)
                                    End If
                                End If
                            End If

                            ' MACs are compared as strings, so the source is skipped only when its
                            ' MAC equals m_MacNum exactly.
                            testDev = Not (boxMac = m_MacNum)

                            If testDev = True Then
                                'Not the device on which the copy originated.
                                inTmp = BuildIPSeq(IpAddr)

                                ' An address that IsDefinedAddress rejects is shown as blank.
                                If IsDefinedAddress(IpAddr) = False Then
                                    IpAddr = ""
                                End If

                                ' Row layout: box name, MAC, IP, device description, an empty
                                ' result column, device type, version, channel count and the box's
                                ' stored TimeRev. The row's Name is the MAC. The last column is
                                ' boxData(I).TimeRev, not the local timeRev worked out for signs.
                                item = New ListViewItem(boxName)
                                item.UseItemStyleForSubItems = False
                                item.Name = boxMac

                                item.SubItems.Add(boxMac)
                                item.SubItems.Add(IpAddr)
                                ' IPCol picks the subitem that receives the sequence string, and
                                ' it can only reach subitems added so far.
                                item.SubItems(IPCol).Tag = inTmp

                                item.SubItems.Add(devDesc)
                                item.SubItems.Add("")
                                item.SubItems.Add(dType)
                                item.SubItems.Add(devVersion.ToString)
                                item.SubItems.Add(chans)
                                item.SubItems.Add(boxData(I).TimeRev)

                                ' If m_ListTracker refuses the row, the fill is marked failed but
                                ' the loop goes on to the next box.
                                rc = m_ListTracker.AddItem(item)
                                If rc = False Then
                                    allOk = False
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' A width of -2 makes the ListView size the result column automatically once all rows
            ' are in.
            lv1.Columns(ResultCol).Width = -2

            Return allOk

        Catch ex As Exception
            ' Any exception is written to the trace output and reported as False; rows added
            ' before it stay in the list.
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' EndUpdate balances BeginUpdate, and FillAvailDevTypes gets whatever types were
            ' collected, even after a failure; this fill passes False where the input fill passes
            ' True.
            lv1.EndUpdate()
            FillAvailDevTypes(boxList, False)
        End Try
    End Function

    'Fill Vip102 Destination List For Input1
    Private Function FillDestListForInputSingle() As Boolean
        ' Builds one row per input that can take settings copied from the source input named by
        ' m_MacNum, m_BaseIndex and m_ItemNum. Inputs are read first, then features and boxes, and
        ' each input is judged by its box's input config style against m_FromConfigStyle; the
        ' source input itself gets no row.
        Dim allOk As Boolean
        Dim rc As Boolean

        Dim index As Integer
        Dim I As Integer

        Dim itemDesc As String
        Dim itemKey As String

        Dim boxMac As String
        Dim baseIP As Integer
        Dim itemNum As Integer
        Dim itemFunc As Integer
        Dim boxName As String
        Dim channels As Integer
        Dim devVersion As Version
        Dim oneWayFlag As Boolean

        Dim dType As Integer
        Dim cardNum As Integer
        Dim cardPort As Integer
        Dim cardType As Integer
        Dim boxFeatures As FeatureSet
        Dim canDetach As Boolean
        Dim boxInputConfig As Integer
        Dim inputStyle As InputStyles
        Dim confStyle As InputConfigStyles
        Dim legalInput As Boolean

        Dim portList As String
        Dim devTypeDesc As String

        Dim inputType As InputTypes
        Dim item As ListViewItem

        Dim serialInfo As List(Of Integer)
        Dim inputInfo As List(Of Integer)

        Dim fList As List(Of FeatureTypes)

        Dim boxInfo As dbBox = Nothing
        Dim boxProp As dbProperties = Nothing
        Dim inpList As List(Of dbInput) = Nothing
        Dim boxList As HashSet(Of Integer) = Nothing
        Dim setData As Dictionary(Of String, FeatureSet) = Nothing
        Dim boxData As Dictionary(Of String, dbBox) = Nothing
        Dim dtData As Dictionary(Of Integer, dbDevType) = Nothing
        ' Per-fill caches keyed by MAC, so each box is read once. icData holds resolved
        ' single-config values, inpData the per-base config lists and confData the serial card
        ' types; this icData is a different kind from the one in FillDestListForDevice.
        Dim icData As Dictionary(Of String, Integer) = Nothing
        Dim inpData As Dictionary(Of String, List(Of Integer)) = Nothing
        Dim confData As Dictionary(Of String, List(Of Integer)) = Nothing

        Try
            allOk = True

            lv1.BeginUpdate()
            If m_ListTracker.ClearList() = False Then
                allOk = False
            End If

            lv1.ListViewItemSorter = Nothing

            boxList = New HashSet(Of Integer)

            If m_FromHasSerial = True Then
                'From box has serial cards... limit input copy to the same box
                If dbAccess.Inputs_GetAll(m_MacNum, inpList) = False Then
                    allOk = False
                End If
            Else
                'From box does not have serial cards... get all boxes' inputs.
                If dbAccess.Inputs_GetAll("", inpList) = False Then
                    allOk = False
                End If
            End If

            ' allOk is tested first, so a failed input load never reaches inpList.Count.
            If allOk = True AndAlso inpList.Count > 0 Then

                Dim macSet As HashSet(Of String)

                ' Only the global-value feature types are loaded, and only for boxes that have
                ' inputs.
                fList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.GlobalVals)

                macSet = New HashSet(Of String)
                ' The set drops duplicates, since every input of a box repeats its MAC.
                For I = 0 To inpList.Count - 1
                    boxMac = inpList(I).MacNum
                    macSet.Add(boxMac)
                Next

                'Pull in box features... if any exist for any of the boxes, and if there are any feature 
                'types to pull.
                If fList.Count > 0 And macSet.Count > 0 Then
                    If dbAccess.Features_GetMultiSet(setData, fList, macSet, False) = False Then
                        allOk = False
                    End If
                End If
            End If

            ' This block is skipped when the feature load failed, so that failure gives an empty
            ' list rather than rows judged without features.
            If allOk = True AndAlso inpList.Count > 0 Then
                Dim bCond As BoxConditions
                bCond = New BoxConditions
                bCond.UseScanState = True
                bCond.ScanState = ScanStates.StateLoaded

                ' Here boxes come keyed by MAC, so each input finds its box by lookup.
                If dbAccess.Boxes_GetAll(boxData, bCond) = False Then
                    allOk = False
                Else
                    If boxData.Count > 0 Then
                        icData = New Dictionary(Of String, Integer)
                        inpData = New Dictionary(Of String, List(Of Integer))
                        confData = New Dictionary(Of String, List(Of Integer))

                        If dbAccess.DevTypes_GetAll(dtData) = False Then
                            allOk = False
                        End If

                        ' cardType 1 and boxInputConfig &HFF are the values a row carries when
                        ' nothing below replaces them.
                        For I = 0 To inpList.Count - 1
                            legalInput = False
                            itemDesc = ""
                            devTypeDesc = ""
                            boxFeatures = Nothing

                            boxMac = inpList(I).MacNum
                            baseIP = inpList(I).BaseIndex
                            itemNum = inpList(I).InputNum
                            itemFunc = inpList(I).InputFunction

                            cardType = 1
                            boxInputConfig = &HFF
                            inputStyle = CType(0, InputStyles)

                            ' The source input's type goes into boxList directly, because its box
                            ' is never looked up on this path.
                            If boxMac = m_MacNum And
                                    baseIP = m_BaseIndex And
                                    itemNum = m_ItemNum Then

                                'This is the input that we are matching
                                If boxList.Contains(m_DevType) = False Then
                                    boxList.Add(m_DevType)
                                End If

                            ElseIf boxData.ContainsKey(boxMac) = False Then
                                'Shouldn't happen.
                                allOk = False

                            Else
                                ' boxInfo keeps this box after the branch, and the row code below
                                ' reads its Channels.
                                boxInfo = boxData(boxMac)
                                dType = boxInfo.DevType
                                boxName = boxInfo.BoxName
                                oneWayFlag = boxInfo.OneWayFlag
                                devVersion = boxInfo.GetVersion
                                ' channels is the box's InputChannels count, used to size the
                                ' multi-config list; the row later shows the separate Channels
                                ' value.
                                boxInputConfig = boxInfo.InputConfig
                                channels = boxInfo.InputChannels

                                If Len(boxName) = 0 Then
                                    boxName = boxMac
                                End If

                                ' Detaching depends on device type and version only.
                                canDetach = (DEVINFO(dType).CanDetachInputs.HasFeature(devVersion) = True)

                                If setData Is Nothing = False Then
                                    If setData.ContainsKey(boxMac) = True Then
                                        boxFeatures = setData(boxMac)
                                    End If
                                End If

                                inputStyle = DEVINFO(dType).InputStyle
                                ' The config style can vary with the box's features and version,
                                ' not only with its device type.
                                confStyle = DEVINFO(dType).GetInputConfigStyle(boxFeatures, devVersion)

                                ' AllowInputCopy filters device type pairs first; an input that
                                ' fails it is never legal.
                                If AllowInputCopy(dType, m_DevType) = True Then
                                    ' The destination's config style must be in the same family as
                                    ' the source's. Both must be SingleConfig/MultiConfig, or both must be
                                    ' FixedInputs. A mixed pair never makes a legal input.
                                    If (confStyle = InputConfigStyles.SingleConfig Or
                                        confStyle = InputConfigStyles.MultiConfig) Then

                                        If m_FromConfigStyle = InputConfigStyles.SingleConfig Or
                                           m_FromConfigStyle = InputConfigStyles.MultiConfig Then

                                            inputType = CType(0, InputTypes)

                                            ' A single-config box with config &HFE is resolved
                                            ' from its properties record once per box. The first
                                            ' such input queries Properties_GetItem and stores the
                                            ' result in icData, and later inputs on that box read
                                            ' the cache. A failed query stores &HFF, so those
                                            ' inputs get no type and are not legal, without
                                            ' another query.
                                            If confStyle = InputConfigStyles.SingleConfig Then
                                                If boxInputConfig = &HFE Then 'Unknown config
                                                    If icData.ContainsKey(boxMac) = True Then
                                                        boxInputConfig = icData(boxMac)

                                                    Else
                                                        If dbAccess.Properties_GetItem(boxProp, boxMac) = True Then
                                                            boxInputConfig = boxProp.InputConfig
                                                        Else
                                                            allOk = False
                                                            boxInputConfig = &HFF
                                                        End If

                                                        icData.Add(boxMac, boxInputConfig)
                                                    End If
                                                End If

                                            ElseIf confStyle = InputConfigStyles.MultiConfig Then
                                                ' A multi-config box ignores its stored InputConfig,
                                                ' because each base index has its own config read
                                                ' from a per-box list.
                                                boxInputConfig = &HFF

                                                If inpData.ContainsKey(boxMac) = True Then
                                                    inputInfo = inpData(boxMac)
                                                Else
                                                    inputInfo = New List(Of Integer)()

                                                    'Need to make sure that at least one input is created --
                                                    'otherwise, the GetConfigList() call will fail.
                                                    channels = Math.Max(channels, 1)

                                                    ' A failed list is not cached, so the next input on
                                                    ' that box queries again.
                                                    If dbAccess.InputChannels_GetConfigList(boxMac, channels, inputInfo) = True Then
                                                        inpData.Add(boxMac, inputInfo)
                                                    Else
                                                        allOk = False
                                                        inputInfo = Nothing
                                                    End If
                                                End If

                                                If inputInfo Is Nothing = False AndAlso inputInfo.Count > 0 Then
                                                    ' baseIP picks the entry. Example: a list of 2
                                                    ' configs gives base indexes 0 and 1 a config, while
                                                    ' base 2 keeps &HFF and the input gets no type.
                                                    If baseIP >= 0 And baseIP < inputInfo.Count Then
                                                        boxInputConfig = inputInfo(baseIP)
                                                    End If
                                                End If
                                            End If

                                            ' &HFF and &HFE both mean no usable config, so
                                            ' inputType keeps its reset value and the input is not
                                            ' legal.
                                            If boxInputConfig <> &HFF And
                                               boxInputConfig <> &HFE Then

                                                ' index is the number of inputs the config provides,
                                                ' and itemNum must be below it. Example: with a
                                                ' count of 4, input numbers 0 to 3 get a type and 4
                                                ' does not.
                                                index = DeviceInfo.GetTBInputCount(CType(boxInputConfig, InputConfigs))

                                                If itemNum < index Then
                                                    inputType = DeviceInfo.GetInputType(CType(dType, DeviceTypes), confStyle, CType(boxInputConfig, InputConfigs), itemNum)
                                                End If
                                            End If

                                            ' Only Emergency and Normal inputs become legal
                                            ' destinations.
                                            If inputType = InputTypes.Emergency Or inputType = InputTypes.Normal Then
                                                legalInput = True
                                            End If
                                        End If

                                    ElseIf confStyle = InputConfigStyles.FixedInputs And
                                           m_FromConfigStyle = InputConfigStyles.FixedInputs Then

                                        ' For FixedInputs, a device without serial cards always
                                        ' qualifies. A device with serial cards but no CardInfo
                                        ' never qualifies. Other inputs with serial cards qualify
                                        ' only on the source box itself, when detaching is
                                        ' supported, and only for inputs that are neither AutoLink
                                        ' nor IsAutoLinked.
                                        If DEVINFO(dType).HasSerialCards = False Then
                                            legalInput = True

                                        ElseIf DEVINFO(dType).CardInfo Is Nothing = True Then

                                        ElseIf boxMac = m_MacNum And canDetach = True Then

                                            'Source item has a serial box, and supports serial card detaching.

                                            If inpList(I).AutoLink = False And inpList(I).IsAutoLinked = False Then
                                                'This is a detach item. Look at the cards in the serial module.
                                                If confData.ContainsKey(boxMac) = True Then
                                                    ' Serial card types are read once per box into
                                                    ' confData; a failed read is not cached.
                                                    serialInfo = confData(boxMac)
                                                Else
                                                    serialInfo = New List(Of Integer)()
                                                    If dbAccess.SerialCards_GetConfig(boxMac, dType, serialInfo) = True Then
                                                        confData.Add(boxMac, serialInfo)
                                                    Else
                                                        allOk = False
                                                        serialInfo = Nothing
                                                    End If
                                                End If

                                                If serialInfo Is Nothing = False Then
                                                    ' itemNum is split into a card number and a port.
                                                    ' cardNum indexes the box's card list and must be in
                                                    ' range, and cardPort must not be negative, or the
                                                    ' input stays illegal.
                                                    cardNum = VCSCardInfo.GetCardNum(itemNum)
                                                    cardPort = VCSCardInfo.GetCardPort(itemNum)

                                                    If cardPort >= 0 And
                                                        cardNum >= 0 And
                                                        cardNum < serialInfo.Count Then

                                                        ' cardType replaces the default 1 and is written to
                                                        ' the row.
                                                        cardType = serialInfo(cardNum)

                                                        ' The card type is looked up in the device type's
                                                        ' CardInfo; an unknown type gives Nothing and no
                                                        ' legal input.
                                                        Dim testCard As CardItem = DEVINFO(dType).CardInfo.GetItem(CType(cardType, VCSDeviceInfo.CardTypes))

                                                        If testCard Is Nothing = False Then
                                                            'Test to see if the input exists in the destination
                                                            If testCard.HasInput(cardPort) = True Then
                                                                legalInput = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If legalInput = True Then
                                    ' The function text comes from the box's input style and the
                                    ' input's stored function code.
                                    itemDesc = DeviceInfo.GetInputFunctionDesc(inputStyle, itemFunc)

                                    If dtData Is Nothing = False Then
                                        If dtData.ContainsKey(dType) = True Then
                                            devTypeDesc = dtData(dType).Description
                                            devTypeDesc = DEVINFO.BuildDevTypeDesc(devTypeDesc, dType, oneWayFlag)

                                            If boxList.Contains(dType) = False Then
                                                boxList.Add(dType)
                                            End If
                                        End If
                                    End If

                                    ' An empty key marks a failure, and the input gets no row.
                                    itemKey = BuildBaseItemKey(boxMac, baseIP, itemNum)
                                    If Len(itemKey) = 0 Then
                                        allOk = False

                                    Else
                                        'Not the base input. Add to the list.
                                        item = New ListViewItem(boxName)
                                        item.UseItemStyleForSubItems = False
                                        ' Row layout: box name, port string with itemNum in
                                        ' ItemCol's Tag, device type text, function text, an empty
                                        ' result column, MAC, device type, version, box channel
                                        ' count, base index, input config and card type. The row's
                                        ' Name is the item key.
                                        item.Name = itemKey

                                        ' Only MultiConfig devices include baseIP in the port string.
                                        ' Other styles pass -1.
                                        If confStyle = InputConfigStyles.MultiConfig Then
                                            portList = DEVINFO.GetPortIndexString(dType, itemNum, baseIP)
                                        Else
                                            portList = DEVINFO.GetPortIndexString(dType, itemNum, -1)
                                        End If

                                        item.SubItems.Add(portList)
                                        item.SubItems(ItemCol).Tag = itemNum

                                        item.SubItems.Add(devTypeDesc)
                                        item.SubItems.Add(itemDesc)
                                        item.SubItems.Add("")
                                        item.SubItems.Add(boxMac)
                                        item.SubItems.Add(dType)
                                        item.SubItems.Add(devVersion.ToString)
                                        item.SubItems.Add(boxInfo.Channels)
                                        item.SubItems.Add(baseIP)
                                        ' For FixedInputs inputs this is the box's stored
                                        ' InputConfig. For the other styles it is the value
                                        ' resolved above.
                                        item.SubItems.Add(boxInputConfig)
                                        item.SubItems.Add(cardType)


                                        ' If the row is refused, the fill is marked failed and the
                                        ' loop goes on.
                                        rc = m_ListTracker.AddItem(item)
                                        If rc = False Then
                                            allOk = False
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' Sizes the result column automatically, as in the device fill.
            lv1.Columns(ResultCol).Width = -2

            Return allOk

        Catch ex As Exception
            ' Exceptions are traced and return False.
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Always ends the update and passes the collected types with True, unlike the device
            ' fill.
            lv1.EndUpdate()
            FillAvailDevTypes(boxList, True)
        End Try
    End Function

End Class
