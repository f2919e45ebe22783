Option Explicit On

Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

#Region "Source device and destination list"

    ''' <summary>
    ''' Reads the source device named by MacNum: its type, version, feature set, counts and the
    ''' flags the source list and the copy functions test. Returns False when the device or its
    ''' features cannot be read; the form then shows no source items.
    ''' </summary>
    Private Function InitFromDevice() As Boolean
        Dim boxRec As dbBox = Nothing
        Try
            ' The noun is set before any device read, so the closing messages in CopyComplete have
            ' a plural to use even when this function returns False.
            Select Case m_CopyType
                Case CopyTypes.CopyChannel, CopyTypes.CopyGroupMems, CopyTypes.CopyPolycom
                    m_ItemDesc = "channels"
                Case CopyTypes.CopyInputSingle
                    m_ItemDesc = "inputs"
                Case CopyTypes.CopyInputConfig
                    m_ItemDesc = "input channels"
                Case CopyTypes.CopySIPMain
                    m_ItemDesc = "SIP identities"
                Case CopyTypes.CopySIPExt
                    m_ItemDesc = "SIP extensions"
                Case CopyTypes.CopyFlasher
                    m_ItemDesc = "flashers"
                Case CopyTypes.CopySerial
                    m_ItemDesc = "serial ports"
                Case CopyTypes.CopyTLI
                    m_ItemDesc = "threat levels"
                Case Else
                    m_ItemDesc = "devices"
            End Select

            ' An empty or blank MAC means no source device; the function returns before touching
            ' the database.
            If String.IsNullOrWhiteSpace(m_MacNum) Then Return False
            ' The box record is read first and the feature set second; if either read fails,
            ' nothing below runs and the m_From flags keep their earlier values.
            If Not dbAccess.Boxes_GetItem(boxRec, m_MacNum) Then Return False
            If Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, Nothing, False) Then Return False

            ' These values come from the box record and feed the list fills and the copy
            ' functions, which compare each destination against the source.
            m_DevType = boxRec.DevType
            m_VersObj = boxRec.GetVersion
            m_NumChannels = boxRec.Channels
            m_NumRelays = boxRec.Relays
            m_OneWayFlag = boxRec.OneWayFlag

            ' Every flag here is taken from the DEVINFO entry for the source's device type. Scope
            ' and VPH also depend on the source's version, VPH on its feature set too, and the
            ' config style on both. FillDestListForInputConfig compares each destination's style
            ' with m_FromConfigStyle.
            m_FromHasSerial = DEVINFO(m_DevType).HasSerialCards
            m_FromUseHuntGroups = DEVINFO(m_DevType).UseHuntGroups
            m_FromHasScope = DEVINFO(m_DevType).ScopeDefs.HasFeature(m_VersObj)
            m_FromHasVPH = DEVINFO(m_DevType).AllowVPH(m_FeatSet, m_VersObj)
            m_FromConfigStyle = DEVINFO(m_DevType).GetInputConfigStyle(m_FeatSet, m_VersObj)

            ' The input configuration of the source's input channel (m_BaseIndex). A single-config
            ' box keeps it in the box record, or in its properties while the box holds &HFE
            ' (unknown). A multi-config box keeps one per input channel.
            m_InputConfig = boxRec.InputConfig
            ' Styles other than single or multiple config leave m_InputConfig at the box record's
            ' value.
            If m_FromConfigStyle = InputConfigStyles.SingleConfig Then
                If m_InputConfig = &HFE Then
                    Dim propRec As dbProperties = Nothing
                    If dbAccess.Properties_GetItem(propRec, m_MacNum) Then m_InputConfig = propRec.InputConfig
                End If
            ElseIf m_FromConfigStyle = InputConfigStyles.MultiConfig Then
                Dim configList As List(Of Integer) = Nothing
                ' &HFF is kept when the per-channel list cannot be read or when m_BaseIndex falls
                ' outside it.
                m_InputConfig = &HFF
                ' Math.Max requests at least one input channel even when the box record says 0.
                ' AndAlso stops the bounds test from touching configList when the read fails. For
                ' example, with 4 channels and m_BaseIndex 4, the index is out of range and &HFF
                ' stays.
                If dbAccess.InputChannels_GetConfigList(m_MacNum, Math.Max(boxRec.InputChannels, 1), configList) AndAlso _
                 m_BaseIndex >= 0 AndAlso m_BaseIndex < configList.Count Then
                    m_InputConfig = configList(m_BaseIndex)
                End If
            End If

            Return True

        Catch ex As Exception
            ' Any exception is only traced. The caller receives False, the same as for a failed
            ' read.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds one list column, scaled like the rest of the form, and returns its index. Columns
    ''' that only carry data for the copy get width 0.
    ''' </summary>
    Private Function AddListColumn(ByVal ColText As String, ByVal ColWidth As Integer) As Integer
        ' Zero-width columns are left at 0 so that they stay hidden at any scale; only visible
        ' widths are scaled.
        If ColWidth > 0 Then ColWidth = m_Scaler.ScaleWidthByCurrent(ColWidth)
        ' Columns.Add returns the new header, and its Index is the column's position. Right after
        ' Columns.Clear the first call returns 0, the next 1, and so on.
        Return lv1.Columns.Add(ColText, ColWidth, HorizontalAlignment.Left).Index
    End Function

    ''' <summary>
    ''' Builds the destination list's columns for the copy type, in the order the fill function
    ''' adds its sub-items, then fills the list. Returns the fill function's result.
    ''' </summary>
    Private Function SetDestList() As Boolean
        Try
            lv1.BeginUpdate()
            lv1.Columns.Clear()

            ' All indexes are reset to -1 first, so that any column the chosen layout does not add
            ' keeps -1. GetDestItems and UpdateItemResult test for >= 0 and skip those columns.
            NameCol = -1 : MacCol = -1 : IPCol = -1 : BaseIndexCol = -1 : ItemCol = -1
            TypeDescCol = -1 : CodeCol = -1 : ItemDescCol = -1 : ResultCol = -1 : TypeValCol = -1
            VersCol = -1 : NumChannelsCol = -1 : InputConfigCol = -1 : InputDataCol = -1
            CardTypeCol = -1 : TimeRevCol = -1

            ' The name column is the item's own Text, at index 0. Each fill function must add its
            ' sub-items in exactly the order the columns are added below; for example, the items
            ' layout expects Item, Type, Description, Result, MAC, type value, version and channel
            ' count at indexes 1 to 8.
            NameCol = AddListColumn("Device Name", 150)
            Select Case m_CopyType
                Case CopyTypes.CopyChannel, CopyTypes.CopyGroupMems, CopyTypes.CopyPolycom
                    ItemCol = AddListColumn("Channel", 60)
                    TypeDescCol = AddListColumn("Device Type", 160)
                    CodeCol = AddListColumn("Dial Code", 70)
                    ItemDescCol = AddListColumn("Description", 130)
                    ResultCol = AddListColumn("Result", 100)
                    ' The hidden columns that follow carry the values GetDestItems turns into a
                    ' CopyDestItem. The MAC, type value and version columns are added in every
                    ' layout because GetDestItems reads them without an index check.
                    MacCol = AddListColumn("MAC Address", 0)
                    TypeValCol = AddListColumn("", 0)
                    VersCol = AddListColumn("", 0)
                    NumChannelsCol = AddListColumn("", 0)
                    CardTypeCol = AddListColumn("", 0)

                Case CopyTypes.CopyInputSingle
                    ItemCol = AddListColumn("Input", 60)
                    TypeDescCol = AddListColumn("Device Type", 160)
                    InputDataCol = AddListColumn("Function", 140)
                    ResultCol = AddListColumn("Result", 100)
                    MacCol = AddListColumn("MAC Address", 0)
                    TypeValCol = AddListColumn("", 0)
                    VersCol = AddListColumn("", 0)
                    NumChannelsCol = AddListColumn("", 0)
                    BaseIndexCol = AddListColumn("", 0)
                    InputConfigCol = AddListColumn("", 0)
                    CardTypeCol = AddListColumn("", 0)

                Case CopyTypes.CopyInputConfig
                    ItemCol = AddListColumn("Input Channel", 80)
                    TypeDescCol = AddListColumn("Device Type", 160)
                    InputDataCol = AddListColumn("Configuration", 140)
                    ResultCol = AddListColumn("Result", 100)
                    MacCol = AddListColumn("MAC Address", 0)
                    TypeValCol = AddListColumn("", 0)
                    VersCol = AddListColumn("", 0)
                    NumChannelsCol = AddListColumn("", 0)
                    BaseIndexCol = AddListColumn("", 0)
                    InputConfigCol = AddListColumn("", 0)

                Case CopyTypes.CopySIPMain, CopyTypes.CopySIPExt, CopyTypes.CopyFlasher, _
                 CopyTypes.CopySerial, CopyTypes.CopyTLI
                    ' Only the visible heading of the item column differs between these five copy
                    ' types; the rest of the layout is shared.
                    Select Case m_CopyType
                        Case CopyTypes.CopySIPMain : ItemCol = AddListColumn("Identity", 70)
                        Case CopyTypes.CopySIPExt : ItemCol = AddListColumn("Extension", 70)
                        Case CopyTypes.CopyFlasher : ItemCol = AddListColumn("Flasher", 70)
                        Case CopyTypes.CopySerial : ItemCol = AddListColumn("Port", 70)
                        Case Else : ItemCol = AddListColumn("Level", 70)
                    End Select
                    TypeDescCol = AddListColumn("Device Type", 160)
                    ItemDescCol = AddListColumn("Description", 140)
                    ResultCol = AddListColumn("Result", 100)
                    MacCol = AddListColumn("MAC Address", 0)
                    TypeValCol = AddListColumn("", 0)
                    VersCol = AddListColumn("", 0)
                    NumChannelsCol = AddListColumn("", 0)

                Case Else
                    ' Device-level copies show the MAC and the IP address and have no item column,
                    ' so GetDestItems leaves ItemNum at its default for them.
                    MacCol = AddListColumn("MAC Address", 110)
                    IPCol = AddListColumn("IP Address", 100)
                    TypeDescCol = AddListColumn("Device Type", 180)
                    ResultCol = AddListColumn("Result", 100)
                    TypeValCol = AddListColumn("", 0)
                    VersCol = AddListColumn("", 0)
                    NumChannelsCol = AddListColumn("", 0)
                    TimeRevCol = AddListColumn("", 0)
            End Select

        Catch ex As Exception
            ' On an exception the Finally block still calls EndUpdate to pair with BeginUpdate,
            ' and no fill function is called.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lv1.EndUpdate()
        End Try

        ' The list is filled only after the layout has been built. Each branch matches the layout
        ' chosen above, so the column indexes line up with the sub-items the fill adds.
        Select Case m_CopyType
            Case CopyTypes.CopyChannel, CopyTypes.CopyGroupMems, CopyTypes.CopyPolycom
                Return FillDestListForChannel(m_CopyType)
            Case CopyTypes.CopyInputSingle
                Return FillDestListForInputSingle()
            Case CopyTypes.CopyInputConfig
                Return FillDestListForInputConfig()
            Case CopyTypes.CopySIPMain, CopyTypes.CopySIPExt, CopyTypes.CopyFlasher, _
             CopyTypes.CopySerial, CopyTypes.CopyTLI
                Return FillDestListForItems()
            Case Else
                Return FillDestListForDevice()
        End Select
    End Function

    ''' <summary>
    ''' Lists the numbered items of the copy type (SIP identities or the trunk, key system
    ''' extensions, flashers, serial ports, threat levels) of every loaded device, leaving out the
    ''' source item. SIP items are offered only on devices of the source's SIP level. Returns
    ''' False if any read or add failed, while still listing what it could.
    ''' </summary>
    Private Function FillDestListForItems() As Boolean
        Dim allOk As Boolean = True
        ' This set of device types is handed to FillAvailDevTypes in the Finally block. A HashSet
        ' keeps each type once, however many of its items are listed.
        Dim boxList As New HashSet(Of Integer)
        Dim candidates As New List(Of Tuple(Of String, Integer, String, String))
        Dim boxData As Dictionary(Of String, dbBox) = Nothing
        Dim dtData As Dictionary(Of Integer, dbDevType) = Nothing
        Try
            lv1.BeginUpdate()
            ' A failed clear marks the result as incomplete, but the fill still goes on.
            If m_ListTracker.ClearList() = False Then allOk = False
            ' The item sorter is removed before refilling, so no custom comparer runs while items
            ' are added.
            lv1.ListViewItemSorter = Nothing

            ' Each candidate is MAC, item number, item text and description.
            Select Case m_CopyType
                Case CopyTypes.CopySIPMain
                    Dim sipRecs As List(Of dbSIPChannel) = Nothing
                    ' The flag passed here is True only when the source item is the trunk channel.
                    If dbAccess.SIPChannels_GetDevChannels("", (m_ItemNum = SIP_TRUNK_CHANNEL), sipRecs) = False Then
                        allOk = False
                    Else
                        For Each sipRec As dbSIPChannel In sipRecs
                            ' The trunk channel is shown as "Trunk"; every other channel is shown
                            ' 1-based, so channel 0 appears as "1".
                            candidates.Add(Tuple.Create(sipRec.MacNum, sipRec.Channel, _
                             If(sipRec.Channel = SIP_TRUNK_CHANNEL, "Trunk", CStr(sipRec.Channel + 1)), sipRec.PhoneNumber))
                        Next
                    End If
                Case CopyTypes.CopySIPExt
                    Dim extRecs As List(Of dbSIPExtension) = Nothing
                    If dbAccess.SIPExtensions_GetAll("", SIP_TRUNK_CHANNEL, extRecs) = False Then
                        allOk = False
                    Else
                        For Each extRec As dbSIPExtension In extRecs
                            ' An extension's own ID is shown when it has one; otherwise its number
                            ' is shown 1-based.
                            candidates.Add(Tuple.Create(extRec.MacNum, extRec.ExtensionNum, _
                             If(String.IsNullOrWhiteSpace(extRec.ExtensionID), CStr(extRec.ExtensionNum + 1), extRec.ExtensionID), extRec.Description))
                        Next
                    End If
                Case CopyTypes.CopyFlasher
                    Dim flashRecs As List(Of dbFlasher) = Nothing
                    If dbAccess.Flashers_GetAll("", flashRecs) = False Then
                        allOk = False
                    Else
                        For Each flashRec As dbFlasher In flashRecs
                            candidates.Add(Tuple.Create(flashRec.MacNum, flashRec.FlashNum, CStr(flashRec.FlashNum + 1), ""))
                        Next
                    End If
                Case CopyTypes.CopySerial
                    Dim serialRecs As List(Of dbSerialProps) = Nothing
                    If dbAccess.SerialProps_GetAll("", serialRecs) = False Then
                        allOk = False
                    Else
                        For Each serialRec As dbSerialProps In serialRecs
                            candidates.Add(Tuple.Create(serialRec.MacNum, serialRec.PortNum, CStr(serialRec.PortNum + 1), ""))
                        Next
                    End If
                Case CopyTypes.CopyTLI
                    Dim levelRecs As List(Of dbThreatLevel) = Nothing
                    If dbAccess.ThreatLevels_GetAll("", levelRecs) = False Then
                        allOk = False
                    Else
                        For Each levelRec As dbThreatLevel In levelRecs
                            candidates.Add(Tuple.Create(levelRec.MacNum, levelRec.ItemIndex, CStr(levelRec.ItemIndex + 1), levelRec.Description))
                        Next
                    End If
            End Select

            ' Only boxes in the loaded scan state are read. Any candidate whose MAC is not among
            ' them is dropped by the ContainsKey test below.
            Dim boxCond As New BoxConditions
            boxCond.UseScanState = True
            boxCond.ScanState = ScanStates.StateLoaded
            ' A failed read of boxes or device types marks the result, but the function continues.
            ' With no box data, nothing at all is listed.
            If dbAccess.Boxes_GetAll(boxData, boxCond) = False Then allOk = False
            If dbAccess.DevTypes_GetAll(dtData) = False Then allOk = False

            If boxData IsNot Nothing Then
                For Each candidate As Tuple(Of String, Integer, String, String) In candidates
                    Dim boxMac As String = candidate.Item1
                    Dim itemNum As Integer = candidate.Item2

                    ' Matching on both MAC and item number leaves out only the source item itself;
                    ' other items of the source device remain destinations.
                    If boxMac = m_MacNum And itemNum = m_ItemNum Then
                        ' The source item is never a destination, but its type stays in the filter.
                        boxList.Add(m_DevType)
                    ElseIf boxData.ContainsKey(boxMac) Then
                        Dim boxInfo As dbBox = boxData(boxMac)
                        Dim dType As Integer = boxInfo.DevType
                        Dim legalDest As Boolean = True

                        ' A SIP identity or extension is offered only when the destination's SIP
                        ' level equals the source's; every other item copy type accepts any loaded
                        ' device.
                        If m_CopyType = CopyTypes.CopySIPMain Or m_CopyType = CopyTypes.CopySIPExt Then
                            legalDest = (DEVINFO(dType).SIPLevel = DEVINFO(m_DevType).SIPLevel)
                        End If

                        If legalDest Then
                            Dim boxName As String = boxInfo.BoxName
                            Dim devTypeDesc As String = ""
                            ' Len returns 0 for an empty or Nothing name, and in that case the MAC
                            ' is shown instead.
                            If Len(boxName) = 0 Then boxName = boxMac
                            ' A device type missing from the type table gives a blank type
                            ' description and is left out of the type filter, although the item
                            ' itself is still listed.
                            If dtData IsNot Nothing AndAlso dtData.ContainsKey(dType) Then
                                devTypeDesc = DEVINFO.BuildDevTypeDesc(dtData(dType).Description, dType, boxInfo.OneWayFlag)
                                boxList.Add(dType)
                            End If

                            ' The key becomes the item's Name. m_ListTracker.GetItem finds the
                            ' item by this key when results are reported. An empty key skips the
                            ' item and marks the result.
                            Dim itemKey As String = BuildItemKey(boxMac, itemNum)
                            If Len(itemKey) = 0 Then
                                allOk = False
                            Else
                                Dim item As New ListViewItem(boxName)
                                item.UseItemStyleForSubItems = False
                                item.Name = itemKey
                                item.SubItems.Add(candidate.Item3)
                                ' The item number goes in the Tag because the shown text may be
                                ' "Trunk" or an extension ID. GetDestItems reads the number back
                                ' from this Tag.
                                item.SubItems(ItemCol).Tag = itemNum
                                item.SubItems.Add(devTypeDesc)
                                item.SubItems.Add(candidate.Item4)
                                ' The Result cell starts empty; UpdateItemResult fills it during
                                ' the copy.
                                item.SubItems.Add("")
                                item.SubItems.Add(boxMac)
                                ' The hidden values follow in column order: MAC, type value,
                                ' version text and channel count.
                                item.SubItems.Add(CStr(dType))
                                item.SubItems.Add(boxInfo.GetVersion.ToString)
                                item.SubItems.Add(CStr(boxInfo.Channels))
                                If Not m_ListTracker.AddItem(item) Then allOk = False
                            End If
                        End If
                    End If
                Next
            End If

            ' -2 is the list view's auto-size width. It is applied to the Result column once the
            ' rows are in.
            lv1.Columns(ResultCol).Width = -2
            Return allOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            lv1.EndUpdate()
            ' Because this runs in Finally, the type filter is built from whatever types were
            ' gathered, even when the fill failed partway.
            FillAvailDevTypes(boxList, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the input channels that can take the source's input configuration: those of devices
    ''' in the same input family (AllowInputCopy) that use the source's single or multiple
    ''' configuration style. A single-config device has one input channel. The source channel is
    ''' left out. Returns False if any read or add failed, while still listing what it could.
    ''' </summary>
    Private Function FillDestListForInputConfig() As Boolean
        Dim allOk As Boolean = True
        Dim boxList As New HashSet(Of Integer)
        Dim boxData As List(Of dbBox) = Nothing
        Dim dtData As Dictionary(Of Integer, dbDevType) = Nothing
        Dim setData As Dictionary(Of String, FeatureSet) = Nothing
        Try
            lv1.BeginUpdate()
            If m_ListTracker.ClearList() = False Then allOk = False
            lv1.ListViewItemSorter = Nothing

            ' The source's type is added first, so it is in the filter even when no other device
            ' qualifies.
            boxList.Add(m_DevType)

            Dim boxCond As New BoxConditions
            boxCond.UseScanState = True
            boxCond.ScanState = ScanStates.StateLoaded
            If dbAccess.Boxes_GetAll(boxData, boxCond) = False Then
                allOk = False
            ElseIf boxData.Count > 0 Then
                If dbAccess.DevTypes_GetAll(dtData) = False Then allOk = False
                If dbAccess.Features_GetMultiSet(setData, Nothing, Nothing, False) = False Then allOk = False

                For Each boxInfo As dbBox In boxData
                    Dim boxMac As String = boxInfo.MacNum
                    Dim dType As Integer = boxInfo.DevType
                    Dim devVersion As Version = boxInfo.GetVersion
                    Dim boxFeatures As FeatureSet = Nothing
                    ' A device without a feature set entry passes Nothing to GetInputConfigStyle.
                    If setData IsNot Nothing AndAlso setData.ContainsKey(boxMac) Then boxFeatures = setData(boxMac)

                    ' The input family test comes first. The style must then equal the source's
                    ' and be single or multiple config; a device of any other style is never
                    ' listed.
                    If AllowInputCopy(dType, m_DevType) Then
                        Dim confStyle As InputConfigStyles = DEVINFO(dType).GetInputConfigStyle(boxFeatures, devVersion)
                        If confStyle = m_FromConfigStyle AndAlso _
                         (confStyle = InputConfigStyles.SingleConfig Or confStyle = InputConfigStyles.MultiConfig) Then

                            Dim boxName As String = boxInfo.BoxName
                            Dim devTypeDesc As String = ""
                            If Len(boxName) = 0 Then boxName = boxMac
                            If dtData IsNot Nothing AndAlso dtData.ContainsKey(dType) Then
                                devTypeDesc = DEVINFO.BuildDevTypeDesc(dtData(dType).Description, dType, boxInfo.OneWayFlag)
                                boxList.Add(dType)
                            End If

                            ' The configuration of each input channel, as InitFromDevice reads the
                            ' source's.
                            Dim configList As New List(Of Integer)
                            If confStyle = InputConfigStyles.MultiConfig Then
                                ' On a failed read the result is marked, and only the entries the
                                ' list holds, if any, get rows.
                                If dbAccess.InputChannels_GetConfigList(boxMac, Math.Max(boxInfo.InputChannels, 1), configList) = False Then
                                    allOk = False
                                End If
                            Else
                                Dim boxConfig As Integer = boxInfo.InputConfig
                                ' &HFE in the box record means the properties hold the value, as
                                ' in InitFromDevice. If the properties cannot be read, &HFE itself
                                ' is listed.
                                If boxConfig = &HFE Then
                                    Dim propRec As dbProperties = Nothing
                                    If dbAccess.Properties_GetItem(propRec, boxMac) Then
                                        boxConfig = propRec.InputConfig
                                    Else
                                        allOk = False
                                    End If
                                End If
                                ' A single-config device yields one row, with base index 0.
                                configList.Add(boxConfig)
                            End If

                            For baseIdx As Integer = 0 To configList.Count - 1
                                ' Only the source's own channel is skipped. Other input channels
                                ' of the source device are valid destinations.
                                If Not (boxMac = m_MacNum And baseIdx = m_BaseIndex) Then
                                    Dim itemKey As String = BuildBaseItemKey(boxMac, baseIdx, 0)
                                    If Len(itemKey) = 0 Then
                                        allOk = False
                                    Else
                                        Dim item As New ListViewItem(boxName)
                                        item.UseItemStyleForSubItems = False
                                        item.Name = itemKey
                                        ' The channel is shown 1-based and stored 0-based in the
                                        ' Tag; for example, base index 2 is shown as "3".
                                        item.SubItems.Add(CStr(baseIdx + 1))
                                        item.SubItems(ItemCol).Tag = baseIdx
                                        item.SubItems.Add(devTypeDesc)
                                        item.SubItems.Add(DeviceInfo.GetInputConfigDesc(configList(baseIdx), False))
                                        item.SubItems.Add("")
                                        item.SubItems.Add(boxMac)
                                        item.SubItems.Add(CStr(dType))
                                        item.SubItems.Add(devVersion.ToString)
                                        item.SubItems.Add(CStr(boxInfo.Channels))
                                        ' The hidden base index and configuration value land in
                                        ' BaseIndexCol and InputConfigCol, which this layout adds
                                        ' last.
                                        item.SubItems.Add(CStr(baseIdx))
                                        item.SubItems.Add(CStr(configList(baseIdx)))
                                        If Not m_ListTracker.AddItem(item) Then allOk = False
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            lv1.Columns(ResultCol).Width = -2
            Return allOk

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            lv1.EndUpdate()
            FillAvailDevTypes(boxList, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds one CopyDestItem for each checked list item from its key and the data columns of
    ''' the current layout. Columns the layout lacks leave their field at its default.
    ''' </summary>
    Private Function GetDestItems() As List(Of CopyDestItem)
        Dim destItems As New List(Of CopyDestItem)
        ' Only checked items become destinations, in the order CheckedItems returns them.
        For Each lvItem As ListViewItem In lv1.CheckedItems
            Dim destItem As New CopyDestItem
            destItem.ItemKey = lvItem.Name
            destItem.MacNum = lvItem.SubItems(MacCol).Text
            ' The type, channel count, base index, config and card type columns hold numeric text
            ' written by the fill functions, so CInt reads them back. The version text comes from
            ' Version.ToString and is parsed again here.
            destItem.DevType = CInt(lvItem.SubItems(TypeValCol).Text)
            destItem.VersObj = New Version(lvItem.SubItems(VersCol).Text)
            If NumChannelsCol >= 0 Then destItem.NumChannels = CInt(lvItem.SubItems(NumChannelsCol).Text)
            ' The item number comes from the Tag set during the fill, not from the shown text.
            If ItemCol >= 0 Then destItem.ItemNum = CInt(lvItem.SubItems(ItemCol).Tag)
            If BaseIndexCol >= 0 Then destItem.BaseIndex = CInt(lvItem.SubItems(BaseIndexCol).Text)
            If InputConfigCol >= 0 Then destItem.InputConfig = CInt(lvItem.SubItems(InputConfigCol).Text)
            If CardTypeCol >= 0 Then destItem.CardType = CInt(lvItem.SubItems(CardTypeCol).Text)
            ' The time column exists only in the device layout, so for every other copy type
            ' TimeRev keeps its default.
            If TimeRevCol >= 0 Then destItem.TimeRev = lvItem.SubItems(TimeRevCol).Text
            destItems.Add(destItem)
        Next
        Return destItems
    End Function

#End Region

#Region "Copy thread"

    ''' <summary>
    ''' Runs on a thread-pool thread (see cmdCopy_Click). All copies of one run are held in one
    ''' multi-transaction: the copy function of the copy type writes each destination in its own
    ''' transaction and reports it in the list, then the multi-transaction is ended. If that final
    ''' commit fails, every change of the run is gone, so the copied items are shown as commit
    ''' failures and changed descriptions are put back.
    ''' </summary>
    Private Function CopySettings(ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal DestItems As List(Of CopyDestItem)) As CopyResults
        ' Failed is the default: when the multi-transaction cannot start, or no branch matches the
        ' copy type, this value is returned.
        Dim copyResult As CopyResults = CopyResults.Failed
        Dim successItems As List(Of String) = Nothing
        Dim restoreData As RestoreVals = Nothing
        Dim multiStarted As Boolean = False

        Try
            ' When the multi-transaction cannot start, no copy function runs and every destination
            ' is marked Failed.
            multiStarted = dbAccess.Transaction_MultiBegin()
            If Not multiStarted Then
                For Each destItem As CopyDestItem In DestItems
                    UpdateItemResult(destItem.ItemKey, CopyResults.Failed)
                Next
            Else
                Select Case m_CopyType
                    Case CopyTypes.CopyNetwork
                        copyResult = CopyNetwork(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyProperties
                        copyResult = CopyProperties(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyTalkback
                        copyResult = CopyTalkback(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyChannel, CopyTypes.CopyGroupMems
                        ' Only the channel and input copies receive restoreData. Every other copy
                        ' leaves it Nothing, so a commit failure puts back no column text for
                        ' them.
                        copyResult = CopyChannel(CopyItems, DestItems, successItems, restoreData)
                    Case CopyTypes.CopySIPMain
                        copyResult = CopySIPMain(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopySIPExt
                        copyResult = CopySIPExt(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyInputSingle
                        copyResult = CopyInputSingle(CopyItems, DestItems, successItems, restoreData)
                    Case CopyTypes.CopyInputConfig
                        copyResult = CopyInputConfig(CopyItems, DestItems, successItems, restoreData)
                    Case CopyTypes.CopyFlasher
                        copyResult = CopyFlasher(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyHwOptions
                        copyResult = CopyHwOptions(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyLedCtrl
                        copyResult = CopyLedCtrl(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyVideo
                        copyResult = CopyVideo(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopySerial
                        copyResult = CopySerialProps(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyStrobe
                        copyResult = CopyStrobeProps(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyPolycom
                        copyResult = CopyPolycom(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyTime
                        copyResult = CopyTime(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyCistera
                        copyResult = CopyCistera(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyInformaCast
                        copyResult = CopyInformaCast(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopySynApps
                        copyResult = CopySynApps(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopySign
                        copyResult = CopySign(CopyItems, DestItems, successItems)
                    Case CopyTypes.CopyTLI
                        copyResult = CopyTLI(CopyItems, DestItems, successItems)
                End Select
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            copyResult = CopyResults.Failed

        Finally
            ' The multi-transaction is ended only if it began, and it is ended even after an
            ' exception.
            If multiStarted Then
                If Not dbAccess.Transaction_MultiEnd() Then
                    ' A failed end overrides any earlier result, including Success. successItems
                    ' may still be Nothing if an exception came first; RefreshAfterCommitFail
                    ' accepts that.
                    copyResult = CopyResults.CommitFail
                    RefreshAfterCommitFail(successItems, restoreData)
                End If
            End If
        End Try

        Try
            ' The main window shows the update-required state of the changed devices.
            If multiStarted Then frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return copyResult
    End Function

    ''' <summary>
    ''' Called on the worker thread when CopySettings ends. Reads its result, shows the closing
    ''' message and leaves the form in the finished state until Continue or Close.
    ''' </summary>
    Private Sub CopyComplete(ByVal ar As IAsyncResult)
        Dim copyResult As CopyResults = CopyResults.Failed
        Try
            ' EndInvoke rethrows any exception from CopySettings. In that case copyResult stays
            ' Failed and the failure message is shown.
            copyResult = copyDeleg.EndInvoke(ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Try
            ' The tests run in priority order. A commit failure outranks a stop, and a stop
            ' outranks Success or Incomplete; for example, a stopped run whose copy function
            ' returned Success still shows the stopped message.
            If copyResult = CopyResults.CommitFail Then
                UpdateMsgText("Commit Failure : The copied settings could not be saved.", FAIL_COLOR)
            ElseIf m_StopPressed Then
                UpdateMsgText("The copy was stopped before all selected " & m_ItemDesc & " were processed.", FAIL_COLOR)
            ElseIf copyResult = CopyResults.Success Then
                UpdateMsgText("The selected settings were copied to all selected " & m_ItemDesc & ".", GOOD_COLOR)
            ElseIf copyResult = CopyResults.Incomplete Then
                UpdateMsgText("Not all selected settings could be copied to all selected " & m_ItemDesc & ".", WAIT_COLOR)
            Else
                UpdateMsgText("The selected settings could not be copied to all selected " & m_ItemDesc & ".", FAIL_COLOR)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The finished state is set in Finally, so Continue and Close become available even if
            ' the message update failed.
            SetEnvironmentStop()
        End Try
    End Sub

    ''' <summary>
    ''' Shows a destination's result in the Result column, by the item's key. Safe to call from the
    ''' copy thread; the update is posted to the list's thread.
    ''' </summary>
    Private Sub UpdateItemResult(ByVal ItemKey As String, ByVal Result As CopyResults)
        Try
            ' From the copy thread the call is posted with BeginInvoke, which does not wait; the
            ' same method then runs again on the list's thread, where InvokeRequired is False.
            If lv1.InvokeRequired Then
                lv1.BeginInvoke(New UpdateItemResultDelegate(AddressOf UpdateItemResult), ItemKey, Result)
                Exit Try
            End If

            Dim lvItem As ListViewItem = m_ListTracker.GetItem(ItemKey)
            ' An unknown key or a layout without a Result column leaves the list unchanged.
            If lvItem IsNot Nothing AndAlso ResultCol >= 0 Then
                With lvItem.SubItems(ResultCol)
                    Select Case Result
                        Case CopyResults.Success
                            .Text = "Copied"
                            .ForeColor = GOOD_COLOR
                        Case CopyResults.Incomplete
                            .Text = "Incomplete"
                            .ForeColor = WAIT_COLOR
                        Case CopyResults.CommitFail
                            .Text = "Commit Failed"
                            .ForeColor = FAIL_COLOR
                        Case Else
                            .Text = "Failed"
                            .ForeColor = FAIL_COLOR
                    End Select
                    .Font = m_ResultFont
                End With
                ' EnsureVisible scrolls the list to each item as its result arrives.
                lvItem.EnsureVisible()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the text of one column of a list item, such as the device type after a one-way
    ''' change. Safe to call from the copy thread.
    ''' </summary>
    Private Sub UpdateItemDesc(ByVal lvItem As ListViewItem, ByVal ColumnIndex As Integer, ByVal ItemDesc As String)
        Try
            If lv1.InvokeRequired Then
                lv1.BeginInvoke(New UpdateItemDescDelegate(AddressOf UpdateItemDesc), lvItem, ColumnIndex, ItemDesc)
                Exit Try
            End If

            ' A Nothing item or an out-of-range column is ignored, so a key that GetItem cannot
            ' find does no harm.
            If lvItem IsNot Nothing AndAlso ColumnIndex >= 0 AndAlso ColumnIndex < lvItem.SubItems.Count Then
                lvItem.SubItems(ColumnIndex).Text = ItemDesc
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' After a failed final commit: puts back the column texts saved in RestoreData and shows the
    ''' items that had been reported as copied as commit failures.
    ''' </summary>
    Private Sub RefreshAfterCommitFail(ByVal SuccessItems As List(Of String), ByVal RestoreData As RestoreVals)
        Try
            If lv1.InvokeRequired Then
                ' Invoke blocks the copy thread until the restore is done. As a result,
                ' CopySettings refreshes the main window only after the list is corrected.
                lv1.Invoke(New RefreshAfterCommitFailDelegate(AddressOf RefreshAfterCommitFail), SuccessItems, RestoreData)
                Exit Try
            End If

            If RestoreData IsNot Nothing Then
                ' Each saved pair maps an item key to the text to put back into the column given
                ' by RestoreData.ColumnIndex.
                For Each savedVal As KeyValuePair(Of String, String) In RestoreData.Values
                    UpdateItemDesc(m_ListTracker.GetItem(savedVal.Key), RestoreData.ColumnIndex, savedVal.Value)
                Next
            End If
            If SuccessItems IsNot Nothing Then
                ' Only items already reported as copied are changed; failed items keep their
                ' Failed result.
                For Each itemKey As String In SuccessItems
                    UpdateItemResult(itemKey, CopyResults.CommitFail)
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a message in the panel that covers the source box while a copy runs or has ended.
    ''' </summary>
    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As Color)
        Try
            If lblMsg.InvokeRequired Then
                ' Invoke waits until the label is updated, so the closing message is shown before
                ' CopyComplete goes on to SetEnvironmentStop.
                lblMsg.Invoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), MsgText, MsgColor)
                Exit Try
            End If

            lblMsg.Text = MsgText
            lblMsg.ForeColor = MsgColor

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Form states"

    ''' <summary>
    ''' The copying state: the source box gives way to the message panel, Stop replaces Copy, and
    ''' the form cannot be closed.
    ''' </summary>
    Private Sub SetEnvironmentStart()
        Try
            ' Unlike the finished and normal states, this method has no thread check and touches
            ' the controls directly.
            m_AreCopying = True
            m_CopyComplete = False
            m_StopPressed = False

            gbFrom.Visible = False
            lblMsg.Visible = True
            UpdateMsgText("Copying the selected settings...", WORK_COLOR)

            ' Copy and Continue are both hidden so that only Stop can act while the copy runs.
            cmdCopy.Visible = False
            cmdContinue.Visible = False
            cmdStop.Enabled = True
            cmdStop.Visible = True
            ' Close and the selection controls stay disabled until SetEnvironmentStop or
            ' SetEnvironmentNormal enables them again.
            cmdClose.Enabled = False
            cmdToAll.Enabled = False
            cmdToNone.Enabled = False
            cboMultiSelect.Enabled = False
            Cursor = Cursors.WaitCursor

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The finished state: the results and the closing message stay on show, Continue returns to
    ''' the normal state and Close is allowed again. Safe to call from the copy thread.
    ''' </summary>
    Private Sub SetEnvironmentStop()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvStopDelegate(AddressOf SetEnvironmentStop))
                Exit Try
            End If

            ' m_AreCopying is left True here; only SetEnvironmentNormal clears it.
            m_CopyComplete = True

            cmdStop.Visible = False
            cmdCopy.Visible = False
            ' Copy stays hidden in this state; Continue is the way back to it, through
            ' SetEnvironmentNormal.
            cmdContinue.Enabled = True
            cmdContinue.Visible = True
            cmdClose.Enabled = True
            Cursor = Cursors.Default

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The normal state: source box and Copy button shown, all selections allowed.
    ''' </summary>
    Private Sub SetEnvironmentNormal()
        Try
            If Me.InvokeRequired Then
                ' This call reuses SetEnvStopDelegate, whose signature fits any parameterless Sub.
                Me.Invoke(New SetEnvStopDelegate(AddressOf SetEnvironmentNormal))
                Exit Try
            End If

            ' All three run flags are cleared together, so that the next copy starts from a clean
            ' state.
            m_AreCopying = False
            m_CopyComplete = False
            m_StopPressed = False

            lblMsg.Visible = False
            gbFrom.Visible = True

            cmdStop.Visible = False
            cmdContinue.Visible = False
            cmdCopy.Enabled = True
            cmdCopy.Visible = True
            cmdClose.Enabled = True
            cmdToAll.Enabled = True
            cmdToNone.Enabled = True
            cboMultiSelect.Enabled = True
            Cursor = Cursors.Default

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
