' Shows the settings page that belongs to the selected tab for the chosen device, and offers to
' save or drop edits made on that page. SetupInfoForBox reads the selected tab's name and takes
' the MAC from the node key. If the page already on show has the right type, it reloads that page;
' otherwise CloseCurrentForm removes the old page and a new form is embedded in the tab page,
' docked to fill it. m_CurrentForm holds the single page on show and is shared by every method
' here. When the user drops edits, SaveCurrentFormData uses m_ChangesPending and m_CurrNodeKey to
' hand back to SetupInfoForBox, and GetCurrentVisibleForm reports the page's class name to
' callers.
Imports VoipDeviceInfo

Partial Friend Class frmMaine
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Returns True when a new page was placed or when a reused page's LoadData reported success.
    ''' Returns False when closing the old page failed, or when anything throws before the result is
    ''' set. It also returns False when the tab name matches none of the cases: the old page is then
    ''' closed and nothing replaces it.
    ''' </summary>
    Private Function SetupInfoForBox(ByVal NodeKey As String) As Boolean
        ' TmpBool is the running result, returned from both the normal path and the Catch, so
        ' whatever it holds when an exception is thrown is what the caller gets.
        Dim TmpBool As Boolean
        Dim TmpMac As String = ""
        ' LastCardNum, LastPortNum and TmprMac are copied from a Channels or Inputs page before
        ' that page is replaced, so the other of the two pages can open at the same card and port.
        Dim LastCardNum As Integer
        Dim LastPortNum As Integer
        Dim TmprMac As String
        ' FrmSize becomes the scaled scroll margin for new pages only; on the reuse path it stays
        ' 0 by 0 and is never applied.
        Dim FrmSize As Size
        Dim XOffset As Integer
        Dim YOffset As Integer
        ' HasChannels and HasInputs record which of those two pages was on show before this call;
        ' HasSerialCards is looked up only when one of them is set.
        Dim HasChannels As Boolean
        Dim HasInputs As Boolean
        Dim HasSerialCards As Boolean
        ' CloseCurrentFormResult gates the whole page build: a reused page counts as a successful
        ' close, and a failed close stops the build.
        Dim CloseCurrentFormResult As Boolean
        ' SameFormType is True only when a page is on show and it already has the class the
        ' selected tab needs, which lets the code refresh the page instead of rebuilding it.
        Dim SameFormType As Boolean

        Dim Boxes_PropType As DeviceEnums.PropTypes
        Dim CurTabName As String

        ' CurrentTab stays Nothing when the tab control has no tabs or none is selected, and
        ' CurTabName then keeps its initial value.
        Dim CurrentTab As TabPage = Nothing

        Try
            TmpBool = False
            SameFormType = False
            ' The default cursor is put back in Finally, whether the method succeeds, fails or
            ' throws.
            Cursor = Cursors.WaitCursor

            CurTabName = ""
            TmprMac = ""
            HasChannels = False
            HasInputs = False
            HasSerialCards = False
            FrmSize = New Size(0, 0)
            ' Both checks guard the read of SelectedTab, so an empty tab control never raises an
            ' error here.
            If MainTabControl.TabCount > 0 Then
                If MainTabControl.SelectedTab IsNot Nothing Then
                    CurrentTab = MainTabControl.SelectedTab
                    CurTabName = CurrentTab.Name
                End If
            End If

            ' intDevType is -1 until a database lookup runs; both later uses pass it through
            ' DEVINFO.IsValidDevice before indexing DEVINFO.Item.
            Dim intDevType As Integer = -1
            ' Boxes_PropType is read only by the System Properties branches and keeps 0 unless
            ' that tab is selected and the device type is valid.
            Boxes_PropType = 0

            ' The MAC is taken from the node key once and handed to whichever page ends up on
            ' show, new or reused.
            TmpMac = ExtractBoxMac(NodeKey)
            ' Only the System Properties tab can show two different classes, so the device type is
            ' fetched just for it. The property type then chooses between the UPI page and the
            ' general page, both in the type check and in the build step.
            If CurTabName = TabSystemProps Then
                intDevType = dbAccess.Boxes_GetDeviceType(TmpMac)
                If DEVINFO.IsValidDevice(intDevType) Then
                    Boxes_PropType = DEVINFO.Item(intDevType).PropType
                End If
            End If

            ' With no page on show, SameFormType stays False and no card or port state is saved,
            ' so a fresh page is always built.
            If m_CurrentForm IsNot Nothing Then
                ' Each case asks whether the page on show is an instance of the class the selected
                ' tab displays; IsInstanceOfType also accepts subclasses of that class.
                Select Case CurTabName
                    Case TabSummary
                        SameFormType = GetType(frmSummary).IsInstanceOfType(m_CurrentForm)
                    Case TabHwOptions
                        SameFormType = GetType(frmHwOptions).IsInstanceOfType(m_CurrentForm)
                    Case TabProperties
                        SameFormType = GetType(frmProperties).IsInstanceOfType(m_CurrentForm)
                    Case TabNetwork
                        SameFormType = GetType(frmNetworkBox).IsInstanceOfType(m_CurrentForm)
                    Case TabInformaCast
                        SameFormType = GetType(frmInformaCast).IsInstanceOfType(m_CurrentForm)
                    Case TabTime
                        SameFormType = GetType(frmTime).IsInstanceOfType(m_CurrentForm)
                    Case TabSystemProps
                        ' The expected class depends on the device: a UPI property type expects
                        ' frmUPIProps and any other type expects frmSystemProps. Moving on this
                        ' tab between devices of the two kinds therefore rebuilds the page.
                        If Boxes_PropType = DeviceEnums.PropTypes.UPI Then
                            SameFormType = GetType(frmUPIProps).IsInstanceOfType(m_CurrentForm)
                        Else
                            SameFormType = GetType(frmSystemProps).IsInstanceOfType(m_CurrentForm)
                        End If
                    Case TabSerialCards
                        SameFormType = GetType(frmSerialCards).IsInstanceOfType(m_CurrentForm)
                    Case TabTalkback
                        SameFormType = GetType(frmTalkback).IsInstanceOfType(m_CurrentForm)
                    Case TabChannels
                        SameFormType = GetType(frmChannels).IsInstanceOfType(m_CurrentForm)
                    Case TabInputs
                        SameFormType = GetType(frmInputs).IsInstanceOfType(m_CurrentForm)
                    Case TabHybridInputs
                        SameFormType = GetType(frmHybridInputs).IsInstanceOfType(m_CurrentForm)
                    Case TabRelays
                        SameFormType = GetType(frmRelays).IsInstanceOfType(m_CurrentForm)
                    Case TabVirtRelays
                        SameFormType = GetType(frmVirtRelays).IsInstanceOfType(m_CurrentForm)
                    Case TabAuxInputs
                        SameFormType = GetType(frmAuxInputs).IsInstanceOfType(m_CurrentForm)
                    Case TabFlashers
                        SameFormType = GetType(frmFlashers).IsInstanceOfType(m_CurrentForm)
                    Case TabSchedule
                        SameFormType = GetType(frmRelaySchedule).IsInstanceOfType(m_CurrentForm)
                    Case TabLedCtrl
                        SameFormType = GetType(frmLedCtrl).IsInstanceOfType(m_CurrentForm)
                    Case TabVideo
                        SameFormType = GetType(frmVideo).IsInstanceOfType(m_CurrentForm)
                    Case TabSign
                        SameFormType = GetType(frmSign).IsInstanceOfType(m_CurrentForm)
                    Case TabSerialProps
                        SameFormType = GetType(frmSerialProps).IsInstanceOfType(m_CurrentForm)
                    Case TabStrobe
                        SameFormType = GetType(frmStrobe).IsInstanceOfType(m_CurrentForm)
                    Case TabThreatLevels
                        SameFormType = GetType(frmThreatLevels).IsInstanceOfType(m_CurrentForm)
                    Case TabSynApps
                        SameFormType = GetType(frmSynApps).IsInstanceOfType(m_CurrentForm)
                    Case TabPolycom
                        SameFormType = GetType(frmPolycom).IsInstanceOfType(m_CurrentForm)
                    Case TabCistera
                        SameFormType = GetType(frmCistera).IsInstanceOfType(m_CurrentForm)
                    Case TabGroups
                        SameFormType = GetType(frmGroupsBox).IsInstanceOfType(m_CurrentForm)
                    Case TabSIP
                        SameFormType = GetType(frmSIP).IsInstanceOfType(m_CurrentForm)
                    Case TabNortel
                        SameFormType = GetType(frmNortel).IsInstanceOfType(m_CurrentForm)
                    Case TabRouter
                        SameFormType = GetType(frmRouterMain).IsInstanceOfType(m_CurrentForm)
                    Case TabSupervision
                        SameFormType = GetType(frmDevSuper).IsInstanceOfType(m_CurrentForm)
                End Select

                'If current form is channels or inputs, try to select same card/point
                If GetType(frmChannels).IsInstanceOfType(m_CurrentForm) Then
                    ' The MAC, card and port are read from the page about to be replaced, so they
                    ' survive after CloseCurrentForm disposes it.
                    TmprMac = CType(m_CurrentForm, frmChannels).MacNum
                    LastCardNum = CType(m_CurrentForm, frmChannels).LastCardNum
                    LastPortNum = CType(m_CurrentForm, frmChannels).LastPortNum
                    HasChannels = True
                ElseIf GetType(frmInputs).IsInstanceOfType(m_CurrentForm) Then
                    ' For example, leaving an Inputs page on card 2, port 3 of MAC A stores A, 2
                    ' and 3 here, so a new Channels page for MAC A can open at card 2, port 3.
                    TmprMac = CType(m_CurrentForm, frmInputs).MacNum
                    LastCardNum = CType(m_CurrentForm, frmInputs).LastCardNum
                    LastPortNum = CType(m_CurrentForm, frmInputs).LastPortNum
                    HasInputs = True
                End If

                ' HasSerialCards is read for the newly chosen device (TmpMac), not for the old
                ' page's MAC; the MAC comparison in the build step covers the case where the two
                ' differ.
                If HasChannels Or HasInputs Then
                    'Do we know the paging box has serial cards
                    intDevType = dbAccess.Boxes_GetDeviceType(TmpMac)
                    ' An invalid device type leaves HasSerialCards False, and then no card or port
                    ' is carried over to the new page.
                    If DEVINFO.IsValidDevice(intDevType) Then
                        HasSerialCards = DEVINFO.Item(intDevType).HasSerialCards
                    End If
                End If
            End If

            ' A page of the right class is kept and only reloaded. Any other page, even one for
            ' the same device, is closed first.
            If SameFormType Then
                CloseCurrentFormResult = True
            Else
                CloseCurrentFormResult = CloseCurrentForm()
                ' A margin of 5 is scaled for the current display through m_Scaler and becomes the
                ' auto-scroll margin of every new page.
                XOffset = m_Scaler.ScaleWidthByCurrent(5)
                YOffset = m_Scaler.ScaleHeightByCurrent(5)
                FrmSize = New Size(XOffset, YOffset)
            End If

            ' If closing the old page failed, nothing is built and the method returns False.
            If CloseCurrentFormResult Then
                ' Every case follows one pattern. A reused page gets the new MacNum and reloads
                ' through LoadData, whose result is returned. A new page is made non-top-level,
                ' docked to fill the tab, given auto-scroll and the scaled margin, added to the
                ' tab's Controls, shown and stored in m_CurrentForm; the result is then True with
                ' no LoadData call made here.
                Select Case CurTabName
                    Case TabSummary
                        'Summary
                        If SameFormType Then
                            ' Every reuse branch keeps the same order: MacNum is assigned first,
                            ' then LoadData is called.
                            With CType(m_CurrentForm, frmSummary)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim Summary As New frmSummary
                            With Summary
                                ' TopLevel must be False before a form can be added to another
                                ' control's Controls collection; WinForms raises an exception
                                ' otherwise.
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                ' Adding the form to the tab's Controls makes the tab page its
                                ' Parent, which CloseCurrentForm later uses to detach it.
                                CurrentTab.Controls.Add(Summary)
                                .Show()
                            End With
                            ' m_CurrentForm now refers to the new page; SaveCurrentFormData,
                            ' CloseCurrentForm and GetCurrentVisibleForm all work from this field.
                            m_CurrentForm = Summary
                            ' True here only means the page was placed and shown; no load result
                            ' is checked on this path.
                            TmpBool = True
                        End If
                    ' The hardware options page reloads through the parameterless LoadData.
                    ' SaveCurrentFormData calls its typed SaveData rather than the late-bound one.
                    Case TabHwOptions
                        'Hardware Options
                        If SameFormType Then
                            With CType(m_CurrentForm, frmHwOptions)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim HwOptions As New frmHwOptions
                            With HwOptions
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(HwOptions)
                                .Show()
                            End With
                            m_CurrentForm = HwOptions
                            TmpBool = True
                        End If

                    ' Like the summary case, this page's reuse path calls LoadData with no
                    ' arguments.
                    Case TabProperties
                        'Properties
                        If SameFormType Then
                            With CType(m_CurrentForm, frmProperties)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim Properties As New frmProperties
                            With Properties
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Properties)
                                .Show()
                            End With
                            m_CurrentForm = Properties
                            TmpBool = True
                        End If
                    ' The network page follows the same pattern, with a parameterless reload.
                    Case TabNetwork
                        'Network Options
                        If SameFormType Then
                            With CType(m_CurrentForm, frmNetworkBox)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else

                            Dim Network As New frmNetworkBox
                            With Network
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Network)
                                .Show()
                            End With
                            m_CurrentForm = Network
                            TmpBool = True
                        End If

                    ' From here on, most reuse paths pass True as a single LoadData argument; the
                    ' pages reloaded without arguments are the summary, hardware options,
                    ' properties, network, talkback, aux relays, LED, groups, router and two
                    ' others.
                    Case TabInformaCast
                        'Informacast
                        If SameFormType Then
                            With CType(m_CurrentForm, frmInformaCast)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim Informacast As New frmInformaCast
                            With Informacast
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Informacast)
                                .Show()
                            End With
                            m_CurrentForm = Informacast
                            TmpBool = True
                        End If
                    ' Time page: single-argument reload on reuse, standard build otherwise.
                    Case TabTime
                        'Time
                        If SameFormType Then
                            With CType(m_CurrentForm, frmTime)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim Time As New frmTime
                            With Time
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Time)
                                .Show()
                            End With
                            m_CurrentForm = Time
                            TmpBool = True
                        End If

                    Case TabSystemProps
                        'System Propeties
                        If Boxes_PropType = DeviceEnums.PropTypes.UPI Then
                            If SameFormType Then
                                With CType(m_CurrentForm, frmUPIProps)
                                    .MacNum = TmpMac
                                    TmpBool = .LoadData(True)
                                End With
                            Else
                                Dim SysProps As New frmUPIProps
                                With SysProps
                                    .TopLevel = False
                                    .MacNum = TmpMac
                                    .Dock = DockStyle.Fill
                                    .AutoScroll = True
                                    .AutoScrollMargin = FrmSize
                                    CurrentTab.Controls.Add(SysProps)
                                    .Show()
                                End With
                                m_CurrentForm = SysProps
                                TmpBool = True
                            End If
                        Else
                            'Something else
                            If SameFormType Then
                                ' The general system properties page is used for every property
                                ' type other than UPI, including the 0 left when no valid device
                                ' type was found.
                                With CType(m_CurrentForm, frmSystemProps)
                                    .MacNum = TmpMac
                                    TmpBool = .LoadData(True)
                                End With
                            Else
                                Dim SysProps As New frmSystemProps
                                With SysProps
                                    .TopLevel = False
                                    .MacNum = TmpMac
                                    .Dock = DockStyle.Fill
                                    .AutoScroll = True
                                    .AutoScrollMargin = FrmSize
                                    CurrentTab.Controls.Add(SysProps)
                                    .Show()
                                End With
                                m_CurrentForm = SysProps
                                TmpBool = True
                            End If
                        End If
                    ' The serial cards page also has a typed SaveData call in SaveCurrentFormData;
                    ' here it follows the standard pattern with a single-argument reload.
                    Case TabSerialCards
                        'Serial Cards
                        If SameFormType Then
                            With CType(m_CurrentForm, frmSerialCards)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim SerialCards As New frmSerialCards
                            With SerialCards
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(SerialCards)
                                .Show()
                            End With
                            m_CurrentForm = SerialCards
                            TmpBool = True
                        End If

                    ' Talkback reloads with no arguments when reused.
                    Case TabTalkback
                        'TalkBack
                        If SameFormType Then
                            With CType(m_CurrentForm, frmTalkback)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim TalkBack As New frmTalkback
                            With TalkBack
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(TalkBack)
                                .Show()
                            End With
                            m_CurrentForm = TalkBack
                            TmpBool = True
                        End If

                    Case TabChannels
                        'Channels
                        If SameFormType Then
                            With CType(m_CurrentForm, frmChannels)
                                .MacNum = TmpMac
                                ' Channels and Inputs reload with two arguments. A reused page
                                ' keeps its own card and port choice, because InitCardNum and
                                ' InitPortNum are set only on new pages.
                                TmpBool = .LoadData(True, True)
                            End With
                        Else
                            Dim Channels As New frmChannels
                            With Channels
                                .TopLevel = False
                                .MacNum = TmpMac
                                ' Restoring needs all three conditions: the previous page was
                                ' Inputs, the device type has serial cards, and the old MAC equals
                                ' the new one. For example, Inputs on MAC A at card 1, port 4,
                                ' then the Channels tab for the same node gives InitCardNum 1 and
                                ' InitPortNum 4; choosing MAC B instead leaves both unset.
                                If HasInputs And HasSerialCards Then
                                    'If the Box is same as the one with the saved tags, then restore them
                                    If TmpMac = TmprMac Then
                                        ' InitCardNum and InitPortNum are set before Show, so they
                                        ' are in place before the form's Load event runs.
                                        .InitCardNum = LastCardNum
                                        .InitPortNum = LastPortNum
                                    End If
                                End If
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Channels)
                                .Show()
                            End With
                            m_CurrentForm = Channels
                            TmpBool = True
                        End If

                    Case TabInputs
                        'Analog Inputs
                        If SameFormType Then
                            With CType(m_CurrentForm, frmInputs)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True, True)
                            End With
                        Else
                            Dim Inputs As New frmInputs
                            With Inputs
                                .TopLevel = False
                                .MacNum = TmpMac
                                ' This mirrors the Channels case: state is carried over from a
                                ' Channels page on the same MAC when the device type has serial
                                ' cards.
                                If HasChannels And HasSerialCards Then
                                    'If the Box is same as the one with the saved tags, then restore them
                                    If TmpMac = TmprMac Then
                                        .InitCardNum = LastCardNum
                                        .InitPortNum = LastPortNum
                                    End If
                                End If

                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Inputs)
                                .Show()
                            End With
                            m_CurrentForm = Inputs
                            TmpBool = True
                        End If

                    ' Hybrid inputs take no part in the card and port carry-over; only Channels
                    ' and Inputs record or restore it.
                    Case TabHybridInputs
                        'Hybrid Inputs
                        If SameFormType Then
                            With CType(m_CurrentForm, frmHybridInputs)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim HybridInputs As New frmHybridInputs
                            With HybridInputs
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(HybridInputs)
                                .Show()
                            End With
                            m_CurrentForm = HybridInputs
                            TmpBool = True
                        End If

                    Case TabRelays
                        'Relays
                        If SameFormType Then
                            With CType(m_CurrentForm, frmRelays)
                                .MacNum = TmpMac
                                ' The Relays page reloads with five True arguments, more than any
                                ' other page here.
                                TmpBool = .LoadData(True, True, True, True, True)
                            End With
                        Else
                            Dim Relays As New frmRelays
                            With Relays
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Relays)
                                .Show()
                            End With
                            m_CurrentForm = Relays
                            TmpBool = True
                        End If

                    ' Aux relays reload with the parameterless LoadData.
                    Case TabVirtRelays
                        'Aux Relays
                        If SameFormType Then
                            With CType(m_CurrentForm, frmVirtRelays)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim AuxRelays As New frmVirtRelays
                            With AuxRelays
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(AuxRelays)
                                .Show()
                            End With
                            m_CurrentForm = AuxRelays
                            TmpBool = True
                        End If
                    ' Aux inputs use the single-argument reload.
                    Case TabAuxInputs
                        'Aux Inputs
                        If SameFormType Then
                            With CType(m_CurrentForm, frmAuxInputs)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim AuxInputs As New frmAuxInputs
                            With AuxInputs
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(AuxInputs)
                                .Show()
                            End With
                            m_CurrentForm = AuxInputs
                            TmpBool = True
                        End If
                    ' Flashers use the single-argument reload; the build path is the standard one.
                    Case TabFlashers
                        'Flashers
                        If SameFormType Then
                            With CType(m_CurrentForm, frmFlashers)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim Flashers As New frmFlashers
                            With Flashers
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Flashers)
                                .Show()

                            End With
                            m_CurrentForm = Flashers
                            TmpBool = True
                        End If
                    ' The schedule page uses frmRelaySchedule and reloads with a single argument.
                    Case TabSchedule
                        'Schedule
                        If SameFormType Then
                            With CType(m_CurrentForm, frmRelaySchedule)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim RelaySchedule As New frmRelaySchedule
                            With RelaySchedule
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(RelaySchedule)
                                .Show()
                            End With
                            m_CurrentForm = RelaySchedule
                            TmpBool = True
                        End If
                    ' LED controls reload without arguments.
                    Case TabLedCtrl
                        'LED Controls
                        If SameFormType Then
                            With CType(m_CurrentForm, frmLedCtrl)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim Led As New frmLedCtrl
                            With Led
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Led)
                                .Show()
                            End With
                            m_CurrentForm = Led
                            TmpBool = True
                        End If
                    ' Video uses the single-argument reload.
                    Case TabVideo
                        'Video
                        If SameFormType Then
                            With CType(m_CurrentForm, frmVideo)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim Video As New frmVideo
                            With Video
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Video)
                                .Show()
                            End With
                            m_CurrentForm = Video
                            TmpBool = True
                        End If

                    ' Sign controls use the single-argument reload.
                    Case TabSign
                        'Sign Controls
                        If SameFormType Then
                            With CType(m_CurrentForm, frmSign)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim Sign As New frmSign
                            With Sign
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Sign)
                                .Show()
                            End With
                            m_CurrentForm = Sign
                            TmpBool = True
                        End If
                    ' Serial properties use the single-argument reload and are separate from the
                    ' serial cards page above.
                    Case TabSerialProps
                        'Serial Properties
                        If SameFormType Then
                            With CType(m_CurrentForm, frmSerialProps)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim SerialProps As New frmSerialProps
                            With SerialProps
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(SerialProps)
                                .Show()
                            End With
                            m_CurrentForm = SerialProps
                            TmpBool = True
                        End If

                        'Strobe Controls
                    Case TabStrobe
                        ' Strobe controls use the single-argument reload.
                        If SameFormType Then
                            With CType(m_CurrentForm, frmStrobe)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim Strobe As New frmStrobe
                            With Strobe
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Strobe)
                                .Show()
                            End With
                            m_CurrentForm = Strobe
                            TmpBool = True
                        End If

                    ' Threat levels use the single-argument reload.
                    Case TabThreatLevels
                        'Threat Levels
                        If SameFormType Then
                            With CType(m_CurrentForm, frmThreatLevels)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim ThreatLevels As New frmThreatLevels
                            With ThreatLevels
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(ThreatLevels)
                                .Show()
                            End With
                            m_CurrentForm = ThreatLevels
                            TmpBool = True
                        End If
                    Case TabSynApps
                        'Syn Apps
                        If SameFormType Then
                            With CType(m_CurrentForm, frmSynApps)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim SynApps As New frmSynApps
                            With SynApps
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(SynApps)
                                .Show()
                            End With
                            m_CurrentForm = SynApps
                            TmpBool = True
                        End If
                    Case TabPolycom
                        'Polycom
                        If SameFormType Then
                            With CType(m_CurrentForm, frmPolycom)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim Polycom As New frmPolycom
                            With Polycom
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Polycom)
                                .Show()
                            End With
                            m_CurrentForm = Polycom
                            TmpBool = True
                        End If
                    ' This page is reloaded with the parameterless LoadData when reused.
                    Case TabCistera
                        'Cistera
                        If SameFormType Then
                            With CType(m_CurrentForm, frmCistera)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim Cistera As New frmCistera
                            With Cistera
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Cistera)
                                .Show()
                            End With
                            m_CurrentForm = Cistera
                            TmpBool = True
                        End If

                    ' The groups page is the only one here given settings beyond MacNum when
                    ' built.
                    Case TabGroups
                        'Groups
                        If SameFormType Then
                            With CType(m_CurrentForm, frmGroupsBox)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim Groups As New frmGroupsBox
                            With Groups
                                .TopLevel = False
                                .MacNum = TmpMac
                                ' Only a new Groups page gets SingleChannel 0 and ShowSingle
                                ' False; a reused page keeps whatever values it had.
                                .SingleChannel = 0
                                .ShowSingle = False
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Groups)
                                .Show()
                            End With
                            m_CurrentForm = Groups
                            TmpBool = True
                        End If
                    Case TabSIP
                        'SIP
                        If SameFormType Then
                            With CType(m_CurrentForm, frmSIP)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim SIP As New frmSIP
                            With SIP
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(SIP)
                                .Show()
                            End With
                            m_CurrentForm = SIP
                            TmpBool = True
                        End If

                    ' This page reloads without arguments, like the router page below.
                    Case TabNortel
                        'Nortel
                        If SameFormType Then
                            With CType(m_CurrentForm, frmNortel)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim Nortel As New frmNortel
                            With Nortel
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Nortel)
                                .Show()
                            End With
                            m_CurrentForm = Nortel
                            TmpBool = True
                        End If

                    ' The router page uses frmRouterMain and reloads with no arguments.
                    Case TabRouter
                        'Router
                        If SameFormType Then
                            With CType(m_CurrentForm, frmRouterMain)
                                .MacNum = TmpMac
                                TmpBool = .LoadData
                            End With
                        Else
                            Dim Router As New frmRouterMain
                            With Router
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(Router)
                                .Show()
                            End With
                            m_CurrentForm = Router
                            TmpBool = True
                        End If

                    ' Supervision uses frmDevSuper and the single-argument reload; it is the last
                    ' tab this method knows.
                    Case TabSupervision
                        'Supervision
                        If SameFormType Then
                            With CType(m_CurrentForm, frmDevSuper)
                                .MacNum = TmpMac
                                TmpBool = .LoadData(True)
                            End With
                        Else
                            Dim DevSuper As New frmDevSuper
                            With DevSuper
                                .TopLevel = False
                                .MacNum = TmpMac
                                .Dock = DockStyle.Fill
                                .AutoScroll = True
                                .AutoScrollMargin = FrmSize
                                CurrentTab.Controls.Add(DevSuper)
                                .Show()
                            End With
                            m_CurrentForm = DevSuper
                            TmpBool = True
                        End If
                End Select
                ' This runs only after a new page was placed. A reused page keeps the scroll
                ' settings chosen when it was built.
                If (Not SameFormType) AndAlso CurrentTab IsNot Nothing And m_CurrentForm IsNot Nothing Then
                    ' Only one of the page and the tab page scrolls: a page that scrolls itself
                    ' turns the tab's scrolling off, and otherwise the tab scrolls the page.
                    If m_CurrentForm.AutoScroll Then
                        CurrentTab.AutoScroll = False
                        ' Mono's Show scrolls the page to its first control's right edge; the page
                        ' starts at its top left, as under Windows
                        m_CurrentForm.AutoScrollPosition = Point.Empty
                    Else
                        CurrentTab.AutoScroll = True
                    End If
                End If
            End If

            ' On the normal path the result is True for a new page, LoadData's result for a reused
            ' page, and False when nothing was placed.
            SetupInfoForBox = TmpBool
        Catch ex As Exception
            ' Exceptions are logged through Trace and not rethrown. TmpBool is returned as it
            ' stood when the exception occurred, so an exception after a successful LoadData still
            ' yields True.
            Trace.WriteLine(ex.ToString)
            SetupInfoForBox = TmpBool
        Finally
            ' This restores the default cursor rather than whatever cursor was set before the
            ' call.
            Cursor = Cursors.Default
        End Try
    End Function


    ''' <summary>
    ''' Offers to save the changes pending on the open settings page. Returns True when nothing was
    ''' pending or the page saved. Returns False with Cancelled set when the user chose not to save
    ''' (the changes are dropped and, with ReloadOnDiscard, the page shows the stored values
    ''' again), and False alone when the save failed or the user cancelled.
    ''' </summary>
    Private Function SaveCurrentFormData(ByRef Cancelled As Boolean, Optional ByVal ReloadOnDiscard As Boolean = True) As Boolean

        ' MsgShown is passed ByRef to the page's SaveData, which can set it when it has already
        ' told the user about a problem; the generic error box below appears only when it stays
        ' False.
        Dim MsgShown As Boolean
        Dim AutoCodeError As Boolean
        Dim Saved As Boolean
        ' PageForm is typed Object so SaveData can be called late-bound on any page class. The
        ' call is resolved at run time, and a page without a matching SaveData raises an exception
        ' that the Catch turns into False.
        Dim PageForm As Object

        Try
            ' Cancelled is reset first, so it ends up True only on the No answer.
            Cancelled = False

            ' When nothing is pending or no page is on show, there is nothing to save, and the
            ' method returns True without asking.
            If Not m_ChangesPending OrElse m_CurrentForm Is Nothing Then Return True

            ' Yes saves, No drops the edits, and Cancel or closing the box falls to Case Else,
            ' which returns False and leaves the pending flag set.
            Select Case MsgBox("Save the changes made to the current device settings?", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, _
                               "Save Changes")
                Case MsgBoxResult.Yes
                    Cursor = Cursors.WaitCursor
                    ' These two pages must be applied or cancelled on the page itself; they say so
                    If TypeOf m_CurrentForm Is frmHwOptions Then
                        Saved = CType(m_CurrentForm, frmHwOptions).SaveData(True, MsgShown)
                    ElseIf TypeOf m_CurrentForm Is frmSerialCards Then
                        Saved = CType(m_CurrentForm, frmSerialCards).SaveData(True, MsgShown, AutoCodeError)
                    Else
                        PageForm = m_CurrentForm
                        ' CBool converts whatever the late-bound SaveData returns; a value that
                        ' cannot become a Boolean raises an exception and lands in the Catch.
                        Saved = CBool(PageForm.SaveData(MsgShown))
                    End If
                    ' The cursor is reset here so the message box below shows with the normal
                    ' cursor; Finally resets it again.
                    Cursor = Cursors.Default

                    If Saved Then
                        ' The pending flag is cleared only after a successful save. A failed save
                        ' keeps the flag, so the next call prompts again.
                        SetChangesPending(False)
                    ElseIf Not MsgShown Then
                        MsgBox("The changes could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
                    End If
                    Return Saved

                Case MsgBoxResult.No
                    ' Cancelled set to True is how callers tell "user declined to save" apart from
                    ' a failed save or Cancel, which both return False with Cancelled False.
                    Cancelled = True
                    SetChangesPending(False)
                    ' The reload runs only when ReloadOnDiscard is True and m_CurrNodeKey is a
                    ' device node. If the same tab is still selected, SetupInfoForBox finds a page
                    ' of the same class and reloads it through LoadData instead of rebuilding it.
                    If ReloadOnDiscard AndAlso IsBoxNode(m_CurrNodeKey) Then SetupInfoForBox(m_CurrNodeKey)
                    Return False

                Case Else
                    Return False
            End Select

        Catch ex As Exception
            ' An exception from a page's SaveData is logged and reported as a failed save;
            ' Cancelled keeps whatever value it already had.
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' The cursor is reset on every exit path, including the early Return statements and
            ' exceptions.
            Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Closes and disposes the settings page shown in the tabs.
    ''' </summary>
    Private Function CloseCurrentForm() As Boolean

        Dim OldForm As Form

        Try
            ' With no page on show there is nothing to close, and True is returned.
            If m_CurrentForm IsNot Nothing Then
                OldForm = m_CurrentForm
                ' The field is cleared before the page is removed and closed. Even if a later step
                ' throws, m_CurrentForm no longer refers to the old page, so the next
                ' SetupInfoForBox builds a fresh one.
                m_CurrentForm = Nothing
                ' Removing the page from its parent's Controls detaches the embedded form from the
                ' tab page; a page with no parent skips this step.
                If OldForm.Parent IsNot Nothing Then OldForm.Parent.Controls.Remove(OldForm)
                OldForm.Close()
                ' Dispose is called after Close so the page's resources are released whatever
                ' Close did.
                OldForm.Dispose()
            End If
            Return True
        Catch ex As Exception
            ' Any exception is logged and reported as False, which makes SetupInfoForBox skip
            ' building a new page.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Type name of the settings page on show (for example "frmTime"), or "" when none is.
    ''' </summary>
    Public Function GetCurrentVisibleForm() As String

        Try
            ' A page counts as visible only while MainTabControl is visible; with the tabs hidden
            ' the answer is empty, even though m_CurrentForm may still hold a page.
            If m_CurrentForm IsNot Nothing AndAlso MainTabControl.Visible Then
                ' GetType().Name gives the class name without its namespace.
                Return m_CurrentForm.GetType().Name
            End If
        Catch ex As Exception
            ' The exception is only logged; control then falls through to the empty result.
            Trace.WriteLine(ex.ToString)
        End Try

        Return ""

    End Function

End Class
