' Fills the source side of a copy-settings dialog. It sets a header label naming the source box
' and item, then adds one checkable clsItemForList row, an id and a caption, for each setting of
' the source that the copy type in m_CopyType can copy. Which rows appear depends on the device
' entry DEVINFO(m_DevType), on feature checks against m_FeatSet and m_VersObj, and on records read
' through dbAccess for m_MacNum and m_ItemNum. A serial-card lookup runs before the main Select
' and leaves the card item, card port and an auto-link flag for the channel, input and CopyPolycom
' cases to reuse. The form fields it reads must be set before the call; the result is False when a
' needed read fails or an exception is caught.
#Region "Imports statements"
Imports VoipDataAccess
Imports VoipDataAccess.DeviceAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceSupport
Imports VoipDeviceInfo.VCSDevice
Imports Nortavio.LogWriters
Imports Nortavio.Scaling
Imports Nortavio.VoipCommon.PortInfo
#End Region

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

#Region "Form subroutines"

    ''' <summary>
    ''' Works in three passes: build the header text into lblFrom, resolve the serial card for
    ''' port-based copy types, then branch on m_CopyType to fill clbFrom. A failed read clears the
    ''' return value but does not stop the fill, so the caller may still get a partial list together
    ''' with False. A list that ends up empty still returns True unless a read failed.
    ''' </summary>
    Private Function SetFromValues() As Boolean

        Dim bRetVal As Boolean = False

        Try
            Dim sBoxName As String
            Dim iValue As Integer
            Dim sValue As String
            Dim sIDName As String

            ' Record holders stay Nothing until the matching dbAccess read fills them. The network
            ' case sets dbNet back to Nothing after a failed read and tests it before use, so a
            ' failed read there only drops the rows that depend on the record.
            Dim dbMain As dbICMain = Nothing
            Dim dbNet As dbNetwork = Nothing
            Dim dbSign As dbSign = Nothing
            Dim dbChan As dbChannel = Nothing
            Dim dbInp As dbInput = Nothing
            Dim dbFlash As dbFlasher = Nothing
            Dim dbSIPChan As dbSIPChannel = Nothing
            Dim dbSIPExt As dbSIPExtension = Nothing
            Dim dbProps As dbProperties = Nothing
            Dim dbWebInt As dbWebInterface = Nothing
            Dim dbSNMP As dbSNMP = Nothing

            ' Used only by the sign case, which collects the row ids in this set first and then
            ' adds the rows in a fixed order, so an id reached by two rules is listed once.
            Dim HSList As HashSet(Of DeviceEnums.ItemsToCopy)
            Dim HwOptList As List(Of Integer) = Nothing
            Dim PortGroupList As List(Of Integer) = Nothing
            ' Shared by two cases: in the time case it means time settings come from the server
            ' link, and in the flasher case it holds the flasher's group flag.
            Dim bUseICTime As Boolean
            Dim bUseSecurity As Boolean
            Dim bForceCodec As Boolean
            Dim bForceGM As Boolean
            ' General gate flag, reset before each use: it decides pre-announce, privacy tone and
            ' group membership in the channel case, the transport and secondary dial tone rows in
            ' the SIP case, and the group row in the CopyPolycom case.
            Dim bHasSecondary As Boolean
            Dim bShowTrunkNumGroup As Boolean
            Dim dbCardItem As CardItem = Nothing
            ' iValue first carries the card port found by the serial lookup below; the input case
            ' later overwrites it with the input function code before its own checks.
            Dim nCardNum As Integer
            Dim nCardType As VCSDeviceInfo.CardTypes
            ' Stays False throughout, so the serial branch that tests it together with bForceCodec
            ' adds nothing while it does.
            Dim bHasGM As Boolean = False
            Dim bSupervise As Boolean
            Dim bSetFixedOutput As Boolean
            Dim bSetLineOutput As Boolean
            Dim bUsingInputID As Boolean
            Dim bGlobalPageVol As Boolean
            Dim RInfo As RangeInfo
            Dim eItem As DeviceEnums.ItemsToCopy
            Dim eInType As DeviceEnums.InputTypes
            Dim eInStyle As DeviceEnums.InputStyles
            Dim eFlashStyle As DeviceEnums.FlashStyles
            Dim eSIPLevel As DeviceEnums.SIPLevels
            Dim eUPIPageMode As DeviceEnums.UPIPageModes
            ' Holds the per-item captions the TLI header reads from the feature set.
            Dim KeyList As List(Of String)

            'default to True since not necessary to have items from each list type
            bRetVal = True
            ' Both output flags are raised only in the channel case. A fixed output hides
            ' input-side rows such as ring tone, input volumes, privacy and ringback tones; a line
            ' output hides the channel mode and stealth rows.
            bSetFixedOutput = False
            bSetLineOutput = False
            bForceCodec = False
            bShowTrunkNumGroup = False

            ' Hidden up front because only the single-input and input-config cases put a
            ' description into this label and show it again.
            lblExtra.Visible = False

            ' The SIP level steers the SIP main and extension cases. The UPI page mode is read
            ' from the database only when the device's property type is UPI; otherwise it is zero
            ' cast to the enum, and it is only passed on to the SIP auto-destination check.
            eSIPLevel = DEVINFO(m_DevType).SIPLevel
            eUPIPageMode = If(DEVINFO(m_DevType).PropType = DeviceEnums.PropTypes.UPI, dbAccess.UPIProps_GetIFMode(Me.m_MacNum), CType(0, DeviceEnums.UPIPageModes))

            ' Starts the header text; a blank name falls back to m_MacNum so the header never
            ' shows an empty source.
            sBoxName = dbAccess.Boxes_GetName(m_MacNum)

            'use the box name by default...
            sIDName = sBoxName
            'unless it was blank, then use the mac
            If sIDName.Length = 0 Then
                sIDName = m_MacNum
            End If

            ' Appends the item part of the header. For example a box named Hall with CopyFlasher
            ' and m_ItemNum 0 shows "Hall : Flasher 1", since flasher, serial and SIP identity
            ' numbers are shown one-based.
            Select Case m_CopyType
                Case CopyTypes.CopyChannel, CopyTypes.CopyGroupMems
                    'channel number
                    sIDName &= " : Channel " & DEVINFO.GetPortIndexString(m_DevType, m_ItemNum, -1)
                Case CopyTypes.CopyInputSingle
                    ' MultiConfig-style inputs are numbered relative to m_BaseIndex; every other
                    ' style passes -1.
                    If m_FromConfigStyle = DeviceEnums.InputConfigStyles.MultiConfig Then
                        sIDName &= " : Input " & DEVINFO.GetPortIndexString(m_DevType, m_ItemNum, m_BaseIndex)
                    Else
                        sIDName &= " : Input " & DEVINFO.GetPortIndexString(m_DevType, m_ItemNum, -1)
                    End If
                Case CopyTypes.CopyInputConfig
                    ' The input channel number comes from m_BaseIndex, not m_ItemNum, and is shown
                    ' one-based: a base index of 0 shows "Input Channel 1".
                    sIDName &= " : Input Channel " & CStr(m_BaseIndex + 1)
                Case CopyTypes.CopySIPMain
                    'SIP Identities labeled by item number + 1
                    If m_ItemNum = SIP_TRUNK_CHANNEL Then
                        ' The trunk sentinel sets bShowTrunkNumGroup, which the SIP main case
                        ' later uses to hide per-identity rows such as forwarding and timers and
                        ' to relabel auto destinations and priority.
                        bShowTrunkNumGroup = True
                        sIDName &= " : Trunk"
                    Else
                        sIDName &= " : Identity " & (m_ItemNum + 1)
                    End If
                Case CopyTypes.CopyFlasher
                    sIDName &= " : Flasher " & (m_ItemNum + 1)
                Case CopyTypes.CopySerial
                    sIDName &= " : Port " & (m_ItemNum + 1)
                Case CopyTypes.CopyPolycom
                    ' A negative item number means no particular channel, so the header keeps only
                    ' the box name.
                    If m_ItemNum >= 0 Then
                        sIDName &= " : Channel " & DEVINFO.GetPortIndexString(m_DevType, m_ItemNum, -1)
                    End If
                Case CopyTypes.CopyTLI
                    If m_ItemNum >= 0 Then
                        ' The caption defaults to the one-based number and is replaced only by a
                        ' non-blank feature string at the same index. For example m_ItemNum 2 with
                        ' a two-entry list stays "3", while an index that exists with text uses
                        ' that text.
                        sValue = (m_ItemNum + 1).ToString()
                        KeyList = m_FeatSet.GetFeatStringList(DeviceEnums.FeatureTypes.TLI_Colors)
                        If KeyList IsNot Nothing Then
                            If m_ItemNum < KeyList.Count Then
                                If Not String.IsNullOrWhiteSpace(KeyList(m_ItemNum)) Then
                                    sValue = KeyList(m_ItemNum)
                                End If
                            End If
                        End If
                        sIDName &= " : " & sValue
                    End If
                ' These four types add no suffix, so their header is the bare box name or MAC.
                Case CopyTypes.CopyHwOptions
                Case CopyTypes.CopyLedCtrl
                Case CopyTypes.CopyVideo
                Case CopyTypes.CopyStrobe
            End Select

            ' Set before the SIP extension case, which appends the extension id to this label once
            ' it reads the record.
            lblFrom.Text = sIDName

            ' BeginUpdate suspends repainting while rows are added; the matching EndUpdate sits in
            ' the Finally block so it runs whether the fill ends normally or through an exception.
            clbFrom.BeginUpdate()
            clbFrom.Items.Clear()

            ' The base column width of 160 goes through the form's scaler so the multi-column
            ' layout follows the current display scaling.
            clbFrom.ColumnWidth = m_Scaler.ScaleWidthByCurrent(160)
            ' Both permission indexes are reset to -1 on every fill, so a value left over from an
            ' earlier copy type never points at the wrong row; only the channel case with security
            ' on sets them again.
            m_SrcPermIndex = -1
            m_DestPermIndex = -1

            'check if port has a card, and save the port number and 
            'create a special exception for the out of range VIP-8
            'if transfering to an input
            If (m_CopyType = CopyTypes.CopyChannel) Or _
                (m_CopyType = CopyTypes.CopyInputSingle) Or _
                (m_CopyType = CopyTypes.CopyPolycom) Then

                ' Skipped for negative item numbers, so a port-less CopyPolycom source never does
                ' a card lookup. When any step below fails, dbCardItem stays Nothing and the later
                ' serial branches add none of the card-dependent rows.
                If (m_FromHasSerial) And (m_ItemNum >= 0) Then
                    If (DEVINFO(m_DevType).CardInfo IsNot Nothing) Then
                        ' A failed configuration read marks the fill as failed; a successful read
                        ' that returns Nothing simply skips the card lookup.
                        If Not dbAccess.SerialCards_GetConfig(m_MacNum, m_DevType, PortGroupList) Then
                            bRetVal = False
                        ElseIf PortGroupList IsNot Nothing Then

                            'convert physical port to card number and card port
                            nCardNum = VCSCardInfo.GetCardNum(m_ItemNum)
                            iValue = VCSCardInfo.GetCardPort(m_ItemNum)

                            ' Guards the list index: a slot equal to or beyond
                            ' PortGroupList.Count, or any negative slot or port, leaves dbCardItem
                            ' Nothing.
                            If (iValue >= 0) And (nCardNum >= 0) And _
                            (nCardNum < PortGroupList.Count) Then
                                'get the device type and the card
                                nCardType = CType(PortGroupList(nCardNum), VCSDeviceInfo.CardTypes)
                                ' Looked up for every port-based type, not only channels, so the
                                ' single-input case can later ask the same card item whether it is
                                ' supervised.
                                dbCardItem = DEVINFO(m_DevType).CardInfo.GetItem(nCardType)
                                If dbCardItem IsNot Nothing Then
                                    ' Only a channel copy whose card port also has an input reads
                                    ' that input here, because the channel rows for auto
                                    ' destinations, access levels and input wiring depend on how
                                    ' the input is linked.
                                    If (m_CopyType = CopyTypes.CopyChannel) AndAlso _
                                    dbCardItem.HasInput(iValue) Then

                                        'get the input item if not already present...
                                        If dbAccess.Inputs_GetItem(dbInp, Me.m_MacNum, 0, m_ItemNum) Then
                                            If DEVINFO(m_DevType).CanDetachInputs.HasFeature(m_VersObj) Then
                                                bForceCodec = dbInp.IsAutoLinked()
                                            Else
                                                bForceCodec = True
                                            End If
                                        Else
                                            ' A failed input read clears dbInp and bForceCodec, so
                                            ' none of the input-dependent channel rows are added,
                                            ' and the fill reports failure.
                                            bRetVal = False
                                            dbInp = Nothing

                                            bForceCodec = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Each branch sets the window title, shows the list and adds rows; the order rows are
            ' added in is the order the user sees them.
            Select Case m_CopyType

                Case CopyTypes.CopyNetwork
                    Me.Text = "Copy Network Settings"
                    clbFrom.Visible = True

                    'always get the network information from the source...
                    If Not dbAccess.Network_GetItem(dbNet, m_MacNum) Then
                        bRetVal = False
                        dbNet = Nothing
                    End If

                    ' A fixed-network device offers none of the addressing, VLAN or Wi-Fi rows,
                    ' but still gets the remaining network rows below.
                    If Not DEVINFO(m_DevType).FixedNetwork() Then
                        If dbNet IsNot Nothing Then
                            ' Chooses between the DHCP rows and the static addressing rows. The
                            ' static rows appear when the device ignores DHCP or the source
                            ' record's EditDHCP is off; a failed read skips both groups.
                            If Not DEVINFO(m_DevType).IgnoresDHCP() And dbNet.EditDHCP Then
                                clbFrom.Items.Add(New clsItemForList(26, "Use DHCP"))

                                ' The DHCP timeout row needs both DHCP in use and a device whose
                                ' DHCP default feature is present.
                                If DEVINFO(m_DevType).DefaultDHCP.HasFeature(m_FeatSet, m_VersObj) Then
                                    clbFrom.Items.Add(New clsItemForList(124, "DHCP Timeout"))
                                End If

                            Else
                                clbFrom.Items.Add(New clsItemForList(27, "Subnet Mask"))
                                clbFrom.Items.Add(New clsItemForList(28, "Gateway"))
                                If Not DEVINFO(m_DevType).IgnoresDNS Then clbFrom.Items.Add(New clsItemForList(29, "DNS Servers"))
                            End If
                        End If

                        ' VLAN and Wi-Fi rows appear only when the feature set and version both
                        ' allow them; the access point row also needs the Wi-Fi main feature.
                        If DEVINFO(m_DevType).VLAN_Main.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(163, "VLAN Settings"))

                        If DEVINFO(m_DevType).WiFi_Main.HasFeature(m_FeatSet, m_VersObj) Then
                            clbFrom.Items.Add(New clsItemForList(170, "Wi-Fi Connection"))
                            If DEVINFO(m_DevType).WiFi_AP.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(171, "Access Point Settings"))
                        End If
                    End If

                    'SIP items always need to be present 
                    'if there is possibly more than 1 SIP identity in the system...
                    If DEVINFO(m_DevType).SIPExternIP.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(100, "SIP SDP NAT"))

                    ' The stun row is offered only when the source actually has a defined stun
                    ' address, so an unset value is never copied over a destination's own.
                    If DEVINFO(m_DevType).StunServer.HasFeature(m_VersObj) Then
                        If dbNet IsNot Nothing Then
                            If IsDefinedAddress(dbNet.StunServer) Then clbFrom.Items.Add(New clsItemForList(25, "Stun Server"))
                        End If
                    End If

                    ' Beacon, local audio and DSCP rows are added for every non-fixed and fixed
                    ' network device alike.
                    clbFrom.Items.Add(New clsItemForList(22, "Beacon"))

                    If (DEVINFO(m_DevType).LLMNR.HasFeature(m_FeatSet, m_VersObj)) _
                    Then clbFrom.Items.Add(New clsItemForList(158, "LLMNR Setting"))

                    If DEVINFO(m_DevType).HasSyslog Then clbFrom.Items.Add(New clsItemForList(23, "Syslog Settings"))

                    If (DEVINFO(m_DevType).PropType = DeviceEnums.PropTypes.Hybrid _
                        ) Then clbFrom.Items.Add(New clsItemForList(83, "Application Server Info"))

                    If DEVINFO(m_DevType).Use848Values Then
                        clbFrom.Items.Add(New clsItemForList(24, "Advanced Settings"))
                    End If

                    clbFrom.Items.Add(New clsItemForList(30, "Local Audio / Control"))
                    clbFrom.Items.Add(New clsItemForList(71, "DSCP Setting"))

                    ' The SNMP record is read only for devices with SNMP. A failed read marks
                    ' failure and adds no SNMP rows; when the source has SNMP disabled, only the
                    ' enabled flag is offered.
                    If (DEVINFO(m_DevType).SNMP_Main.HasFeature(m_FeatSet, m_VersObj)) Then
                        If Not dbAccess.SNMP_GetItem(m_MacNum, dbSNMP) Then
                            bRetVal = False
                        Else
                            clbFrom.Items.Add(New clsItemForList(127, "SNMP Enabled Flag"))
                            If dbSNMP.SnmpEnabled Then
                                clbFrom.Items.Add(New clsItemForList(129, "SNMP Community String"))
                                clbFrom.Items.Add(New clsItemForList(128, "SNMP Port"))
                                clbFrom.Items.Add(New clsItemForList(130, "SNMP Location"))
                                clbFrom.Items.Add(New clsItemForList(131, "SNMP Contact"))
                            End If
                        End If
                    End If

                    If DEVINFO(m_DevType).IGMPKeepAlive.HasFeature(m_FeatSet, m_VersObj) Then _
                        clbFrom.Items.Add(New clsItemForList(174, "IGMP Settings"))
                    If DEVINFO(m_DevType).MQTT_Main.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(149, "MQTT Settings"))

                Case CopyTypes.CopyProperties
                    'no source id
                    Me.Text = "Copy Device Properties"
                    clbFrom.Visible = True 'horizontal oriented list

                    ' Each property row depends only on the device entry and feature checks, apart
                    ' from the ground supervision and web rows below, which also look at the
                    ' source's stored values.
                    If DEVINFO(m_DevType).HasLogLevel Then clbFrom.Items.Add(New clsItemForList(31, "Log Level"))
                    If DEVINFO(m_DevType).UseSchedInfo Then clbFrom.Items.Add(New clsItemForList(34, "Page Delays"))
                    If DEVINFO(m_DevType).RelayCtl.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(36, "Relay Control"))
                    If DEVINFO(m_DevType).SpeakerType.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(148, "Speaker Type"))

                    If DEVINFO(m_DevType).StrobePriority.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(185, "Strobe Priority Level"))
                    If DEVINFO(m_DevType).AllowMCLoopBlocking(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(216, "Multicast Loop Blocking"))
                    If DEVINFO(m_DevType).GlobalPageVol.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(191, "Page Output Volume"))

                    If DEVINFO(m_DevType).AllowCallStatusDisplay(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(182, "Caller ID Status Settings"))

                    If DEVINFO(m_DevType).OverrideOrigPage.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(153, "Override Pages"))

                    If DEVINFO(m_DevType).GMCastActive.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(38, "Generic Multicast Active"))
                    If DEVINFO(m_DevType).SIPActive.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(37, "SIP Communications Active"))

                    ' The supervision detail rows are offered only when the source has
                    ' ground-fault supervision turned on; the flag row itself is added before the
                    ' properties read, so it stays even when that read fails.
                    If DEVINFO(m_DevType).GroundSuper_Main.HasFeature(m_FeatSet, m_VersObj) Then
                        clbFrom.Items.Add(New clsItemForList(139, "Supervise Ground Faults"))

                        If Not dbAccess.Properties_GetItem(dbProps, m_MacNum) Then
                            bRetVal = False
                        Else
                            If dbProps.GfSupervision Then
                                clbFrom.Items.Add(New clsItemForList(140, "Supervision Dial Code"))
                                clbFrom.Items.Add(New clsItemForList(141, "Supervision Syslog Msg"))
                                clbFrom.Items.Add(New clsItemForList(142, "Supervision Interval"))
                            End If
                        End If
                    End If

                    ' Comments are always offered for device properties, whatever the device type.
                    clbFrom.Items.Add(New clsItemForList(35, "Comments")) 'different for both
                    ' AndAlso means the web record is read only for devices that allow the web
                    ' interface. A failed read here adds no web rows and, unlike the other reads,
                    ' leaves the return value unchanged.
                    If DEVINFO(m_DevType).AllowWebInterface(m_FeatSet, m_VersObj) AndAlso _
                    dbAccess.WebInterface_GetItem(Me.m_MacNum, dbWebInt) Then
                        clbFrom.Items.Add(New clsItemForList(160, "Web Enabled State"))
                        ' Timeout, password and HTTPS rows need the web interface enabled on the
                        ' source; the password row also needs a non-blank stored hash.
                        If dbWebInt.WebEnabled Then
                            clbFrom.Items.Add(New clsItemForList(161, "Web Session Timeout"))

                            If DEVINFO(m_DevType).Web_HashedPass.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                            (Not String.IsNullOrWhiteSpace(dbWebInt.WebPassHash)) Then
                                clbFrom.Items.Add(New clsItemForList(221, "Web Password"))
                            End If

                            If DEVINFO(m_DevType).Web_Https.HasFeature(m_FeatSet, m_VersObj) Then
                                clbFrom.Items.Add(New clsItemForList(190, "Web HTTPS Flags"))
                            End If
                        End If
                    End If

                Case CopyTypes.CopyTalkback
                    Me.Text = "Copy Talkback Settings"
                    clbFrom.Visible = True 'horizontal oriented list
                    ' The talkback type has one row, added already checked so the dialog can copy
                    ' it without the user ticking anything.
                    clbFrom.Items.Add(New clsItemForList(39, "Talkback Settings"), True)

                Case CopyTypes.CopyChannel
                    'channel to channel or channel to inputs
                    Me.Text = "Copy Channel Settings"
                    clbFrom.Visible = True 'vertical oriented list

                    ' The channel record is read first; when it fails the whole channel list is
                    ' skipped and the fill reports failure.
                    If Not dbAccess.Channels_GetItem(dbChan, m_MacNum, m_ItemNum) Then
                        bRetVal = False
                    Else
                        'check if current device/port is a paging channel first,
                        'or if the 'current device' cannot use line outputs
                        'then no line output changes, since the current mode should
                        'not be able to be changed
                        If DEVINFO(m_DevType).PageOnlyChans.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                        m_FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.GB_PageOnlyChans).Contains(m_ItemNum) Then
                            ' A channel listed among the page-only channels is treated as both
                            ' output styles at once, so every input-side and mode row is hidden
                            ' for it.
                            bSetFixedOutput = True
                            bSetLineOutput = True 'the same check test for either output style
                        End If

                        ' When the page-only test did not fire, a device that allows line-out
                        ' toggling marks the channel as fixed output if the source channel has its
                        ' line-out flag set.
                        If (Not bSetLineOutput And Not bSetFixedOutput) Then
                            If DEVINFO(m_DevType).AllowLineOutToggle(m_FeatSet, m_VersObj) AndAlso dbChan.LineOutFlag Then
                                bSetFixedOutput = True
                            End If
                        End If

                        'if neither type of line output has been detected, but
                        'onewaymode IS a changeable option (POST VIP-3), then check it.
                        If (Not bSetLineOutput And Not bSetFixedOutput) AndAlso _
                        DEVINFO(m_DevType).AllowOneWayToggle(m_VersObj) Then
                            ' The one-way flag is taken from the form-level m_OneWayFlag when the
                            ' device keeps one-way mode globally, otherwise from the channel
                            ' record; a one-way channel then counts as fixed output.
                            If DEVINFO(m_DevType).OneWayGlobal Then
                                bSetFixedOutput = m_OneWayFlag
                            Else
                                bSetFixedOutput = dbChan.OneWayFlag
                            End If
                        End If

                        'secure on or off
                        If DEVINFO(m_DevType).HasSecurity(m_FeatSet, m_VersObj) Then
                            ' The system-wide security switch is read only for devices with
                            ' security. A failed read marks failure, and when security is off no
                            ' permission rows are shown at all.
                            If Not dbAccess.SecureSystem_GetUseSecurity(bUseSecurity) Then
                                bRetVal = False
                            Else
                                ' Source and destination permission rows are independent: a device
                                ' may have one, the other or both, and the insecure-call row
                                ' appears only under destination permissions.
                                If bUseSecurity Then

                                    'only show security permissions when device has security
                                    'and origin is not a line output
                                    If DEVINFO(m_DevType).SecureSource.HasFeature(m_FeatSet, m_VersObj) Then
                                        clbFrom.Items.Add(New clsItemForList(18, "Source Security Settings"))
                                        clbFrom.Items.Add(New clsItemForList(19, "Source Permissions"))
                                        m_SrcPermIndex = clbFrom.Items.Count - 1 'for changed flag
                                    End If

                                    'show dest permissions only if device has dest permissions property
                                    If DEVINFO(m_DevType).SecureDest.HasFeature(m_FeatSet, m_VersObj) Then
                                        clbFrom.Items.Add(New clsItemForList(20, "Destination Permissions"))
                                        m_DestPermIndex = clbFrom.Items.Count - 1 'for check flag

                                        'Show accept insecure call option only if permissions are shown
                                        'permissions are only shown/saved when the system is secure
                                        If DEVINFO(m_DevType).SecureAcceptInsecure.HasFeature(m_FeatSet, m_VersObj) Then
                                            clbFrom.Items.Add(New clsItemForList(157, "Destination Allow Insecure"))
                                        End If
                                    End If

                                End If
                            End If
                        End If

                        ' The channel mode row is shown only when the mode can be toggled one-way
                        ' but not through line-out toggling, and never for a line-output channel.
                        If (Not bSetLineOutput) AndAlso _
                        DEVINFO(m_DevType).AllowOneWayToggle(m_VersObj) AndAlso _
                        (Not DEVINFO(m_DevType).AllowLineOutToggle(m_FeatSet, m_VersObj)) Then
                            'show one way option for any from types
                            clbFrom.Items.Add(New clsItemForList(68, "Channel Mode"))
                        End If

                        ' A stored auto destination of neither zero length nor CURRENT_CODE_LENGTH
                        ' is not offered, so codes of another length are never copied; an empty
                        ' value can still be copied to clear the destination.
                        If DEVINFO(m_DevType).ChannelHasAutoDest(Me.m_ItemNum, m_FeatSet, m_VersObj) Then

                            sValue = dbChan.AutoDestination
                            If Len(sValue) = 0 Or Len(sValue) = CURRENT_CODE_LENGTH Then
                                clbFrom.Items.Add(New clsItemForList(1, "Auto Destination"))
                            End If

                            If DEVINFO(m_DevType).ChannelSecAutoDest.HasFeature(m_FeatSet, m_VersObj) Then
                                sValue = dbChan.SecAutoDestination
                                If Len(sValue) = 0 Or Len(sValue) = CURRENT_CODE_LENGTH Then
                                    clbFrom.Items.Add(New clsItemForList(2, "Sec Auto Destination"))
                                End If
                            End If
                        ElseIf m_FromHasSerial And m_FromUseHuntGroups Then
                            ' Without a per-channel auto destination, a serial source using hunt
                            ' groups offers its auto destinations only when the input read above
                            ' succeeded and the input is linked to the channel.
                            If (bForceCodec) AndAlso (dbInp IsNot Nothing) Then
                                clbFrom.Items.Add(New clsItemForList(79, "Auto Destinations"))
                            End If
                        End If

                        'check RBF access level according to serial rules...
                        If m_FromHasSerial Then
                            ' Access levels are offered for a serial source only when its input is
                            ' linked to the channel, using the same bForceCodec result.
                            If (bForceCodec) Then
                                clbFrom.Items.Add(New clsItemForList(65, "Access Levels"))
                            End If
                        End If

                        ' The codec row depends only on the device entry, not on the channel's
                        ' output style.
                        If DEVINFO(m_DevType).HasChannelCodec Then clbFrom.Items.Add(New clsItemForList(3, "Codec Type"))

                        ' Ring tone is hidden for a fixed-output channel, since it has no ringing
                        ' input side.
                        If Not bSetFixedOutput AndAlso DEVINFO(m_DevType).RingTones.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(180, "Ring Tone"))

                        ' Call forward busy follows the same length rule as auto destination:
                        ' blank or exactly CURRENT_CODE_LENGTH characters.
                        If DEVINFO(m_DevType).HasChannelFwdBusy Then
                            sValue = dbChan.FwdBusy
                            If Len(sValue) = 0 Or Len(sValue) = CURRENT_CODE_LENGTH Then
                                clbFrom.Items.Add(New clsItemForList(4, "Call Fwd Busy"))
                            End If
                        End If

                        ' The forward target is filtered by length, but the ring count row is
                        ' added whenever the no-answer feature is present.
                        If DEVINFO(m_DevType).ChannelFwdNoAnswer.HasFeature(m_FeatSet, m_VersObj) Then
                            sValue = dbChan.FwdNoAnswer
                            If Len(sValue) = 0 Or Len(sValue) = CURRENT_CODE_LENGTH Then
                                clbFrom.Items.Add(New clsItemForList(5, "Call Fwd No Answer"))
                            End If
                            clbFrom.Items.Add(New clsItemForList(6, "Num Rings"))
                        End If

                        If DEVINFO(m_DevType).ChannelNoFwdTimeout.HasFeature(m_FeatSet, m_VersObj) _
                        Then clbFrom.Items.Add(New clsItemForList(168, "No Fwd Ring Timeout"))
                        If DEVINFO(m_DevType).ChannelAutoDTMF.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(109, "Auto DTMF"))

                        ' A source with the VPH flag uses its own pair of timer ids, 200 and 201,
                        ' instead of 16 and 17, even though the captions match; the destination
                        ' side tells the pairs apart by id.
                        If m_FromHasVPH Then
                            clbFrom.Items.Add(New clsItemForList(200, "Idle Timeout"))
                            clbFrom.Items.Add(New clsItemForList(201, "Max Call Timer"))
                        ElseIf DEVINFO(m_DevType).ChannelTimers.HasFeature(m_VersObj) Then
                            clbFrom.Items.Add(New clsItemForList(16, "Idle Timeout"))
                            clbFrom.Items.Add(New clsItemForList(17, "Max Call Timer"))
                        End If

                        ' With a global page volume the per-channel volumes are captioned as call
                        ' volumes, to keep them apart from the separate page output volume row.
                        bGlobalPageVol = DEVINFO(m_DevType).GlobalPageVol.HasFeature(m_FeatSet, m_VersObj)

                        ' Input volume is hidden for fixed output; the id stays 7 whichever
                        ' caption is used.
                        If (Not bSetFixedOutput) AndAlso DEVINFO(m_DevType).HasVolume(m_FeatSet, m_VersObj, DeviceEnums.VolumeTypes.RecVol) Then
                            If bGlobalPageVol Then
                                clbFrom.Items.Add(New clsItemForList(7, "Call Input Volume"))
                            Else
                                clbFrom.Items.Add(New clsItemForList(7, "Audio Input Volume"))
                            End If
                        End If

                        ' Output volume is offered for VPH sources even without the transmit
                        ' volume feature; VPH sources use id 202 and others id 8.
                        If m_FromHasVPH OrElse _
                        DEVINFO(m_DevType).HasVolume(m_FeatSet, m_VersObj, DeviceEnums.VolumeTypes.XmtVol) Then
                            If m_FromHasVPH Then
                                If bGlobalPageVol Then
                                    clbFrom.Items.Add(New clsItemForList(202, "Call Output Volume"))
                                Else
                                    clbFrom.Items.Add(New clsItemForList(202, "Output Volume"))
                                End If
                            Else
                                If bGlobalPageVol Then
                                    clbFrom.Items.Add(New clsItemForList(8, "Call Output Volume"))
                                Else
                                    clbFrom.Items.Add(New clsItemForList(8, "Audio Output Volume"))
                                End If
                            End If
                        End If
                        ' Page output volume depends only on the device's page volume support,
                        ' independent of the channel's output style.
                        If DEVINFO(m_DevType).HasVolume(m_FeatSet, m_VersObj, DeviceEnums.VolumeTypes.PageVol) _
                        Then clbFrom.Items.Add(New clsItemForList(162, "Page Output Volume"))

                        ' External input volume is hidden for fixed output channels, while
                        ' external output volume below is not.
                        If (Not bSetFixedOutput) AndAlso DEVINFO(m_DevType).HasVolume(m_FeatSet, m_VersObj, DeviceEnums.VolumeTypes.ExtRecVol) _
                        Then clbFrom.Items.Add(New clsItemForList(166, "External Input Volume"))
                        If DEVINFO(m_DevType).HasVolume(m_FeatSet, m_VersObj, DeviceEnums.VolumeTypes.ExtXmtVol) _
                        Then clbFrom.Items.Add(New clsItemForList(167, "External Output Volume"))

                        ' Stealth settings are hidden only for line output channels, not for fixed
                        ' output.
                        If (Not bSetLineOutput) AndAlso DEVINFO(m_DevType).AllowStealthMode(m_FeatSet, m_VersObj) _
                        Then clbFrom.Items.Add(New clsItemForList(184, "Stealth Settings"))

                        ' VOX is offered purely from the device entry.
                        If DEVINFO(m_DevType).HasChannelVOX Then clbFrom.Items.Add(New clsItemForList(9, "Use VOX"))

                        'check for pre-announce item
                        bForceGM = False
                        ' Non-serial sources get pre-announce whenever the feature exists; serial
                        ' sources need a resolved card whose port has an input, using the card
                        ' port still held in iValue.
                        If DEVINFO(m_DevType).ChannelPreAnnounce.HasFeature(m_VersObj) Then
                            If (Not m_FromHasSerial) Then
                                bForceGM = True
                            ElseIf (dbCardItem IsNot Nothing) Then
                                If dbCardItem.HasInput(iValue) _
                                Then bForceGM = True
                            End If
                        End If
                        ' The caption changes for serial sources, but both use id 10.
                        If (bForceGM) Then
                            If m_FromHasSerial Then
                                clbFrom.Items.Add(New clsItemForList(10, "Handsfree Pre-Announce"))
                            Else
                                clbFrom.Items.Add(New clsItemForList(10, "Pre-Announce Tone"))
                            End If
                        End If

                        ' Privacy tone follows the same serial rule as pre-announce, and is also
                        ' hidden for fixed output channels.
                        bForceGM = False
                        If (Not bSetFixedOutput) AndAlso DEVINFO(m_DevType).HasChannelPrivacyTone Then 'there are no serials to be a private card to select/deselect, so value doesn't matter if no serials
                            If Not m_FromHasSerial Then
                                bForceGM = True
                            ElseIf (dbCardItem IsNot Nothing) Then
                                If dbCardItem.HasInput(iValue) _
                                Then bForceGM = True
                            End If
                        End If
                        If (bForceGM) Then clbFrom.Items.Add(New clsItemForList(11, "Privacy Tone"))


                        ' Serial sources never get the plain auto-answer row; only non-serial
                        ' sources with the auto-answer feature do.
                        If (m_FromHasSerial) Then
                            'here bForceCodec is saying network paging is enabled
                            If (bForceCodec) And bHasGM Then
                                clbFrom.Items.Add(New clsItemForList(78, "Auto Ans / Voice Ann"))
                            End If
                            'check autoanswer independently when not using serial port levels
                        ElseIf DEVINFO(m_DevType).ChannelAutoAnswer.HasFeature(m_VersObj) Then
                            clbFrom.Items.Add(New clsItemForList(123, "Auto Answer"))
                        End If

                        ' Aux input depends only on the feature; ringback and incomplete-call
                        ' messages are hidden for fixed output channels.
                        If DEVINFO(m_DevType).ChannelAuxInput.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(14, "Aux Input Enabled"))
                        If (Not bSetFixedOutput) AndAlso DEVINFO(m_DevType).ChannelRingbackTone.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(12, "Ringback Alert Tone"))
                        If (Not bSetFixedOutput) AndAlso DEVINFO(m_DevType).ChannelIncompleteMsg.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(13, "Incomplete Call Msg"))

                        ' Analog failover depends on the feature set and version only.
                        If DEVINFO(m_DevType).AllowSIPAnalogFailover(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(159, "Analog Failover"))

                        If m_FromHasSerial Then
                            ' For serial sources, speaker supervision comes from the card type
                            ' rather than the device entry; input wiring is added only when the
                            ' port's input is linked to the channel.
                            If (dbCardItem IsNot Nothing) AndAlso dbCardItem.IsSupervised Then
                                clbFrom.Items.Add(New clsItemForList(67, "Supervise Speaker Wiring"))

                                If bForceCodec Then clbFrom.Items.Add(New clsItemForList(66, "Supervise Input Wiring"))

                            End If

                        ElseIf DEVINFO(m_DevType).HasSpkrSupervision(m_FeatSet, m_VersObj) Then
                            ' Non-serial speaker supervision is always offered when supported; its
                            ' detail rows appear only when the source channel is supervised and
                            ' line supervision is available.
                            clbFrom.Items.Add(New clsItemForList(67, "Supervise Speaker Wiring"))

                            If dbChan.Supervised Then
                                If DEVINFO(m_DevType).LineSuper_Main.HasFeature(m_FeatSet, m_VersObj) Then
                                    clbFrom.Items.Add(New clsItemForList(136, "Supervision Dial Code"))
                                    clbFrom.Items.Add(New clsItemForList(137, "Supervision Syslog Msg"))

                                    ' Self-testing devices offer a test time, others an interval;
                                    ' the two never appear together.
                                    If DEVINFO(m_DevType).LineSuper_Self.HasFeature(m_FeatSet, m_VersObj) Then
                                        clbFrom.Items.Add(New clsItemForList(176, "Supervision Test Time"))
                                    Else
                                        clbFrom.Items.Add(New clsItemForList(138, "Supervision Interval"))
                                    End If
                                End If
                            End If
                        End If

                        ' Each of these rows depends only on the device entry and feature checks.
                        If DEVINFO(m_DevType).ChannelDisableSpeaker.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(125, "Disable Internal Spkr"))
                        If DEVINFO(m_DevType).HasChannelDNDOverride Then clbFrom.Items.Add(New clsItemForList(15, "DND Override Level"))

                        If DEVINFO(m_DevType).ChannelDTMFTone.HasFeature(m_FeatSet, m_VersObj) _
                        Then clbFrom.Items.Add(New clsItemForList(181, "Replay DTMF Tones"))

                        If DEVINFO(m_DevType).DisableCallQueue.HasFeature(m_FeatSet, m_VersObj) _
                        Then clbFrom.Items.Add(New clsItemForList(196, "Call Queueing"))

                        If DEVINFO(m_DevType).SecondarySpeaker.HasFeature(m_FeatSet, m_VersObj) _
                        Then clbFrom.Items.Add(New clsItemForList(199, "Secondary Speaker"))

                        ' The VPH control rows use ids 203 to 205, apart from the SIP control rows
                        ' with the same captions, ids 192 to 194.
                        If (m_FromHasVPH) Then
                            clbFrom.Items.Add(New clsItemForList(203, "Access Passcode"))
                            clbFrom.Items.Add(New clsItemForList(204, "DTMF Key Timeouts"))
                            clbFrom.Items.Add(New clsItemForList(205, "DTMF Control Keys"))
                        End If

                        ' Caller ID and audio status rows depend on feature checks only.
                        If DEVINFO(m_DevType).AllowCallStatusEndPoint(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(183, "Caller ID Status Settings"))
                        If DEVINFO(m_DevType).AudioStatus.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(195, "Audio Status Settings"))

                        'checks for tone volume
                        RInfo = m_FeatSet.GetFeatRangeInfo(DeviceEnums.FeatureTypes.VolOffset_RingTone)
                        ' Each tone volume row appears only when the feature set gives a range for
                        ' it and that range passes ValidRange; a missing range info object simply
                        ' hides the row.
                        If RInfo IsNot Nothing AndAlso RInfo.ValidRange() Then
                            clbFrom.Items.Add(New clsItemForList(186, "Ring Tone Volume"))
                        End If

                        RInfo = m_FeatSet.GetFeatRangeInfo(DeviceEnums.FeatureTypes.VolOffset_Ringback)
                        If RInfo IsNot Nothing AndAlso RInfo.ValidRange() Then
                            clbFrom.Items.Add(New clsItemForList(187, "Ringback Tone Volume"))
                        End If

                        RInfo = m_FeatSet.GetFeatRangeInfo(DeviceEnums.FeatureTypes.VolOffset_Privacy)
                        If RInfo IsNot Nothing AndAlso RInfo.ValidRange() Then
                            clbFrom.Items.Add(New clsItemForList(188, "Privacy Tone Volume"))
                        End If

                        RInfo = m_FeatSet.GetFeatRangeInfo(DeviceEnums.FeatureTypes.VolOffset_PreAnn)
                        If RInfo IsNot Nothing AndAlso RInfo.ValidRange() Then
                            clbFrom.Items.Add(New clsItemForList(189, "Pre-Announce Volume"))
                        End If

                        'check for group membership
                        bForceGM = False
                        ' Group membership needs, for serial sources, a resolved card that reports
                        ' group memberships on this card port.
                        If DEVINFO(m_DevType).GroupMembers.HasFeature(m_VersObj) Then
                            If (Not m_FromHasSerial) Then
                                bForceGM = True
                            ElseIf (dbCardItem IsNot Nothing) Then
                                If dbCardItem.HasGroupMems(iValue) _
                                Then bForceGM = True
                            End If
                        End If
                        If (bForceGM) Then clbFrom.Items.Add(New clsItemForList(70, "Group Membership"))

                    End If

                Case CopyTypes.CopyInputSingle
                    Me.Text = "Copy Input Settings"
                    clbFrom.Visible = True 'vertical oriented list

                    ' The input type is worked out from the config style, the input configuration
                    ' and the item number; it decides which functions are standard for this port.
                    eInStyle = DEVINFO(m_DevType).InputStyle
                    eInType = DeviceInfo.GetInputType(m_DevType, m_FromConfigStyle, m_InputConfig, m_ItemNum)

                    ' An Unknown input type fails the fill without reading the input.
                    If (eInType = DeviceEnums.InputTypes.Unknown) Then
                        ' An Unknown input type fails the fill before the input record is read.
                        bRetVal = False
                    ElseIf Not dbAccess.Inputs_GetItem(dbInp, Me.m_MacNum, m_BaseIndex, m_ItemNum) Then
                        bRetVal = False
                    Else

                        'check to see if the function is compatible with the target port
                        'first get the input function...
                        iValue = dbInp.InputFunction
                        ' A function code outside the standard set for this input type adds no
                        ' rows and leaves the return value True, so the list is simply empty.
                        If DeviceInfo.GetStndInputFunctions(m_DevType, eInType, m_FeatSet).Contains(iValue) Then
                            ' The function's description is shown in the extra label so the user
                            ' can see which function the source input has.
                            sValue = DeviceInfo.GetInputFunctionDesc(eInStyle, iValue)

                            If Not String.IsNullOrWhiteSpace(sValue) Then
                                lblExtra.Text = sValue
                                lblExtra.Visible = True
                            End If

                            'if the source is serial-based, must check if inputid needs to be copied
                            If m_FromHasSerial Then

                                ' For a serial source the input's own settings are copied only
                                ' when it can be detached and is not auto-linked; a linked input
                                ' takes its behaviour from the channel. Non-serial sources always
                                ' use their input settings.
                                If DEVINFO(m_DevType).CanDetachInputs.HasFeature(m_VersObj) Then
                                    bUsingInputID = (dbInp.IsAutoLinked = False)
                                Else
                                    bUsingInputID = False
                                End If

                            Else
                                bUsingInputID = True
                            End If

                            ' Every row from here to the end of the input case depends on
                            ' bUsingInputID, so a linked serial input lists nothing.
                            If bUsingInputID Then

                                'other items are added based on type
                                If (eInType = DeviceEnums.InputTypes.Normal) Then
                                    ' The input function row is offered only for inputs of the
                                    ' Normal type.
                                    clbFrom.Items.Add(New clsItemForList(56, "Input Function"))
                                End If

                                ' Channel mapping applies only to serial sources whose function
                                ' allows a channel.
                                If m_FromHasSerial AndAlso (DeviceInfo.InputFuncAllowsChannel(iValue)) Then
                                    clbFrom.Items.Add(New clsItemForList(64, "Channel Mapping"))
                                End If

                                'if the src/dest devices choose auto destination options, then
                                'the channel auto dest will prevail in the actual item it is sent to, and the input option will be ignored
                                'the input auto destination is only sent to a device that supports direct input page dial codes
                                If Not m_FromUseHuntGroups AndAlso DeviceInfo.InputFuncAllowsAutoDest(Me.m_FromConfigStyle, iValue) Then
                                    clbFrom.Items.Add(New clsItemForList(57, "Auto Destination")) 'supports both in this case
                                    clbFrom.Items.Add(New clsItemForList(58, "Sec Auto Destination")) 'supports both in this case
                                    If DEVINFO(m_DevType).SIPSettings.HasFeature(m_VersObj) Then 'supports both in this case
                                        clbFrom.Items.Add(New clsItemForList(59, "SIP Auto Destination")) 'supports both in this case
                                        clbFrom.Items.Add(New clsItemForList(60, "SIP Sec Auto Destination")) 'supports both in this case
                                    End If
                                End If

                                ' The SIP forward request row needs SIP support, the forward
                                ' request feature and a function that allows it.
                                If (DEVINFO(m_DevType).SIPSettings.HasFeature(m_VersObj)) Then
                                    If DEVINFO(m_DevType).Inputs_SIPFwdRequest.HasFeature(m_FeatSet, m_VersObj) Then
                                        If (DeviceInfo.InputFuncAllowsSIPFwdRequest(m_FromConfigStyle, iValue)) _
                                        Then clbFrom.Items.Add(New clsItemForList(207, "SIP Forward Request"))
                                    End If
                                End If

                                ' Each remaining row depends on the function code held in iValue;
                                ' codes 8, 12, 18, 21 and 22 each add their own fixed set of rows.
                                If DeviceInfo.InputFuncAllowsActivateOn(iValue) Then clbFrom.Items.Add(New clsItemForList(63, "Activate On"))

                                If iValue = 8 Then
                                    clbFrom.Items.Add(New clsItemForList(61, "Destination Dial Code")) 'supports both in this case
                                    clbFrom.Items.Add(New clsItemForList(62, "Syslog Message")) 'supports both in this case
                                End If

                                ' Code 12 adds the audio groups row only when the box has at least
                                ' one audio group.
                                If iValue = 12 Then
                                    If dbAccess.Groups_GetNumAudio(Me.m_MacNum) > 0 Then
                                        clbFrom.Items.Add(New clsItemForList(73, "Audio Groups"))
                                    End If
                                End If

                                ' Access levels depend on both the serial flag and the function
                                ' code.
                                If (DeviceInfo.InputFuncAllowsAccessLevel(m_FromHasSerial, iValue)) _
                                Then clbFrom.Items.Add(New clsItemForList(65, "Access Levels"))

                                ' The strobe group row follows the function check, while duration
                                ' and cancel rows are tied to code 18 alone.
                                If DeviceInfo.InputFuncAllowsStrobeGroup(iValue) Then clbFrom.Items.Add(New clsItemForList(177, "Strobe Group"))
                                If iValue = 18 Then
                                    clbFrom.Items.Add(New clsItemForList(178, "Strobe Duration"))
                                    clbFrom.Items.Add(New clsItemForList(179, "Allow Cancel"))
                                End If
                                If iValue = 21 Then
                                    clbFrom.Items.Add(New clsItemForList(213, "Priority Threshold"))
                                    clbFrom.Items.Add(New clsItemForList(214, "Timed Duration"))
                                    clbFrom.Items.Add(New clsItemForList(215, "Active Notification"))
                                End If
                                If iValue = 22 Then
                                    clbFrom.Items.Add(New clsItemForList(217, "Server Address"))
                                    clbFrom.Items.Add(New clsItemForList(218, "Server Playlist"))
                                    clbFrom.Items.Add(New clsItemForList(219, "Protocol Settings"))
                                    clbFrom.Items.Add(New clsItemForList(220, "API Token"))
                                End If

                                ' dbCardItem was found during the card lookup before the main
                                ' Select, so a supervised card adds the input wiring row here too.
                                If m_FromHasSerial AndAlso (dbCardItem IsNot Nothing) AndAlso dbCardItem.IsSupervised Then
                                    clbFrom.Items.Add(New clsItemForList(66, "Supervise Input Wiring"))
                                End If

                                ' Ignore-on-boot and delay rows each need both the device feature
                                ' and a function that allows them.
                                If DEVINFO(m_DevType).Inputs_IgnoreBoot.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                                DeviceInfo.InputFuncAllowsIgnoreBoot(iValue) Then clbFrom.Items.Add(New clsItemForList(212, "Ignore On Boot"))

                                If DEVINFO(m_DevType).Inputs_ValidityDelay.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                                DeviceInfo.InputFuncAllowsValidityDelay(iValue) Then clbFrom.Items.Add(New clsItemForList(211, "Delay Activation"))

                            End If 'If bUsingInputID Then
                        End If

                    End If

                Case CopyTypes.CopyInputConfig
                    Me.Text = "Copy Input Channel Configuration"
                    clbFrom.Visible = True 'vertical oriented list

                    ' The configuration must be a defined enum value other than Unknown; otherwise
                    ' nothing is listed and the return value stays True.
                    If [Enum].IsDefined(GetType(DeviceEnums.InputConfigs), m_InputConfig) AndAlso _
                    (m_InputConfig <> DeviceEnums.InputConfigs.Unknown) Then

                        'always add input config, if config is known
                        bSupervise = DEVINFO(m_DevType).HasInputChannelSupervision(m_FeatSet, m_VersObj)
                        ' The full configuration row is pre-checked only when no supervision row
                        ' follows, so a single row copies without user action.
                        clbFrom.Items.Add(New clsItemForList(197, "Full Input Configuration"), Not bSupervise)

                        If bSupervise Then
                            clbFrom.Items.Add(New clsItemForList(198, "Input Supervision Settings"))
                        End If

                        ' The description shown is the configuration's text from
                        ' GetInputConfigDesc, placed in the extra label.
                        sValue = DeviceInfo.GetInputConfigDesc(m_InputConfig, False)
                        If Not String.IsNullOrWhiteSpace(sValue) Then
                            lblExtra.Text = sValue
                            lblExtra.Visible = True
                        End If
                    End If

                Case CopyTypes.CopySIPMain
                    Me.Text = "Copy SIP Settings"
                    clbFrom.Visible = True  'horizontal oriented list

                    bForceGM = False
                    ' The transport row is gated by bForceGM. A TLS-in/TLS-out transport needs the
                    ' TLS feature; any other defined transport always qualifies, and an undefined
                    ' stored value adds nothing.
                    If DEVINFO(m_DevType).SIPTransportAllowed(m_FeatSet, m_VersObj) Then
                        If Not dbAccess.Properties_GetItem(dbProps, Me.m_MacNum) Then
                            bRetVal = False
                        ElseIf [Enum].IsDefined(GetType(DeviceEnums.SIPTransports), dbProps.SIPTransport) Then
                            ' Validate certificate only makes sense with TLS, so it is added only
                            ' alongside a TLS transport row.
                            If dbProps.SIPTransport = DeviceEnums.SIPTransports.TlsInTlsOut Then
                                bForceGM = DEVINFO(m_DevType).SIP_TLSTransport.HasFeature(m_FeatSet, m_VersObj)
                            Else
                                bForceGM = True
                            End If
                            If (bForceGM) Then
                                clbFrom.Items.Add(New clsItemForList(143, "SIP Transport"))
                                If dbProps.SIPTransport = DeviceEnums.SIPTransports.TlsInTlsOut Then
                                    clbFrom.Items.Add(New clsItemForList(165, "Validate Certificate"))
                                End If
                            End If
                        End If
                    End If

                    ' SIP call forward is listed from the feature alone, before the channel record
                    ' is read.
                    If (DEVINFO(m_DevType).SIPIntercomFwd.HasFeature(m_FeatSet, m_VersObj)) Then
                        clbFrom.Items.Add(New clsItemForList(210, "SIP Call Forward"))
                    End If

                    ' The SIP channel record is read for m_ItemNum, which may be the trunk
                    ' sentinel; a failed read skips every remaining SIP row.
                    If Not dbAccess.SIPChannels_GetItem(dbSIPChan, m_MacNum, m_ItemNum) Then
                        bRetVal = False
                    Else

                        ' Authentication name, secret, servers and SIP port are always offered for
                        ' a readable SIP channel.
                        clbFrom.Items.Add(New clsItemForList(40, "Authentication Name"))
                        clbFrom.Items.Add(New clsItemForList(41, "Secret"))

                        If DEVINFO(m_DevType).SIPRegVals.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(42, "Realm"))

                        clbFrom.Items.Add(New clsItemForList(43, "SIP Servers"))

                        'if a proxy address is specified, then there's a registration step
                        If IsDefinedAddress(dbSIPChan.ProxyAddress) Then
                            ' Register and DNS SRV rows appear only when the source has a defined
                            ' proxy address, since without one there is no registration step to
                            ' copy.
                            clbFrom.Items.Add(New clsItemForList(44, "Register"))

                            If DEVINFO(m_DevType).SIPBackups.HasFeature(m_VersObj) Then
                                clbFrom.Items.Add(New clsItemForList(45, "DNS SRV"))
                            End If
                        End If

                        ' SRTP depends on the feature set and version only.
                        If DEVINFO(m_DevType).SIP_SRTP.HasFeature(m_FeatSet, m_VersObj) Then
                            clbFrom.Items.Add(New clsItemForList(164, "SRTP and Encryption"))
                        End If

                        If DEVINFO(m_DevType).SIPBusyVals.HasFeature(m_VersObj) Then
                            clbFrom.Items.Add(New clsItemForList(103, "Busy Message"))

                            'special case for SIP trunk vs. non-trunk settings
                            If (Not bShowTrunkNumGroup) Or (eSIPLevel = DeviceEnums.SIPLevels.Basic) Then
                                ' Trunk sources hide call forward busy unless the SIP level is
                                ' Basic.
                                clbFrom.Items.Add(New clsItemForList(104, "Call Fwd Busy"))
                            End If
                        End If

                        If DEVINFO(m_DevType).SIPRingTimeout.HasFeature(m_FeatSet, m_VersObj) Then
                            clbFrom.Items.Add(New clsItemForList(169, "Ring Timeout"))
                        End If

                        If DEVINFO(m_DevType).SIPVolumes.HasFeature(m_FeatSet, m_VersObj) Then
                            ' Output-only SIP devices offer the output volume but not the input
                            ' volume.
                            If Not DEVINFO(m_DevType).SIPOutputOnly Then
                                clbFrom.Items.Add(New clsItemForList(172, "Input Volume"))
                            End If

                            clbFrom.Items.Add(New clsItemForList(173, "Output Volume"))

                        End If

                        If DEVINFO(m_DevType).SIPRegVals.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(46, "Outbound Proxy and Port"))

                        ' Keep-alive and options timers come as a pair.
                        If DEVINFO(m_DevType).SIPOptTimers.HasFeature(m_VersObj) Then
                            clbFrom.Items.Add(New clsItemForList(102, "Keep Alive Timer"))
                            clbFrom.Items.Add(New clsItemForList(101, "Options Timer"))
                        End If
                        clbFrom.Items.Add(New clsItemForList(47, "SIP Port"))

                        'special case for SIP trunk vs. non-trunk settings
                        If ((Not bShowTrunkNumGroup) Or (eSIPLevel = DeviceEnums.SIPLevels.Basic)) AndAlso _
                        DEVINFO(m_DevType).SIPCtrlTimers.HasFeature(m_VersObj) Then
                            ' The call timers follow the same trunk rule as call forward busy:
                            ' hidden for trunks unless the level is Basic.
                            clbFrom.Items.Add(New clsItemForList(48, "Idle Timeout"))
                            clbFrom.Items.Add(New clsItemForList(49, "Max Call Timer"))
                        End If

                        ' Video devices copy a port range row with id 82 instead of the single
                        ' port row with id 81.
                        If DEVINFO(m_DevType).HasVideo Then
                            clbFrom.Items.Add(New clsItemForList(82, "RTP Ports"))
                        Else
                            clbFrom.Items.Add(New clsItemForList(81, "RTP Port"))
                        End If

                        ' Only the Basic and Advanced levels add more rows; any other level stops
                        ' here.
                        Select Case eSIPLevel
                            Case DeviceEnums.SIPLevels.Basic

                                If DEVINFO(m_DevType).HasVideo Then
                                    clbFrom.Items.Add(New clsItemForList(80, "RTP Video Payload"))
                                End If

                                ' Night ring is offered at the Basic level only for non-trunk
                                ' sources.
                                If (Not bShowTrunkNumGroup) AndAlso DEVINFO(m_DevType).HasSIPNightRing(m_FeatSet, m_VersObj) Then
                                    clbFrom.Items.Add(New clsItemForList(52, "Night Ring Settings"))
                                End If

                                If DEVINFO(m_DevType).StrobeAdvanced.HasFeature(m_VersObj) Then
                                    clbFrom.Items.Add(New clsItemForList(94, "Strobe Group Data"))
                                End If

                                If DEVINFO(m_DevType).UseSIPAutoDest(m_FeatSet, m_VersObj, eUPIPageMode) Then
                                    ' A trunk with the multi-destination feature offers two
                                    ' channel auto destinations reusing ids 50 and 51, which
                                    ' otherwise mean primary and secondary auto destination.
                                    If (bShowTrunkNumGroup) AndAlso _
                                    DEVINFO(m_DevType).SIPTrunkMultiDest.HasFeature(m_FeatSet, m_VersObj) Then
                                        clbFrom.Items.Add(New clsItemForList(50, "VIP Channel 1 Auto Dest"))
                                        clbFrom.Items.Add(New clsItemForList(51, "VIP Channel 2 Auto Dest"))
                                    Else
                                        clbFrom.Items.Add(New clsItemForList(50, "Auto Destination"))

                                        If DEVINFO(m_DevType).SIPSecAutoDest.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(51, "Sec Auto Destination"))
                                    End If
                                End If

                                If DEVINFO(m_DevType).SIPRelayTone.HasFeature(m_VersObj) AndAlso _
                                DEVINFO(m_DevType).SplitDoorUnlock Then clbFrom.Items.Add(New clsItemForList(72, "Relay Activation Key"))

                                If DEVINFO(m_DevType).SIPPreAnnBasic.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(53, "Pre-Announce Tone"))

                                ' Secondary dial tone applies only to trunks with the dial code
                                ' feature, and only when the device has no source security or the
                                ' system's security switch is off. A failed security read marks
                                ' failure.
                                bForceGM = False
                                If bShowTrunkNumGroup AndAlso DEVINFO(m_DevType).SIPTrunkDialCode.HasFeature(m_FeatSet, m_VersObj) Then
                                    If Not DEVINFO(m_DevType).SecureSource.HasFeature(m_FeatSet, m_VersObj) Then
                                        bForceGM = True
                                    ElseIf Not dbAccess.SecureSystem_GetUseSecurity(bUseSecurity) Then
                                        bRetVal = False
                                    Else
                                        If Not bUseSecurity Then bForceGM = True
                                    End If
                                End If
                                If bForceGM Then
                                    clbFrom.Items.Add(New clsItemForList(152, "Secondary Dial Tone"))
                                End If

                                ' The priority row keeps id 151 but is captioned by trunk or
                                ' non-trunk source.
                                If DEVINFO(m_DevType).SIPCallPriority.HasFeature(m_FeatSet, m_VersObj) Then
                                    If bShowTrunkNumGroup Then
                                        clbFrom.Items.Add(New clsItemForList(151, "Call Priority"))
                                    Else
                                        clbFrom.Items.Add(New clsItemForList(151, "Channel Priority"))
                                    End If
                                End If

                                ' The SIP control rows use ids 192 to 194.
                                If DEVINFO(m_DevType).SIPControl.HasFeature(m_VersObj) Then
                                    clbFrom.Items.Add(New clsItemForList(192, "Access Passcode"))
                                    clbFrom.Items.Add(New clsItemForList(193, "DTMF Key Timeouts"))
                                    clbFrom.Items.Add(New clsItemForList(194, "DTMF Control Keys"))
                                End If

                            Case DeviceEnums.SIPLevels.Advanced
                                ' At the Advanced level these rows are listed only for non-trunk
                                ' sources; they read the extension with index 1 under this
                                ' identity.
                                If Not bShowTrunkNumGroup Then 'only for transfer with an in-ic item source
                                    clbFrom.Items.Add(New clsItemForList(52, "Night Ring"))
                                    ' A failed extension read marks failure and skips pre-announce
                                    ' and store-and-play, but the dynamic group and audio group
                                    ' rows below are still added.
                                    If Not dbAccess.SIPExtensions_GetItem(dbSIPExt, m_MacNum, m_ItemNum, 1) Then
                                        bRetVal = False

                                    ElseIf Not dbSIPExt.NightRing Then
                                        clbFrom.Items.Add(New clsItemForList(53, "Pre-Announce Tone"))

                                        ' Pre-announce and store-and-play are offered only when
                                        ' night ring is off; store-and-play also needs
                                        ' MaxStorePlay to be 0.
                                        If DEVINFO(m_DevType).MaxStorePlay = 0 Then
                                            clbFrom.Items.Add(New clsItemForList(69, "Store and Play"))    'Store and Play - auto addded to list
                                        End If
                                    End If

                                    If (DEVINFO(m_DevType).SIPAskGroup.HasFeature(m_VersObj)) Then clbFrom.Items.Add(New clsItemForList(105, "Dynamic Group Entry"))

                                    If dbAccess.Groups_GetNumAudio(Me.m_MacNum) > 0 Then clbFrom.Items.Add(New clsItemForList(55, "Audio Groups"))

                                End If
                        End Select

                    End If

                Case CopyTypes.CopySIPExt 'SIP extension
                    Me.Text = "Copy SIP Extension"
                    clbFrom.Visible = True  'horizontal oriented list

                    ' Extensions are listed only at SIP level Advanced. At any other level the list
                    ' stays empty and the return value stays True.
                    If eSIPLevel = DeviceEnums.SIPLevels.Advanced Then
                        ' The extension is read under the trunk channel using m_ItemNum as the
                        ' extension index; its id is then appended to the header.
                        If Not dbAccess.SIPExtensions_GetItem(dbSIPExt, m_MacNum, SIP_TRUNK_CHANNEL, m_ItemNum) Then
                            bRetVal = False
                        Else
                            lblFrom.Text &= " : Ext " & dbSIPExt.ExtensionID
                            If (DEVINFO(m_DevType).SIPBusyVals.HasFeature(m_VersObj)) Then clbFrom.Items.Add(New clsItemForList(104, "Call Fwd Busy"))

                            clbFrom.Items.Add(New clsItemForList(52, "Night Ring"))

                            'if night ring is not checked, then add preannounce
                            If Not dbSIPExt.NightRing Then
                                ' Same rule as the Advanced identity: pre-announce only without
                                ' night ring, store-and-play only when MaxStorePlay is 0 as well.
                                clbFrom.Items.Add(New clsItemForList(53, "Pre-Announce Tone"))

                                If DEVINFO(m_DevType).MaxStorePlay = 0 Then
                                    clbFrom.Items.Add(New clsItemForList(69, "Store and Play"))
                                End If
                            End If

                            ' The extension timers use the same ids 48 and 49 as the SIP identity
                            ' timers.
                            If (DEVINFO(m_DevType).SIPCtrlTimers.HasFeature(m_VersObj)) Then
                                clbFrom.Items.Add(New clsItemForList(48, "Idle Timeout"))
                                clbFrom.Items.Add(New clsItemForList(49, "Max Call Timer"))
                            End If

                            If (DEVINFO(m_DevType).SIPAskGroup.HasFeature(m_VersObj)) Then clbFrom.Items.Add(New clsItemForList(105, "Dynamic Group Entry"))
                            If dbAccess.Groups_GetNumAudio(Me.m_MacNum) > 0 Then clbFrom.Items.Add(New clsItemForList(55, "Audio Groups"))

                        End If
                    End If

                Case CopyTypes.CopyFlasher
                    Me.Text = "Copy Flasher Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    ' The flash style decides whether audio and text flasher rows can apply.
                    eFlashStyle = DEVINFO(m_DevType).FlashStyle
                    ' A failed flasher read marks failure and adds no flasher rows.
                    If Not dbAccess.Flashers_GetItem(dbFlash, m_MacNum, m_ItemNum) Then
                        bRetVal = False
                    Else

                        ' Flash-on-calls needs a style that can flash on audio as well as the
                        ' feature.
                        If DeviceInfo.CanFlashAudio(eFlashStyle) Then
                            If DEVINFO(m_DevType).FlashOnCalls.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(175, "Flash On Calls"))
                        End If

                        ' When the device has no flasher groups, bUseICTime keeps its initial
                        ' False, so the audio and text rows are still checked below.
                        If DEVINFO(m_DevType).FlashGroups.HasFeature(m_VersObj) Then
                            bUseICTime = dbFlash.UseGroups() '(RE-USE OK BECAUSE THE TEST IS ABOUT TYPE - SO BOOLEAN SAFE)
                            clbFrom.Items.Add(New clsItemForList(110, "Flasher Groups Option"))
                        End If

                        ' A flasher that uses groups hides its audio and text rows, since those
                        ' settings do not apply to it.
                        If Not bUseICTime Then
                            If DeviceInfo.CanFlashAudio(eFlashStyle) Then
                                clbFrom.Items.Add(New clsItemForList(74, "Flasher Audio Settings"))
                            End If

                            If DeviceInfo.CanFlashText(eFlashStyle) Then
                                clbFrom.Items.Add(New clsItemForList(75, "Flasher Text Settings"))
                            End If

                        End If
                    End If

                Case CopyTypes.CopyHwOptions

                    Me.Text = "Copy Device Options"
                    clbFrom.Visible = True 'horizontal oriented list

                    ' The option list is built from the device and feature data, with
                    ' m_NumChannels passed through; Nothing or an empty list adds no rows.
                    HwOptList = DEVINFO.GetHardwareOptions(m_MacNum, m_DevType, m_FeatSet, m_VersObj, m_NumChannels)
                    If HwOptList IsNot Nothing Then
                        If HwOptList.Count > 0 Then
                            For Each nItem As Integer In HwOptList
                                sIDName = ""
                                eItem = 0
                                ' Codes 1 to 4 map to their own ItemsToCopy values and captions;
                                ' any other code leaves eItem 0 and an empty caption, and the test
                                ' below skips it.
                                Select Case nItem
                                    Case 1
                                        sIDName = "Flasher Option"
                                        eItem = DeviceEnums.ItemsToCopy.HwOptionFlasher
                                    Case 2
                                        sIDName = "Polycom Option"
                                        eItem = DeviceEnums.ItemsToCopy.HwOptionPolycom
                                    Case 3
                                        sIDName = "Cistera Option"
                                        eItem = DeviceEnums.ItemsToCopy.HwOptionCistera
                                    Case 4
                                        sIDName = String.Format("{0} Option", "Revolution")
                                        eItem = DeviceEnums.ItemsToCopy.HwOptionSynApps
                                End Select

                                ' Both parts are needed, so an unmapped code never adds a row with
                                ' id 0.
                                If (eItem <> 0) And (sIDName.Length > 0) Then clbFrom.Items.Add(New clsItemForList(eItem, sIDName))
                            Next
                        End If
                    End If

                Case CopyTypes.CopyLedCtrl
                    Me.Text = "Copy LED Settings"
                    clbFrom.Visible = True 'horizontal oriented list
                    ' The LED type has one pre-checked row, like talkback and strobe.
                    clbFrom.Items.Add(New clsItemForList(77, "LED Settings"), True)

                Case CopyTypes.CopyVideo
                    Me.Text = "Copy Video Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    clbFrom.Items.Add(New clsItemForList(84, "Phone System"))
                    clbFrom.Items.Add(New clsItemForList(85, "DVR Settings"))

                    ' A source with advanced video data offers it as row 86; otherwise row 87 lets
                    ' the defaults be copied.
                    If (dbAccess.VideoConfig_HasAdvanced(Me.m_MacNum) <> 0) Then
                        clbFrom.Items.Add(New clsItemForList(86, "Advanced Settings"))
                    Else
                        clbFrom.Items.Add(New clsItemForList(87, "Advanced Defaults"))
                    End If

                Case CopyTypes.CopySerial
                    Me.Text = "Copy Serial Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    ' All serial port rows are offered unconditionally for this type.
                    clbFrom.Items.Add(New clsItemForList(88, "Baud Rate"))
                    clbFrom.Items.Add(New clsItemForList(89, "Stop Bits"))
                    clbFrom.Items.Add(New clsItemForList(90, "Parity"))
                    clbFrom.Items.Add(New clsItemForList(91, "Data Bits"))
                    clbFrom.Items.Add(New clsItemForList(92, "Flow Control"))
                    clbFrom.Items.Add(New clsItemForList(107, "Max Connections"))
                    clbFrom.Items.Add(New clsItemForList(108, "Connection Timeout"))
                    clbFrom.Items.Add(New clsItemForList(93, "TCP Ports (By Port ID)"))

                Case CopyTypes.CopyStrobe
                    Me.Text = "Copy Strobe Settings"
                    clbFrom.Visible = True 'horizontal oriented list
                    ' The strobe row reuses id 94, which the SIP Basic level uses for its strobe
                    ' group data.
                    clbFrom.Items.Add(New clsItemForList(94, "Strobe Group"), True)


                Case CopyTypes.CopyPolycom
                    Me.Text = "Copy Polycom Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    ' The address and port row is always present; the group row needs a real item
                    ' number.
                    clbFrom.Items.Add(New clsItemForList(96, "Multicast Address and Port"))

                    ' The group row follows the same serial rule as channel group membership,
                    ' using the card port that iValue still holds from the lookup.
                    If m_ItemNum >= 0 Then
                        bForceGM = False
                        If DEVINFO(m_DevType).GroupMembers.HasFeature(m_VersObj) Then
                            If (Not m_FromHasSerial) Then
                                bForceGM = True
                            ElseIf (dbCardItem IsNot Nothing) Then
                                If dbCardItem.HasGroupMems(iValue) _
                                Then bForceGM = True
                            End If
                        End If
                        If bForceGM Then clbFrom.Items.Add(New clsItemForList(97, "Polycom Groups"))
                    End If

                    ' When only the address row was added it is pre-checked, matching the
                    ' single-row types above.
                    If clbFrom.Items.Count = 1 Then clbFrom.SetItemChecked(0, True)

                Case CopyTypes.CopyCistera
                    Me.Text = "Copy Cistera Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    clbFrom.Items.Add(New clsItemForList(99, "Cistera Server"))
                    clbFrom.Items.Add(New clsItemForList(106, "Volume Level"))

                Case CopyTypes.CopyInformaCast
                    Me.Text = "Copy InformaCast Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    clbFrom.Items.Add(New clsItemForList(111, "Enabled Setting"))
                    ' The time source row needs the time-control feature and must not be an
                    ' NTP-only setup.
                    If Not DEVINFO(m_DevType).IC_NtpOnly.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                    DEVINFO(m_DevType).IC_TimeCtrl.HasFeature(m_FeatSet, m_VersObj) Then _
                        clbFrom.Items.Add(New clsItemForList(112, "Time Source"))
                    If DEVINFO(m_DevType).IC_SIPSupport.HasFeature(m_FeatSet, m_VersObj) Then _
                        clbFrom.Items.Add(New clsItemForList(126, "SIP Configuration Setting"))
                    If DEVINFO(m_DevType).IC_RtpTimeout.HasFeature(m_FeatSet, m_VersObj) Then _
                        clbFrom.Items.Add(New clsItemForList(147, "RTP Timeout"))

                    ' The server row keeps id 113 in both cases; manual mode captions it with SLP,
                    ' the SNMP-traps feature without.
                    If DEVINFO(m_DevType).IC_Manual.HasFeature(m_FeatSet, m_VersObj) Then
                        clbFrom.Items.Add(New clsItemForList(113, "SLP and Server Settings"))
                    ElseIf DEVINFO(m_DevType).IC_SnmpTraps.HasFeature(m_FeatSet, m_VersObj) Then
                        clbFrom.Items.Add(New clsItemForList(113, "Server Settings"))
                    End If

                    ' Sign font and color rows depend on the device's allow checks only.
                    If DEVINFO(m_DevType).Allow_IC_SignFontColor(m_FeatSet, m_VersObj) Then _
                        clbFrom.Items.Add(New clsItemForList(154, "Sign Font and Color"))

                    If DEVINFO(m_DevType).Allow_IC_ColorPriority(m_FeatSet, m_VersObj) Then _
                        clbFrom.Items.Add(New clsItemForList(155, "Sign Priority Color"))

                Case CopyTypes.CopySynApps
                    Me.Text = String.Format("Copy {0} Settings", "Revolution")
                    clbFrom.Visible = True 'horizontal oriented list

                    ' The control port and server rows are always offered for this type.
                    clbFrom.Items.Add(New clsItemForList(116, "Control Port"))
                    clbFrom.Items.Add(New clsItemForList(115, "Server Settings"))

                Case CopyTypes.CopySign
                    Me.Text = "Copy Sign Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    ' A fresh set per fill, so rows from an earlier sign fill cannot carry over.
                    HSList = New HashSet(Of DeviceEnums.ItemsToCopy)

                    ' A failed sign read marks failure and adds no sign rows.
                    If DEVINFO(m_DevType).Sign_Main.HasFeature(m_FeatSet, m_VersObj) Then
                        If Not dbAccess.Signs_GetItem(Me.m_MacNum, dbSign) Then
                            bRetVal = False
                        Else
                            ' The stored text color must be a defined SignColors value and be one
                            ' of the feature's listed values before it is offered.
                            If DEVINFO(m_DevType).HasSignTextColor(m_FeatSet, m_VersObj) Then
                                If [Enum].IsDefined(GetType(DeviceEnums.SignColors), dbSign.TextColor) AndAlso _
                                m_FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor).Contains(dbSign.TextColor) _
                                Then HSList.Add(DeviceEnums.ItemsToCopy.SignTextColor)
                            End If

                            If DEVINFO(m_DevType).Sign_Language.HasFeature(m_FeatSet, m_VersObj) AndAlso _
                                    [Enum].IsDefined(GetType(DeviceEnums.SignLanguages), dbSign.Language) AndAlso _
                                    m_FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_Language).Contains(dbSign.Language) _
                            Then HSList.Add(DeviceEnums.ItemsToCopy.SignLanguage)

                            ' Timed brightness adds the mode row, and the timing row when the
                            ' source uses timed brightness.
                            If DEVINFO(m_DevType).Sign_TimedBrightness.HasFeature(m_FeatSet, m_VersObj) Then
                                HSList.Add(DeviceEnums.ItemsToCopy.SignBrightMode)
                                If dbSign.TimedBrightness() Then
                                    HSList.Add(DeviceEnums.ItemsToCopy.SignBrightTiming)
                                End If
                            End If

                            ' With timed brightness active the light sensor and fixed level rows
                            ' are skipped. Otherwise a light sensor adds the mode row and, when
                            ' light is not ignored, levels, sensor values and eco mode; fixed
                            ' brightness adds levels again, which the set keeps once.
                            If Not HSList.Contains(DeviceEnums.ItemsToCopy.SignBrightTiming) Then
                                If DEVINFO(m_DevType).Sign_LightSensor.HasFeature(m_FeatSet, m_VersObj) Then
                                    HSList.Add(DeviceEnums.ItemsToCopy.SignBrightMode)
                                    If Not dbSign.IgnoreLight() Then
                                        HSList.Add(DeviceEnums.ItemsToCopy.SignBrightLevels)
                                        HSList.Add(DeviceEnums.ItemsToCopy.SignRawVals)
                                        If (DEVINFO(m_DevType).Sign_EcoMode.HasFeature(m_FeatSet, m_VersObj)) Then _
                                        HSList.Add(DeviceEnums.ItemsToCopy.SignEcoMode)
                                    End If
                                End If

                                If DEVINFO(m_DevType).Sign_FixedBrightness.HasFeature(m_FeatSet, m_VersObj) Then HSList.Add(DeviceEnums.ItemsToCopy.SignBrightLevels)
                            End If

                            ' Rows are added in this fixed order whatever order the rules above
                            ' used.
                            If HSList.Contains(DeviceEnums.ItemsToCopy.SignTextColor) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignTextColor, "Secondary Text Color"))
                            If HSList.Contains(DeviceEnums.ItemsToCopy.SignLanguage) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignLanguage, "Sign Language"))

                            If HSList.Contains(DeviceEnums.ItemsToCopy.SignBrightMode) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignBrightMode, "Brightness Mode"))
                            If HSList.Contains(DeviceEnums.ItemsToCopy.SignBrightTiming) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignBrightTiming, "Brightness Timings"))
                            If HSList.Contains(DeviceEnums.ItemsToCopy.SignBrightLevels) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignBrightLevels, "Brightness Levels"))
                            If HSList.Contains(DeviceEnums.ItemsToCopy.SignRawVals) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignRawVals, "Sensor Levels"))
                            If HSList.Contains(DeviceEnums.ItemsToCopy.SignEcoMode) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignEcoMode, "Eco Mode"))

                            ' The countdown row needs only the countdown feature.
                            If DEVINFO(m_DevType).SignCD_Main.HasFeature(m_FeatSet, m_VersObj) Then clbFrom.Items.Add(New clsItemForList(DeviceEnums.ItemsToCopy.SignCountDown, "Countdown Settings"))
                        End If
                    End If

                Case CopyTypes.CopyTime
                    Me.Text = "Copy Time Settings"
                    clbFrom.Visible = True 'horizontal oriented list

                    ' Reset here because the flag is shared with the flasher case.
                    bUseICTime = False
                    If DEVINFO(m_DevType).HasTimeSettings(m_VersObj) Then 'show time settings only if the device can have them

                        'defines whether icon-ic settings and the local time settings apply
                        If DEVINFO(m_DevType).IC_Main.HasFeature(m_FeatSet, m_VersObj) Then
                            'if main value is not one that is tied to IC, then these are set
                            If Not DEVINFO(m_DevType).IC_NtpOnly.HasFeature(m_FeatSet, m_VersObj) Then
                                ' When the IC record cannot be read, a default record for this MAC
                                ' stands in so the enabled check below can still run, and the fill
                                ' reports failure.
                                If Not (dbAccess.ICMain_GetItem(Me.m_MacNum, dbMain)) Then
                                    bRetVal = False
                                    ' InitDefaults fills the new record with defaults before its
                                    ' MAC is set to the source.
                                    dbMain = New dbICMain
                                    InitDefaults(dbMain, False)
                                    dbMain.MacNum = Me.m_MacNum
                                End If
                                'only check IC items for IC enabled devices
                                If dbMain.ICEnabled Then
                                    'if ICTime controller feature is added and is true (usually gateway devices, then
                                    bUseICTime = If(DEVINFO(m_DevType).IC_TimeCtrl.HasFeature(m_FeatSet, m_VersObj), dbMain.UseServerTime, True)
                                End If
                            End If
                        End If

                        'if item is linked to Informacast settings, then only show date when on...
                        'otherwise only include time settings if the device can use this group of settings
                        If Not bUseICTime Then
                            ' Time server and zone rows are hidden when time comes over the server
                            ' link; an enabled IC device without the time-control feature always
                            ' takes that path, with it the stored UseServerTime decides.
                            clbFrom.Items.Add(New clsItemForList(21, "Time Server Settings")) 'no print item for this either
                            'zone adjustment is based on a value with time formats, so they show
                            'both zone and date format together
                            If DEVINFO(m_DevType).TimeLevel = DeviceEnums.TimeLevels.Offsets Then
                                ' Zone adjustment is listed only for the Offsets time level.
                                clbFrom.Items.Add(New clsItemForList(32, "Zone Adjustment Settings")) 'no printing item for this second item
                            End If
                        End If

                        If DEVINFO(m_DevType).Sign_Main.HasFeature(m_FeatSet, m_VersObj) Then
                            'Clock format should be set if sign has ClockFormatAvail set at all.  thus show this later
                            bHasSecondary = DEVINFO(m_DevType).Sign_ClockFormat.HasFeature(m_FeatSet, m_VersObj)

                            ' A failed sign read marks failure but leaves bHasSecondary as set, so
                            ' it still suppresses the time format row below.
                            If Not dbAccess.Signs_GetItem(Me.m_MacNum, dbSign) Then
                                bRetVal = False
                            Else
                                ' Clock color and format rows require the stored value to be a
                                ' defined enum value and one of the feature's listed values.
                                If DEVINFO(m_DevType).Sign_ClockColor.HasFeature(m_FeatSet, m_VersObj) Then
                                    If [Enum].IsDefined(GetType(DeviceEnums.SignColors), dbSign.ClockColor) AndAlso _
                                    m_FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor).Contains(dbSign.ClockColor) _
                                    Then clbFrom.Items.Add(New clsItemForList(121, "Clock Display Color"))
                                End If

                                ' Clock format is checked against its own feature list before its
                                ' row is added.
                                If bHasSecondary Then
                                    If [Enum].IsDefined(GetType(DeviceEnums.ClockFormats), dbSign.ClockFormat) AndAlso _
                                    m_FeatSet.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockFormat).Contains(dbSign.ClockFormat) _
                                    Then clbFrom.Items.Add(New clsItemForList(122, "Clock Format"))
                                End If
                            End If
                        End If

                        'Must be checked first in case the device can use both settings
                        If Not bHasSecondary Then
                            ' The 24-hour format row is offered only when the sign clock format
                            ' row is not, so the two formats are never both listed.
                            If DEVINFO(m_DevType).Fmt24Hour.HasFeature(m_VersObj) Then clbFrom.Items.Add(New clsItemForList(33, "Time Format Setting")) 'no printing item
                        End If
                    End If

                Case CopyTypes.CopyTLI
                    Me.Text = "Copy Threat Level Settings"
                    clbFrom.Visible = True 'vertical oriented list

                    ' All five threat level rows are listed whenever this type is chosen.
                    clbFrom.Items.Add(New clsItemForList(132, "Description"))
                    clbFrom.Items.Add(New clsItemForList(144, "Blink Setting"))
                    clbFrom.Items.Add(New clsItemForList(133, "Priority Range"))
                    clbFrom.Items.Add(New clsItemForList(135, "Clearing Group"))
                    clbFrom.Items.Add(New clsItemForList(134, "Activation Groups"))

                Case CopyTypes.CopyGroupMems
                    Me.Text = "Copy Group Membership"
                    clbFrom.Visible = True 'vertical oriented list
                    ' Group membership alone is copied here, added pre-checked with the same id 70
                    ' the channel case uses.
                    clbFrom.Items.Add(New clsItemForList(70, "Group Membership"), True)

                Case Else 'all other cases
                    ' An unhandled copy type hides the list and its select-all and select-none
                    ' buttons and returns True with no rows.
                    Me.Text = "Copy Settings"
                    clbFrom.Visible = False
                    cmdFromAll.Visible = False
                    cmdFromNone.Visible = False

            End Select

            ' Holds False if any read above failed, even though the rows that did load stay in the
            ' list.
            SetFromValues = bRetVal

        Catch ex As Exception
            ' Any exception is written to the trace output and the fill reports failure; rows
            ' added before it stay in the list.
            Trace.WriteLine(ex.ToString())
            SetFromValues = False
        Finally
            ' Ends the update begun before the list was cleared, so the list repaints even after
            ' an exception.
            clbFrom.EndUpdate()
        End Try

    End Function


#End Region 'Form subroutines

End Class
