#Region "Imports"

Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common
Imports Nortavio.Common.Utilities
#End Region

Partial Friend Class frmMaine
    Inherits System.Windows.Forms.Form

#Region "Private Constants"

#End Region

#Region "Objects"

#End Region

#Region "Form-Level Constants"

#End Region

#Region "Form-Level Vars"

#End Region

#Region "Controls"

#End Region

#Region "Form-Level Subs"

    Private Sub SetupMenuImages()

        Try
            'Turn off Showcheckmargin auto image (for menu items with checkboxes)
            'this causes the image aspect to be distorted, reducing its height by half
            'when the item is checked (for those items with image_align=middleleft).
            mnuHidePasswd.ImageScaling = ToolStripItemImageScaling.None

            ' Large images are 32 x 32 pixels. Each menu item gets a
            ' matching Large or Small resource so no scaling is needed.
            If m_Scaler.UseLargeImages Then
                Me.MenuStrip1.ImageScalingSize = New Size(32, 32)       'only seems to affect the top-level items on the menu strip, which we don't have 
                mnuSecureComm.Image = My.Resources.LockClosedLarge
                mnuSecureAdjust.Image = My.Resources.ShieldGreenLarge
                mnuCSR.Image = My.Resources.CertificateLarge
            Else
                ' 16 x 16 is the default MenuStrip image size.
                Me.MenuStrip1.ImageScalingSize = New Size(16, 16)
                mnuSecureComm.Image = My.Resources.LockClosedSmall
                mnuSecureAdjust.Image = My.Resources.ShieldGreenSmall
                mnuCSR.Image = My.Resources.CertificateSmall
            End If

        Catch ex As Exception
            ' Errors are only traced. Items assigned before the failure keep their new images and
            ' the rest keep their old ones.
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub SetupStatusStrips()

        Dim HCRenderer As HCToolStripRenderer

        Try

            ' m_RenderLock must be assigned before this runs. The lock keeps the check-and-set of
            ' m_RenderHC atomic across callers.
            SyncLock m_RenderLock

                'Hi-contrast color scheme?
                If SystemInformation.HighContrast Then
                    'Is the renderer already assigned?
                    If m_RenderHC = False Then
                        'No, set it up:
                        HCRenderer = New HCToolStripRenderer()
                        ' One renderer instance is shared by both status strips.
                        JobStatusStrip.Renderer = HCRenderer
                        MainStatusStrip.Renderer = HCRenderer
                        m_RenderHC = True
                    End If
                Else
                    'No, turn off:
                    JobStatusStrip.RenderMode = ToolStripRenderMode.System
                    ' Setting RenderMode to System replaces the custom renderer. Clearing the flag
                    ' means a later switch back to high contrast builds a fresh one.
                    MainStatusStrip.RenderMode = ToolStripRenderMode.System
                    m_RenderHC = False
                End If

            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shows or removes each settings tab for the device in NodeKey, then selects a tab. The choice
    ''' order is InitialTab, then the previously selected tab, then Summary, then the first page.
    ''' </summary>
    Private Function SetupTabsForBox(ByVal NodeKey As String, ByVal InitialTab As String) As Boolean

        Dim JustConnected As Boolean
        Dim PrevIgnoreClicks As Boolean
        Dim BoxMac As String = "", ScanState As Integer, SerIndex As Integer
        Dim DevType As Integer
        Dim NumChans As Integer = 0
        Dim NumInputs As Integer = 0
        Dim NumInputChans As Integer = 0
        Dim NumRelays As Integer = 0
        Dim NumVirtRelays As Integer = 0
        Dim NumAuxInputs As Integer = 0
        Dim NumSerCards As Integer = 0
        Dim NumFlashers As Integer = 0
        Dim versSW As Version
        Dim SIPChanCount As Integer
        Dim TabKey As String, Visible As Boolean
        Dim InitialTabVisible As Boolean
        Dim prevTab As String = ""
        Dim InStyle As InputStyles
        Dim InputCfg As InputConfigStyles
        Dim DevSet As FeatureSet = Nothing
        Dim Box As VoipDataAccess.DataItems.dbBox = Nothing
        Dim CardList As List(Of Integer) = Nothing

        Try
            ' Starts True, and any failed lookup, failed tab show or remove, or caught exception
            ' clears it. The function therefore returns True only if every step succeeded.
            JustConnected = True        'innocent until proven guilty

            'Ignore other ctrl clicks during this process - The property
            'grid loads the selected object while the tabs are still 
            'changing, barfing up unknown ctrl errors on this thread.
            PrevIgnoreClicks = m_IgnoreClicks
            ' Save the caller's value rather than assuming False, so the Finally block restores
            ' whatever state was in effect before this call, including when it is nested inside
            ' another suppressed operation.
            m_IgnoreClicks = True

            If MainTabControl.TabCount > 0 Then
                ' Capture the selected tab before any pages are shown or removed, because removing
                ' a page can change or clear SelectedTab.
                If MainTabControl.SelectedTab IsNot Nothing Then prevTab = MainTabControl.SelectedTab.Name
            End If

            BoxMac = ExtractBoxMac(NodeKey)

            'Extract device info from db
            ScanState = 0
            ' The feature set is only replaced when the lookup left it as Nothing, so HasFeature
            ' calls below always receive a FeatureSet object.
            If dbAccess.Features_GetDeviceSet(DevSet, BoxMac, Nothing, False) = False Then
                JustConnected = False
                If ReferenceEquals(DevSet, Nothing) Then DevSet = New FeatureSet(BoxMac)
            End If
            ' When the box record is missing, ScanState stays 0 and every count stays 0, so only
            ' the Summary tab survives the loop below. Box is used without a Nothing check further
            ' down only inside the ScanState = 4 branch, which cannot be reached in that case.
            If dbAccess.Boxes_GetItem(Box, BoxMac) = False Then
                JustConnected = False
                versSW = VersFuncs.DefaultVersion()
            Else
                ScanState = Box.ScanState
                DevType = Box.DevType
                NumChans = Box.Channels
                NumInputs = Box.Inputs
                NumInputChans = Box.InputChannels           'v1.0.9.1 TFS # 244
                NumRelays = Box.Relays
                NumVirtRelays = Box.VirtRelays
                NumAuxInputs = Box.AuxInputs
                NumSerCards = Box.SerialPorts
                NumFlashers = Box.Flashers

                versSW = Box.GetVersion()

                'Get number of SIP channels
                SIPChanCount = DEVINFO.GetNumSIPChannels(DevType, DevSet, versSW, NumChans)

                'Get serial card list from database if needed 
                If DEVINFO(DevType).HasSerialCards Then
                    ' CardList stays Nothing for models without serial cards. It is also passed on
                    ' as returned when this lookup fails; the failure only clears JustConnected.
                    If dbAccess.SerialCards_GetConfig(BoxMac, DevType, CardList) = False Then JustConnected = False
                End If
            End If

            'Based on number of channels, show/hide tabs
            For j As Integer = 0 To (m_TabKeys.Count - 1)

                ' Each tab has its own Try, so one failing tab only clears JustConnected and the
                ' remaining tabs are still shown or removed.
                Try
                    ' Reset for every key so a previous tab's result cannot leak. SerIndex -1
                    ' means no special color; 0 marks serial card conflicts and 1 marks stored
                    ' comments.
                    Visible = False : SerIndex = -1

                    TabKey = m_TabKeys(j)

                    Select Case TabKey

                        Case TabSummary
                            'Always visible
                            Visible = True

                        ' Every tab except Summary requires ScanState 4. For any other state they
                        ' all fall through with Visible = False and are removed.
                        Case Else
                            'Scan state
                            If ScanState = 4 Then
                                'Additional checks:
                                Select Case TabKey

                                    Case TabHwOptions
                                        Dim Channels As List(Of Integer)
                                        Channels = DEVINFO.GetHardwareOptions(BoxMac, DevType, DevSet, versSW, NumChans)
                                        If Channels IsNot Nothing AndAlso Channels.Count > 0 Then Visible = True

                                    Case TabProperties
                                        'Visible for ALL devices
                                        Visible = True
                                        If Visible Then
                                            'Special color
                                            If Not String.IsNullOrWhiteSpace(dbAccess.Comments_GetText(BoxMac)) Then SerIndex = 1
                                        End If

                                    Case TabNetwork
                                        'Visible for ALL devices
                                        Visible = True

                                    Case TabInformaCast
                                        Visible = DEVINFO(DevType).IC_Main.HasFeature(DevSet, versSW)

                                    Case TabTime 'Master Clock (no time), or time sub-properties (VIP-102BT)
                                        If DEVINFO(DevType).HasTimeSettings(versSW) Then Visible = True

                                    Case TabSystemProps
                                        If DEVINFO(DevType).PropType = PropTypes.Hybrid Then
                                            Visible = True
                                        ElseIf DEVINFO(DevType).PropType = PropTypes.RCA Then
                                            Visible = True      '2020-11-09: VIP-10PC now contains 10F system properties
                                        ElseIf DEVINFO(DevType).PropType = PropTypes.ClockGW Then
                                            Visible = True      '2020-10-22: Gateway now contains 12 system properties
                                        ElseIf DEVINFO(DevType).PropType = PropTypes.UPI Then
                                            Visible = True
                                        ElseIf DEVINFO(DevType).PropType = PropTypes.Admin Then
                                            Visible = True
                                        End If

                                    Case TabSerialCards
                                        Visible = DEVINFO(DevType).HasSerialCards
                                        If Visible Then
                                            'Special color
                                            If BoxHasSerialCardConflicts(BoxMac, DevType) Then SerIndex = 0
                                        End If

                                    Case TabTalkback
                                        'Main talkback settings
                                        'Does this model use talkback settings at all?
                                        Visible = DEVINFO(DevType).UseTalkbackVals(DevSet, versSW)
                                        ' Box is non-Nothing here because ScanState can only be 4
                                        ' when Boxes_GetItem succeeded. Talkback is hidden only
                                        ' when all four conditions hold: the tab applies, the box
                                        ' is one-way, the model uses global one-way mode, and the
                                        ' firmware supports it.
                                        If Visible AndAlso
                                           Box.OneWayFlag AndAlso
                                           DEVINFO(DevType).OneWayMode = OneWayModes.Dual AndAlso
                                           DEVINFO.SupportsOneWayGlobal(DevType, versSW) Then
                                            Visible = False
                                        End If

                                    Case TabChannels
                                        If DEVINFO(DevType).HasSerialCards Then
                                            If DEVINFO(DevType).CardInfo IsNot Nothing Then
                                                Visible = DEVINFO(DevType).CardInfo.HasStationCards(CardList)
                                            End If
                                        Else ' Not serial - non SIP
                                            Visible = (NumChans > 0)
                                        End If

                                    Case TabInputs
                                        If DEVINFO(DevType).HasSerialCards Then
                                            'Can the model configure AM/FM/Adv selection for channels at the box level?
                                            If DEVINFO(DevType).CanDetachInputs.HasFeature(versSW) Then

                                                'Master Clock does not support SC input cfg
                                                If DEVINFO(DevType).CardInfo IsNot Nothing Then
                                                    Visible = DEVINFO(DevType).CardInfo.HasTalkbackCards(CardList)
                                                End If
                                            End If
                                        Else   '---------- END OF Serial Cards Available
                                            'Can the model configure AM/FM/Adv selection for channels at the box level?
                                            If NumInputs > 0 Then

                                                InStyle = DEVINFO(DevType).InputStyle
                                                InputCfg = DEVINFO(DevType).GetInputConfigStyle(DevSet, versSW)

                                                ' Hybrid-style inputs leave this tab hidden. They
                                                ' appear on the hybrid inputs tab instead, which
                                                ' uses the same IsHybridInput test.
                                                If DeviceInfo.IsHybridInput(InStyle) Then
                                                    ' there are no static configured inputs - hybrids are auto-detected on power up
                                                Else
                                                    If InputCfg = InputConfigStyles.MultiConfig Then
                                                        'Some models configure AM/FM/ADV at the input or channel level
                                                        If DEVINFO(DevType).ComboInputConfig.HasFeature(DevSet, versSW) Then
                                                            If NumInputChans > 0 Then
                                                                Visible = True
                                                            End If
                                                        Else 'each input and channel is always a fixed input type
                                                            If DEVINFO(DevType).InputState = InputStates.InputsUsed Then
                                                                Visible = True
                                                            End If

                                                        End If
                                                    Else
                                                        'Model uses fixed input/channel combo all input/channel pairs
                                                        If DEVINFO(DevType).InputState = InputStates.InputsUsed Then
                                                            Visible = True
                                                        End If
                                                    End If
                                                End If '----------- END OF Combo Input Config

                                            End If '----------- END NumInputs > 0
                                        End If '----------- END HasSerialCards Else branch

                                    Case TabHybridInputs
                                        ' Can the device type be configured for hybrid or simplex inputs
                                        If NumInputs > 0 AndAlso
                                           DEVINFO(DevType).InputState = InputStates.InputsUsed Then
                                            ' This test is the mirror of the Inputs tab's test: a
                                            ' hybrid-style model shows this tab, and any other
                                            ' model shows the Inputs tab instead. Both still need
                                            ' inputs.
                                            Visible = DeviceInfo.IsHybridInput(DEVINFO(DevType).InputStyle)
                                        End If

                                    Case TabRelays
                                        Visible = (NumRelays > 0)

                                    Case TabVirtRelays
                                        Visible = (NumVirtRelays > 0)

                                    Case TabAuxInputs
                                        Visible = (NumAuxInputs > 0)

                                    Case TabFlashers
                                        If (NumFlashers > 0) Then
                                            If DEVINFO(DevType).FlashersPossible Then Visible = True
                                        End If

                                    Case TabSchedule
                                        Visible = DEVINFO(DevType).RelaySchedule.HasFeature(DevSet, versSW)

                                    Case TabLedCtrl
                                        Visible = DEVINFO(DevType).LedCtrl.HasFeature(versSW)

                                    Case TabVideo
                                        Visible = DEVINFO(DevType).HasVideo

                                    Case TabSign
                                        If DEVINFO(DevType).Sign_Main.HasFeature(DevSet, versSW) Then
                                            'Is there anything in the sub-tabs?
                                            If DEVINFO(DevType).Sign_LightSensor.HasFeature(DevSet, versSW) Then
                                                Visible = True
                                            ElseIf DEVINFO(DevType).Sign_FixedBrightness.HasFeature(DevSet, versSW) Then
                                                Visible = True
                                            ElseIf DEVINFO(DevType).SignCD_Main.HasFeature(DevSet, versSW) Then
                                                Visible = True
                                            ElseIf DEVINFO(DevType).Sign_Language.HasFeature(DevSet, versSW) Then
                                                Visible = True
                                            ElseIf DEVINFO(DevType).HasSignTextColor(DevSet, versSW) Then
                                                Visible = True
                                            End If
                                        End If

                                    ' Only one of the two strobe views is offered. When the
                                    ' firmware supports advanced strobe, the regular strobe tab
                                    ' stays hidden.
                                    Case TabStrobe
                                        If DEVINFO(DevType).HasStrobeProps Then
                                            'Base-level strobe settings
                                            If DEVINFO(DevType).StrobeAdvanced.HasFeature(versSW) Then
                                                'User sees strobe advanced properties instead of strobe properties
                                            Else
                                                'User sees regular strobe properties
                                                Visible = True
                                            End If
                                        End If

                                    Case TabSerialProps
                                        Visible = (NumSerCards > 0) AndAlso
                                                  (DEVINFO(DevType).HasSerialProps)

                                    Case TabThreatLevels
                                        Visible = (DEVINFO(DevType).GetThreatLevelCount(DevSet) > 0)

                                    Case TabSynApps
                                        If DEVINFO(DevType).SynApps_Main.HasFeature(DevSet, versSW) Then
                                            'Some Synapps devices cannot configure the extended Synapps settings when
                                            'the Synapps server is enabled. They will hide the extended configuration
                                            'tab to hide the Synapps phone configuration spreadsheet from the user.
                                            Visible = dbAccess.SynAppsMain_IsEnabled(BoxMac)
                                        End If

                                    Case TabPolycom
                                        If DEVINFO(DevType).Polycom.HasFeature(DevSet, versSW) Then
                                            Visible = dbAccess.Polycom_IsEnabled(BoxMac)    'Cannot configure conflicting settings with Polycom
                                        End If

                                    Case TabCistera
                                        If DEVINFO(DevType).HasCistera(versSW, NumChans) Then
                                            Visible = dbAccess.Cistera_IsEnabled(BoxMac)    'Cannot configure conflicting settings with Cistera
                                        End If

                                    Case TabGroups
                                        If DEVINFO(DevType).GroupMembers.HasFeature(versSW) Then
                                            If DEVINFO(DevType).HasSerialCards Then
                                                If DEVINFO(DevType).CardInfo IsNot Nothing Then
                                                    Visible = DEVINFO(DevType).CardInfo.HasGroupCards(CardList)
                                                End If
                                            Else ' Not serial - non SIP
                                                Visible = (NumChans > 0)
                                            End If
                                        End If

                                    Case TabSIP
                                        Visible = (SIPChanCount > 0)

                                    Case TabNortel
                                        Visible = DEVINFO(DevType).HasNortel

                                    Case TabRouter
                                        Visible = DEVINFO(DevType).RouterVals

                                    Case TabSupervision
                                        If DEVINFO(DevType).DevSuper_Main.HasFeature(DevSet, versSW) Then Visible = True

                                End Select

                            End If

                    End Select

                    'Restore visibility of the current screen
                    If Visible Then
                        ' Every key is either shown or removed on each call, so tabs left over
                        ' from the previously selected device are cleared.
                        If ShowTabPage(DevType, TabKey, SerIndex) = False Then JustConnected = False

                    Else
                        If RemoveTabPage(TabKey) = False Then JustConnected = False
                    End If

                Catch ex As Exception
                    JustConnected = False
                    Trace.WriteLine(ex.ToString)
                End Try
            Next

            'Selected tab code must be placed AFTER all visible changes in 
            'tab pages, otherwise, the contents of the current tab could
            'disappear and lead to a control exception.
            If MainTabControl.TabCount > 0 Then

                InitialTabVisible = False       'starting out ...

                'Attempt to select the same tab again?
                If Not InitialTabVisible AndAlso Len(InitialTab) > 0 AndAlso MainTabControl.TabPages.ContainsKey(InitialTab) Then
                    MainTabControl.SelectedTab = MainTabControl.TabPages(InitialTab)
                    InitialTabVisible = True
                End If

                'Alternate option - Restore the previously chosen tab on starting a job.
                If Not InitialTabVisible AndAlso Len(prevTab) > 0 AndAlso MainTabControl.TabPages.ContainsKey(prevTab) Then
                    MainTabControl.SelectedTab = MainTabControl.TabPages(prevTab)
                    InitialTabVisible = True
                End If

                'Otherwise, select a tab if the selected tab is blank.
                If Not InitialTabVisible AndAlso MainTabControl.TabPages.ContainsKey(TabSummary) Then
                    'The user has selected a "blank" tab - need to make it visible
                    'before changing the selected index, or an unknown error occurs.
                    MainTabControl.SelectedTab = MainTabControl.TabPages(TabSummary)
                    InitialTabVisible = True
                End If

                If Not InitialTabVisible Then
                    'This should not happen.
                    MainTabControl.SelectedTab = MainTabControl.TabPages(0)
                    InitialTabVisible = True
                End If

            End If

            Return JustConnected

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Runs on success, failure and early return alike, so click suppression never stays on
            ' after this function.
            m_IgnoreClicks = PrevIgnoreClicks
        End Try

    End Function

    ''' <summary>
    ''' Colors the device's tree node and list item as verified or unverified, and stores the flag
    ''' in their clsNodeInfo tags. Returns True even when MacNum is empty or no node or item
    ''' matches.
    ''' </summary>
    Public Function SetWasVerified(ByVal WasVerified As Boolean, ByVal MacNum As String) As Boolean

        Dim BoxKey As String
        Dim tn As TreeNode = Nothing
        Dim lv As ListViewItem = Nothing

        Try

            ' Tree and list controls must be touched on the thread that owns the form. Invoke
            ' blocks until the call finishes on that thread and hands back its result.
            If Me.InvokeRequired Then
                'Call this function with the same args on the main thread.
                Return CBool(Invoke(New SetWasVerifiedDelegate(AddressOf SetWasVerified),
                                    WasVerified, MacNum))
            End If

            If Len(MacNum) > 0 Then

                ' Both trackers are looked up with the same key built from the MAC, so the tree
                ' node and the list item stay in step.
                BoxKey = BuildBoxKey(MacNum)   'Standard format
                tn = m_TreeNodes.GetNode(BoxKey)

                ' The tree node and list item are updated independently, so a device present in
                ' only one of them is still updated there.
                If tn IsNot Nothing Then
                    tn.ForeColor = If(WasVerified, ColorVerified, ColorUnverified)
                    ' A Tag that is not a clsNodeInfo throws InvalidCastException, which the Catch
                    ' turns into a False result.
                    If tn.Tag IsNot Nothing Then DirectCast(tn.Tag, clsNodeInfo).WasVerified = WasVerified
                End If

                'Also set forecolor in the listview
                lv = m_ListTracker.GetItem(BoxKey)
                If lv IsNot Nothing Then
                    lv.ForeColor = If(WasVerified, ColorVerified, ColorUnverified)
                    If lv.Tag IsNot Nothing Then DirectCast(lv.Tag, clsNodeInfo).WasVerified = WasVerified
                End If

            End If

            ' True only means no exception occurred. It does not mean a node or item was found.
            Return True   'assume success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "Status Members"

    ''' <summary>
    ''' Node images (NetImg to TLIImg) and tab images (TAB_ERROR_IMAGE, TAB_INFO_IMAGE), sized for
    ''' the current scale. The device pictures are blank placeholders.
    ''' </summary>
    Private Sub BuildImageLists()

        Dim NewList As ImageList
        Dim ix As Integer

        Try
            NewList = New ImageList
            NewList.ColorDepth = ColorDepth.Depth32Bit
            NewList.TransparentColor = Color.Transparent
            If m_Scaler.UseLargeImages Then
                NewList.ImageSize = New Size(GuiScaler.LARGE_IMAGE_WIDTH, GuiScaler.LARGE_IMAGE_HEIGHT)
                For ix = 0 To LAST_NODE_IMAGE
                    NewList.Images.Add(My.Resources.BlankIconLarge)
                Next
            Else
                NewList.ImageSize = New Size(GuiScaler.SMALL_IMAGE_WIDTH, GuiScaler.SMALL_IMAGE_HEIGHT)
                For ix = 0 To LAST_NODE_IMAGE
                    NewList.Images.Add(My.Resources.BlankIconSmall)
                Next
            End If
            m_NodeImages = m_Scaler.ScaleImageListByCurrent(NewList, True, True)

            NewList = New ImageList
            NewList.ColorDepth = ColorDepth.Depth32Bit
            NewList.TransparentColor = Color.Transparent
            If m_Scaler.UseLargeImages Then
                NewList.ImageSize = New Size(GuiScaler.LARGE_IMAGE_WIDTH, GuiScaler.LARGE_IMAGE_HEIGHT)
                NewList.Images.Add(My.Resources.WarningLarge)       'TAB_ERROR_IMAGE
                NewList.Images.Add(My.Resources.InfoLarge)          'TAB_INFO_IMAGE
            Else
                NewList.ImageSize = New Size(GuiScaler.SMALL_IMAGE_WIDTH, GuiScaler.SMALL_IMAGE_HEIGHT)
                NewList.Images.Add(My.Resources.WarningSmall)
                NewList.Images.Add(My.Resources.InfoSmall)
            End If
            m_TabImages = NewList

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            treeHW.ImageList = m_NodeImages
            listHW.SmallImageList = m_NodeImages
            lvLegend.SmallImageList = m_NodeImages
            MainTabControl.ImageList = m_TabImages
        End Try

    End Sub

    ''' <summary>
    ''' Fills the legend with the box images of SetupHWTree and the name colours, and shows or
    ''' folds it as last left.
    ''' </summary>
    Private Sub SetupLegend()

        Dim Item As ListViewItem

        Try
            lvLegend.BeginUpdate()
            lvLegend.Items.Clear()
            lvLegend.Items.Add("Loaded", BoxImg)
            lvLegend.Items.Add("Update required", BoxBlueImg)
            lvLegend.Items.Add("Reset required", BoxGreenImg)
            lvLegend.Items.Add("Firmware update suggested", BoxPurpleImg)
            lvLegend.Items.Add("Recovered or error", BoxRedImg)
            lvLegend.Items.Add("Not responding", BoxYellowImg)
            lvLegend.Items.Add("Invalid password", BoxOrangeImg)
            lvLegend.Items.Add("Not scanned", BoxFadedImg)
            Item = lvLegend.Items.Add("Verified", -1)
            Item.ForeColor = ColorVerified
            Item = lvLegend.Items.Add("Not verified", -1)
            Item.ForeColor = ColorUnverified
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            lvLegend.EndUpdate()
        End Try

        ShowLegend(GetBoolFromReg(REG_KEY_LEGEND_STATE, REG_DEF_LEGEND_STATE))

    End Sub

    ''' <summary>
    ''' Opens the legend to MIN_LEGEND_HEIGHT below the tree, or folds it to its button.
    ''' </summary>
    Private Sub ShowLegend(ByVal Visible As Boolean)

        Dim LegendHeight As Integer
        Dim Distance As Integer

        Try
            SCLegend.Panel2Collapsed = Not Visible

            If Visible Then
                LegendHeight = m_Scaler.ScaleHeightByCurrent(MIN_LEGEND_HEIGHT)
            Else
                LegendHeight = cmdLegend.Height
            End If

            Distance = SCNodes.Height - SCNodes.SplitterWidth - LegendHeight
            If Distance > SCNodes.Panel1MinSize Then SCNodes.SplitterDistance = Distance
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Marks that an update is (or is no longer) needed, for MacNum's node as well when given.
    ''' Thread safe.
    ''' </summary>
    Public Function SetUpdateRequired(ByVal IsRequired As Boolean, ByVal MacNum As String) As Boolean

        If Me.InvokeRequired Then
            Return CBool(Invoke(New SetUpdateRequiredDelegate(AddressOf SetUpdateRequired), IsRequired, MacNum))
        End If

        Try
            If IsRequired Then
                m_UpdateRequired = True
                SetSaveRequired(True)
            End If
            Return SetBoxNodeInfo(MacNum, Sub(Info) Info.UpdateRequired = IsRequired)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function SetListUpdateRequired(ByVal IsRequired As Boolean, ByVal MacList As List(Of String)) As Boolean

        Dim Result As Boolean = True

        If Me.InvokeRequired Then
            Return CBool(Invoke(New SetListUpdateRequiredDelegate(AddressOf SetListUpdateRequired), IsRequired, MacList))
        End If

        Try
            If IsRequired Then
                m_UpdateRequired = True
                SetSaveRequired(True)
            End If
            If MacList IsNot Nothing Then
                For Each MacNum As String In MacList
                    If Not SetBoxNodeInfo(MacNum, Sub(Info) Info.UpdateRequired = IsRequired) Then Result = False
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Marks that a reset is (or is no longer) needed. MacNum "" changes only the overall mark.
    ''' Thread safe.
    ''' </summary>
    Public Function SetResetRequired(ByVal IsRequired As Boolean, ByVal MacNum As String) As Boolean

        If Me.InvokeRequired Then
            Return CBool(Invoke(New SetResetRequiredDelegate(AddressOf SetResetRequired), IsRequired, MacNum))
        End If

        Try
            If IsRequired Or Len(MacNum) = 0 Then m_ResetRequired = IsRequired
            Return SetBoxNodeInfo(MacNum, Sub(Info) Info.ResetRequired = IsRequired)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function SetListResetRequired(ByVal IsRequired As Boolean, ByVal MacList As List(Of String)) As Boolean

        Dim Result As Boolean = True

        If Me.InvokeRequired Then
            Return CBool(Invoke(New SetListResetRequiredDelegate(AddressOf SetListResetRequired), IsRequired, MacList))
        End If

        Try
            If IsRequired Then m_ResetRequired = True
            If MacList IsNot Nothing Then
                For Each MacNum As String In MacList
                    If Not SetBoxNodeInfo(MacNum, Sub(Info) Info.ResetRequired = IsRequired) Then Result = False
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = False
        End Try

        Return Result

    End Function

    Public Function SetFirmSuggest(ByVal FirmSuggest As Boolean, ByVal MacNum As String) As Boolean

        If Me.InvokeRequired Then
            Return CBool(Invoke(New SetFirmSuggestDelegate(AddressOf SetFirmSuggest), FirmSuggest, MacNum))
        End If

        Return SetBoxNodeInfo(MacNum, Sub(Info) Info.FirmSuggest = FirmSuggest)

    End Function

    ''' <summary>
    ''' Shows the box with the scan state stored for it (set to be scanned again).
    ''' </summary>
    Public Function SetRescanRequired(ByVal MacNum As String) As Boolean

        Dim ScanState As Integer

        If Me.InvokeRequired Then
            Return CBool(Invoke(New SetRescanRequiredDelegate(AddressOf SetRescanRequired), MacNum))
        End If

        Try
            If Not dbAccess.Boxes_GetScanState(MacNum, ScanState) Then Return False
            SetSaveRequired(True)
            Return SetBoxNodeInfo(MacNum, Sub(Info) Info.ScanState = ScanState)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Marks the Properties tab of the shown box when it has stored comments.
    ''' </summary>
    Public Function SetBoxHasComments(ByVal MacNum As String, ByVal HasComments As Boolean) As Boolean

        If Me.InvokeRequired Then
            Return CBool(Invoke(New SetBoxHasCommentsDelegate(AddressOf SetBoxHasComments), MacNum, HasComments))
        End If

        Try
            If ExtractBoxMac(m_CurrNodeKey) = MacNum AndAlso MainTabControl.TabPages.ContainsKey(TabProperties) Then
                MainTabControl.TabPages(TabProperties).ImageIndex = If(HasComments, TAB_INFO_IMAGE, -1)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads from the database whether any device still needs an update or a reset, and shows the
    ''' stored state of every box in the tree, without reloading the open page. Thread safe.
    ''' </summary>
    Public Function RefreshUpdateRequired() As Boolean

        If Me.InvokeRequired Then
            Return CBool(Invoke(New RefreshUpdateRequiredDelegate(AddressOf RefreshUpdateRequired)))
        End If

        Try
            m_UpdateRequired = dbAccess.Boxes_AnyRequireUpdate(False)
            m_ResetRequired = dbAccess.Boxes_AnyRequireReset(False)
            Return SetupHWTree(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Set by the pages while they hold unapplied edits; the search box is off meanwhile.
    ''' </summary>
    Public Sub SetChangesPending(ByVal ChangedState As Boolean)

        Try
            m_ChangesPending = ChangedState
            If ehSearch IsNot Nothing Then RefreshSearchState()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Data changed since the snapshot was last saved (or opened). Thread safe.
    ''' </summary>
    Public Sub SetSaveRequired(ByVal IsRequired As Boolean)

        If Me.InvokeRequired Then
            Invoke(New SetSaveRequiredDelegate(AddressOf SetSaveRequired), IsRequired)
            Exit Sub
        End If

        m_SaveRequired = IsRequired

    End Sub

    ''' <summary>
    ''' Conflicts were found (or all were cleared); the toolbar's conflicts button shows it.
    ''' Thread safe.
    ''' </summary>
    Public Sub SetConflictsExist(ByVal AnyExist As Boolean)

        If Me.InvokeRequired Then
            Invoke(New SetConflictsExistDelegate(AddressOf SetConflictsExist), AnyExist)
            Exit Sub
        End If

        Try
            m_ConflictsExist = AnyExist
            tsButtonConflicts.Checked = AnyExist
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' True while the window shows that conflicts exist, so callers need not look for more.
    ''' </summary>
    Public ReadOnly Property ShowingConflicts() As Boolean
        Get
            Return m_ConflictsExist
        End Get
    End Property

    ''' <summary>
    ''' Shows the address of the network interface in use. Thread safe.
    ''' </summary>
    Private Sub SetNetworkStatus()

        Dim CurInterface As clsNetInterface

        If Me.InvokeRequired Then
            Invoke(New SetNetworkStatusDelegate(AddressOf SetNetworkStatus))
            Exit Sub
        End If

        Try
            CurInterface = clsNetInterface.GetCurrentInterface()
            If CurInterface Is Nothing OrElse CurInterface.IPAddr Is Nothing Then
                m_LastLocalIP = ""
                StatusLabelNetwork.Text = "No Network"
                StatusLabelNetwork.ToolTipText = "Select the network interface to use"
            Else
                m_LastLocalIP = CurInterface.IPAddr.ToString
                StatusLabelNetwork.Text = m_LastLocalIP
                StatusLabelNetwork.ToolTipText = CurInterface.MainDesc
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub SetStatusText(ByVal NumDisplayed As Integer, ByVal NumBusy As Integer, ByVal NumHardErr As Integer)

        Dim StatusText As String

        Try
            If NumDisplayed = 0 Then
                StatusText = "Ready"
            Else
                StatusText = "Devices: " & CStr(NumDisplayed - NumHardErr) & "    Loaded: " & CStr(NumBusy)
                If NumHardErr > 0 Then StatusText = StatusText & "    Hidden (invalid password): " & CStr(NumHardErr)
            End If
            StatusLabelMain.Text = StatusText
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Public Sub RefreshSecureComm(Optional ByVal SkipSummary As Boolean = False)

        USE_SECURE_COMM = GetBoolFromReg(REG_KEY_SECURE_COMM, REG_DEF_SECURE_COMM)
        RefreshSecureCommExt(SkipSummary)

    End Sub

    ''' <summary>
    ''' Shows on the status bar how many devices talk securely and whether secure communication is
    ''' required, then reloads the Summary page (it shows the same) unless SkipSummary. Thread safe.
    ''' </summary>
    Private Function RefreshSecureCommExt(ByVal SkipSummary As Boolean) As Boolean

        Dim NumSecure As Integer
        Dim NumOpen As Integer
        Dim LargeImg As Boolean

        If Me.InvokeRequired Then
            Return CBool(Invoke(New RefreshSecureCommExtDelegate(AddressOf RefreshSecureCommExt), SkipSummary))
        End If

        Try
            LargeImg = m_Scaler.UseLargeImages
            NumSecure = dbAccess.Boxes_GetNumWithSecureComms(True)
            NumOpen = dbAccess.Boxes_GetNumWithSecureComms(False)

            If NumSecure = 0 AndAlso NumOpen = 0 Then
                StatusLabelSecure.Image = If(LargeImg, My.Resources.LockGrayLarge, My.Resources.LockGraySmall)
                StatusLabelSecure.ToolTipText = "No devices are loaded"
            ElseIf NumOpen = 0 Then
                StatusLabelSecure.Image = If(LargeImg, My.Resources.LockClosedLarge, My.Resources.LockClosedSmall)
                StatusLabelSecure.ToolTipText = "All devices use secure communications"
            Else
                StatusLabelSecure.Image = If(LargeImg, My.Resources.LockOpenLarge, My.Resources.LockOpenSmall)
                StatusLabelSecure.ToolTipText = CStr(NumSecure) & " of " & CStr(NumSecure + NumOpen) & " devices use secure communications"
            End If

            StatusLabelProtocols.Visible = GetBoolFromReg(REG_KEY_COMM_STATUS, REG_DEF_COMM_STATUS)
            If USE_SECURE_COMM Then
                StatusLabelProtocols.Image = If(LargeImg, My.Resources.ShieldGreenLarge, My.Resources.ShieldGreenSmall)
                StatusLabelProtocols.ToolTipText = "Secure communication protocols are required"
            Else
                StatusLabelProtocols.Image = If(LargeImg, My.Resources.ShieldGrayLarge, My.Resources.ShieldGraySmall)
                StatusLabelProtocols.ToolTipText = "Secure communication protocols are not required"
            End If

            If Not SkipSummary AndAlso TypeOf m_CurrentForm Is frmSummary Then
                CType(m_CurrentForm, frmSummary).LoadData()
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shows the job name and its last upload on the job bar (when the job bar is switched on).
    ''' </summary>
    Private Function RefreshJobInfoBar() As Boolean

        Dim JobRec As VoipDataAccess.DataItems.dbJobInfo = Nothing

        If Me.InvokeRequired Then
            Return CBool(Invoke(New RefreshJobInfoBarDelegate(AddressOf RefreshJobInfoBar)))
        End If

        Try
            JobStatusStrip.Visible = GetBoolFromReg(REG_KEY_JOB_STATUS_BAR, REG_DEF_JOB_STATUS_BAR)

            If dbAccess.JobInfo_GetItem(1, JobRec) AndAlso JobRec IsNot Nothing Then
                lblJobInfo.Text = If(Len(JobRec.JobName) > 0, JobRec.JobName, "Job Information")
                If Len(JobRec.LastUploadName) > 0 Then
                    lblJobUpload.Text = " Last Upload : " & JobRec.LastUploadName & " " & JobRec.LastUploadTime
                Else
                    lblJobUpload.Text = " Last Upload : None"
                End If
                cmdJobClear.Enabled = True
            Else
                lblJobInfo.Text = "Job Information"
                lblJobUpload.Text = " Last Upload : None"
                cmdJobClear.Enabled = False
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Data kept apart from the devices (phone book, audio and control groups, scope, flasher
    ''' groups, security users) is present.
    ''' </summary>
    Private Function GlobalDataPresent() As Boolean

        Try
            If dbAccess.StaticCache_GetNumEntries() > 0 Then Return True
            If dbAccess.Groups_GetNumAudio() > 0 Then Return True
            If dbAccess.RelayGroup_GetNumGroups(False) > 0 Then Return True
            If dbAccess.ScopeItems_GetNumRecords() > 0 Then Return True
            If dbAccess.FlashGroups_AnyRecords() Then Return True
            If dbAccess.SecureUsers_GetNumUsers() > 0 Then Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return False

    End Function

#End Region

End Class   'partial class frmMaine 
