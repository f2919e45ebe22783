' Configures the channel form's controls from a device record and its feature set: which command
' buttons show, how many station tabs exist and how wide they are, which card and port start
' selected, and what the auto-destination lists and status tooltip hold. SetupCardList fills the
' card combo and m_CardInfo and sets m_HasSerialCards. SetupTabsForActiveCard then builds tabs for
' the selected card, and SetMainControlStates reads both the flag and the selected card.
' SetMainControlStates also sets m_HasCallStatus and m_HasAudioStatus, which SetupStatusButton
' reads later. Most routines trap exceptions, write them to Trace and return False instead of
' throwing.
Imports System.Text
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataTables

Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

#Region "Controls"

#End Region

#Region "Member Variables"

#End Region

#Region "Control Management"

    ''' <summary>
    ''' Decides which command buttons are visible for the device in BoxRec, based on its type,
    ''' firmware version and FeatSet. It returns False if the security-setting query fails or an
    ''' exception occurs, but a failed query does not stop the other buttons from being set. It
    ''' reads m_HasSerialCards and the card combo, so SetupCardList should run before it.
    ''' </summary>
    Private Function SetMainControlStates(ByVal BoxRec As dbBox, ByVal FeatSet As FeatureSet) As Boolean

        Const RoutineName As String = "SetMainControlStates"

        Dim Success As Boolean
        Dim DevType As Integer
        Dim VersObj As Version
        Dim DispGroups As Boolean
        Dim DispSecurity As Boolean
        Dim DispSample As Boolean
        Dim AnyToneVols As Boolean
        Dim DispVolume As Boolean
        Dim HasTabs As Boolean
        Dim IsEnforced As Boolean

        Try

            Success = True
            ' Both status flags are cleared here and set again only below. With no tabs or no box
            ' record they stay False, so SetupStatusButton then adds no status lines.
            m_HasCallStatus = False
            m_HasAudioStatus = False

            ' The tab count stands for whether any station is being edited. With zero tabs, the
            ' main panel and the apply, cancel and copy buttons are hidden together.
            HasTabs = (TabControl1.TabCount > 0)
            PanelMain.Visible = HasTabs
            PanelButtons.Visible = HasTabs
            cmdApply.Visible = HasTabs
            cmdCancel.Visible = HasTabs
            cmdCopy.Visible = HasTabs

            If Not HasTabs Or BoxRec Is Nothing Then

                cmdGroups.Visible = False
                cmdSecurity.Visible = False
                cmdSamplePage.Visible = False
                cmdVolume.Visible = False
                cmdToneVolumes.Visible = False
                cmdStatusReport.Visible = False

            Else

                DevType = BoxRec.DevType
                VersObj = BoxRec.GetVersion

                ' IsEnforced is only set by this call, so if the call fails the security button
                ' stays hidden. The call's result also becomes this method's result.
                If Not dbAccess.SecureSystem_GetUseSecurity(IsEnforced) Then Success = False

                '--- Show the security button?
                If IsEnforced Then
                    ' The button shows if the device supports secure destinations or secure
                    ' sources for this feature set and version. The second check runs only when
                    ' the first one fails.
                    DispSecurity = DEVINFO(DevType).SecureDest.HasFeature(FeatSet, VersObj)
                    If Not DispSecurity Then
                        DispSecurity = DEVINFO(DevType).SecureSource.HasFeature(FeatSet, VersObj)
                    End If
                End If
                cmdSecurity.Visible = DispSecurity

                '--- Show the groups only for supported devices with channel groups
                If DEVINFO(DevType).GroupMembers.HasFeature(VersObj) Then

                    ' Devices without serial cards always show the groups button once the device
                    ' supports group members. Devices with cards show it only when the selected
                    ' card's CardItem reports groups, and show nothing when no card is selected.
                    If Not m_HasSerialCards Then

                        DispGroups = True

                    ElseIf cboCardNum.SelectedIndex >= 0 Then

                        Dim Item As clsItemForList = cboCardNum.SelectedItem
                        DispGroups = GetCardItem(Item.ItemVal).HasGroups

                    End If

                End If
                cmdGroups.Visible = DispGroups

                '--- Show the tones button?
                If FeatSet IsNot Nothing Then
                    Dim ToneFeats As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VolumeOffset)
                    ' VolOffset_Main alone does not justify the button. A device whose only page tone
                    ' feature is VolOffset_Main gets no tone volume button.
                    ToneFeats.Remove(FeatureTypes.VolOffset_Main)
                    ' SupportsAny is given the volume-offset features minus VolOffset_Main. For
                    ' example, a feature set whose only volume-offset feature is VolOffset_Main
                    ' leaves AnyToneVols False. A Nothing FeatSet also leaves it False.
                    AnyToneVols = FeatSet.SupportsAny(ToneFeats)
                End If
                cmdToneVolumes.Visible = AnyToneVols

                '--- Show the status buttons?
                If DEVINFO(DevType).AudioStatus.HasFeature(FeatSet, VersObj) Then
                    m_HasAudioStatus = True
                End If
                If DEVINFO(DevType).AllowCallStatusEndPoint(FeatSet, VersObj) Then
                    m_HasCallStatus = True
                End If
                ' One button covers both reports. SetupStatusButton later writes whichever
                ' sections these two flags enable into the button's tooltip.
                cmdStatusReport.Visible = m_HasAudioStatus Or m_HasCallStatus

                '--- Show the sample page button?
                If Not DeviceInfo.IsSampleDevice(m_MacNum) Then
                    If DEVINFO(DevType).ChannelPaging.HasFeature(VersObj) Then
                        DispSample = True
                        If DEVINFO(DevType).RealTimeVolume.HasFeature(VersObj) Then
                            DispVolume = True
                        End If
                    End If
                End If
                cmdSamplePage.Visible = DispSample
                cmdVolume.Visible = DispVolume

            End If

            Return Success

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        End Try

    End Function
   ''' <summary>
   ''' Enables Previous and Next according to where the selection sits in the card combo. For
   ''' example, with 3 cards and index 0, Previous is disabled and Next is enabled. At index 2,
   ''' Previous is enabled and Next is disabled. With one card or no selection, both are disabled.
   ''' </summary>
   Private Function SetNavButtonStates() As Boolean

        Const RoutineName As String = "SetNavButtonStates"

        Try

            Dim NdxCard As Integer = cboCardNum.SelectedIndex

            If NdxCard < 0 Or cboCardNum.Items.Count <= 1 Then

                cmdPrevious.Enabled = False
                cmdNext.Enabled = False

            Else

                If NdxCard > 0 Then
                    cmdPrevious.Enabled = True
                Else
                    cmdPrevious.Enabled = False
                End If

                If NdxCard < (cboCardNum.Items.Count - 1) Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If

            End If

            Return True

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        End Try

    End Function
   ''' <summary>
   ''' Makes the tab control hold exactly NeedCount pages, titled "1" to NeedCount, adding or
   ''' removing pages only at the end. A negative count is treated as 0. It returns True when the
   ''' final count matches, and it always resizes the tab headers afterwards, even after an
   ''' exception.
   ''' </summary>
   Private Function SetNumTabs(ByVal NeedCount As Integer) As Boolean

        Const RoutineName As String = "SetNumTabs"

        Dim NdxTab As Integer
        Dim TabObj As TabPage

        Try

            If NeedCount < 0 Then NeedCount = 0

            Dim HasCount As Integer = TabControl1.TabCount
            If NeedCount > HasCount Then

                '--- Add tabs as needed
                For NdxTab = (HasCount + 1) To NeedCount
                    TabControl1.TabPages.Add(CStr(NdxTab))
                Next

            ElseIf NeedCount < HasCount Then

                '--- Remove any extra tabs
                For NdxTab = HasCount To (NeedCount + 1) Step -1
                    TabObj = TabControl1.TabPages(NdxTab - 1)
                    TabControl1.TabPages.Remove(TabObj)
                    TabObj.Dispose()
                    TabObj = Nothing
                Next

            End If

            '--- Make sure the tabs are numbered
            If TabControl1.TabCount <> HasCount Then
                For NdxTab = 1 To TabControl1.TabCount
                    With TabControl1.TabPages(NdxTab - 1)
                        If StrComp(.Text, CStr(NdxTab)) <> 0 Then .Text = CStr(NdxTab)
                    End With
                Next
            End If

            Return (TabControl1.TabCount = NeedCount)

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        Finally

            SetTabPageSize()

        End Try

    End Function
    ''' <summary>
    ''' Sets one header size for all tabs, spreading the control's width evenly across the tabs. All
    ''' sizes go through m_Scaler so they follow the current display scaling.
    ''' </summary>
    Private Function SetTabPageSize() As Boolean

        Const RoutineName As String = "SetTabPageSize"

        Dim MaxWidth As Integer
        Dim MinWidth As Integer
        Dim Height As Integer
        Dim PageWidth As Integer
        Dim NumTabs As Integer

        Try

            MinWidth = m_Scaler.ScaleWidthByCurrent(24)
            MaxWidth = m_Scaler.ScaleWidthByCurrent(45)
            Height = m_Scaler.ScaleHeightByCurrent(18)
            PageWidth = MaxWidth

            NumTabs = TabControl1.TabCount
            If NumTabs > 0 Then

                ' For example, at unit scaling a 600-pixel control with 8 tabs gives 600 \ 8 - 1 =
                ' 74, which is clamped to 45. With 40 tabs it gives 14, which is raised to 24.
                ' With no tabs the maximum width is used.
                PageWidth = (TabControl1.Width \ NumTabs) - m_Scaler.ScaleWidthByCurrent(1)

                '--- Minimum and maximum tab widths
                '    NOTE: If we don't set a maximum, it seems that the Windows XP theming
                '    makes it so the tabs can get pretty wide with this control.
                If PageWidth < MinWidth Then
                    PageWidth = MinWidth
                ElseIf PageWidth > MaxWidth Then
                    PageWidth = MaxWidth
                End If

            End If

            TabControl1.ItemSize = New Size(PageWidth, Height)

            Return True

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        End Try

    End Function
   ''' <summary>
   ''' Shows a track bar's value in its label with an explicit sign. For example, 3 becomes "+3", 0
   ''' stays "0" and -2 becomes "-2".
   ''' </summary>
   Private Sub SetVolumeLabel( _
      ByVal tBar As TrackBar, _
      ByVal lblValue As Label)

        Const RoutineName As String = "SetVolumeLabel"

        Dim Level As Integer

        Try

            Level = tBar.Value

            If Level > 0 Then
                lblValue.Text = "+" & CStr(Level)
            Else
                lblValue.Text = CStr(Level)
            End If

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds both auto-destination combos from the dial-code lookup table. m_HasAutoDestLookup
    ''' ends up True only if at least one code of the current length was added and nothing failed.
    ''' It returns False when the lookup items cannot be read.
    ''' </summary>
    Private Function SetupAutoDestLookup(ByVal DevType As Integer) As Boolean

        Const RoutineName As String = "SetupAutoDestLookup"

        Dim Success As Boolean
        Dim RecList As List(Of dbCodeInfo) = Nothing
        Dim Rec As dbCodeInfo
        Dim DialCode As String
        Dim DestText As String

        Try

            Success = True
            m_HasAutoDestLookup = False

            ' BeginUpdate is balanced by EndUpdate in the Finally block, so an exception during
            ' filling still lets the combos redraw.
            cboAutoDest.BeginUpdate()
            cboSecAutoDest.BeginUpdate()

            cboAutoDest.Items.Clear()
            cboSecAutoDest.Items.Clear()

            ' With hunt groups in use, or with a device that lacks the lookup table, both lists
            ' are left empty.
            If Not m_UseHuntGroups Then

                '--- Auto Access Code / Dialing Code Lookup table - does the device support it?
                If DEVINFO(DevType).AutoDestLookup Then

                    If Not dbAccess.Channels_GetAutoDestItems(RecList) Then
                        Success = False
                    ElseIf RecList.Count > 0 Then

                        '--- Add a blank entry at the beginning
                        cboAutoDest.AddItem("", "")
                        cboSecAutoDest.AddItem("", "")

                        '--- Add all the appropriate entries
                        For Each Rec In RecList
                            DialCode = Rec.DialCode
                            DestText = Rec.Description
                            ' Only codes whose length equals CURRENT_CODE_LENGTH are offered.
                            ' Longer or shorter stored codes are skipped.
                            If DialCode.Length = CURRENT_CODE_LENGTH Then
                                m_HasAutoDestLookup = True
                                cboAutoDest.AddItem(DialCode, DestText)
                                cboSecAutoDest.AddItem(DialCode, DestText)
                            End If
                        Next

                    End If

                End If

            End If

            Return Success

        Catch Except As Exception

            Success = False
            Trace.WriteLine(Except.ToString)
            Return False

        Finally

            ' The refresh request is cleared whether or not the rebuild worked, so a failed
            ' rebuild does not run again until something sets m_RefreshAutoDest.
            m_RefreshAutoDest = False
            cboAutoDest.EndUpdate()
            cboSecAutoDest.EndUpdate()

            If Not Success Then m_HasAutoDestLookup = False

        End Try

    End Function
    ''' <summary>
    ''' Picks the large or small icon set for the buttons and warning pictures, depending on whether
    ''' the scaler calls for large images.
    ''' </summary>
    Private Sub SetupButtonImages()

        Const RoutineName As String = "SetupButtonImages"

        Try

            If m_Scaler.UseLargeImages Then

                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                cmdNext.Image = My.Resources.NavNextLarge
                cmdPrevious.Image = My.Resources.NavPreviousLarge
                cmdSecurity.Image = My.Resources.LockClosedLarge
                cmdSuperSettings.Image = My.Resources.GearLarge
                pbHuntGroup.Image = My.Resources.WarningLarge
                pbVOXInfo.Image = My.Resources.WarningLarge
                ' The speaker resource is converted with ToBitmap before it is assigned, while the
                ' other resources are assigned directly.
                cmdVolume.Image = My.Resources.SpeakerYellowLarge.ToBitmap

            Else

                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                cmdNext.Image = My.Resources.NavNextSmall
                cmdPrevious.Image = My.Resources.NavPreviousSmall
                cmdSecurity.Image = My.Resources.LockClosedSmall
                cmdSuperSettings.Image = My.Resources.GearSmall
                pbHuntGroup.Image = My.Resources.WarningSmall
                pbVOXInfo.Image = My.Resources.WarningSmall
                cmdVolume.Image = My.Resources.SpeakerYellowSmall.ToBitmap

            End If

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Fills the card combo and m_CardInfo for the device. Each combo item carries the card number
    ''' as ItemVal, display text, and the station count as its tag. It shows or hides the card
    ''' panel, chooses the starting card, and finally refreshes the navigation buttons and control
    ''' layout.
    ''' </summary>
    Private Function SetupCardList(ByVal BoxRec As dbBox) As Boolean

        Const RoutineName As String = "SetupCardList"

        Dim Chans As Integer
        Dim CardRecs As List(Of dbSerialCard) = Nothing
        Dim CardRec As dbSerialCard
        Dim DevType As Integer
        Dim CardItem As VoipDeviceInfo.VCSDevice.CardItem
        Dim CardNum As Integer
        Dim CardType As Integer
        Dim CardDesc As String
        Dim Selected As Integer
        Dim DataGood As Boolean
        Dim Success As Boolean
        Dim UpdateEnded As Boolean

        Try

            Success = True
            Selected = 0
            DataGood = False

            m_HasSerialCards = False

            If m_CardInfo Is Nothing Then
                m_CardInfo = New Dictionary(Of Integer, VCSDevice.CardItem)
            Else
                m_CardInfo.Clear()
            End If

            cboCardNum.BeginUpdate()
            cboCardNum.Items.Clear()

            ' With no box record, Chans stays 0 and m_HasSerialCards stays False, so the combo
            ' gets a single card "1" with no stations.
            If BoxRec IsNot Nothing Then
                DevType = BoxRec.DevType
                Chans = BoxRec.Channels
                m_HasSerialCards = DEVINFO(DevType).HasSerialCards
            End If

            If Not m_HasSerialCards Then

                ' The form's scroll position is reset to the top only when the card panel is about
                ' to change visibility, because the layout above the tabs shifts then.
                If PanelCard.Visible Then
                    Me.AutoScrollPosition = New Point(0, 0)
                End If
                PanelCard.Visible = False

                ' Devices without serial cards still get one combo entry, card 0 shown as "1" and
                ' tagged with the box's channel count. This lets SetupTabsForActiveCard treat
                ' every device the same way.
                cboCardNum.Items.Add(New clsItemForList(0, "1", Chans))

            Else

                If Not PanelCard.Visible Then
                    Me.AutoScrollPosition = New Point(0, 0)
                End If
                PanelCard.BringToFront()
                PanelCard.Visible = True

                If Not dbAccess.SerialCards_GetAllForBox(m_MacNum, CardRecs) Then

                    Success = False

                ElseIf CardRecs IsNot Nothing AndAlso CardRecs.Count Then

                    For Each CardRec In CardRecs
                        CardNum = CardRec.CardNum
                        CardType = CardRec.CardType
                        ' Cards of type None or Unknown, or of a type the device info doesn't
                        ' list, count as having no stations and are left out of the list.
                        If CardType <> VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes.None And _
                           CardType <> VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes.Unknown And _
                           DEVINFO(DevType).CardInfo IsNot Nothing Then
                            CardItem = DEVINFO(DevType).CardInfo.GetItem(CardType)
                            If CardItem IsNot Nothing Then
                                Chans = CardItem.NumStations
                            Else
                                Chans = 0
                            End If
                        Else
                            CardItem = Nothing
                            Chans = 0
                        End If
                        ' Only cards with at least one station are listed. For example, card
                        ' number 2 with a CardItem described "X" and 8 stations appears as "3 -
                        ' X". Because m_CardInfo uses Dictionary.Add, a repeated card number
                        ' throws, and the exception handler returns False.
                        If Chans > 0 Then
                            CardDesc = CStr(CardNum + 1) & " - " & CardItem.Description
                            cboCardNum.Items.Add(New clsItemForList(CardNum, CardDesc, Chans))
                            m_CardInfo.Add(CardNum, CardItem)
                            ' The requested starting card wins when it is listed and its requested
                            ' port fits the card's station count. Here Not applies to the whole
                            ' comparison m_InitCardNum = -1, so -1 means no requested card.
                            If Not m_InitCardNum = -1 And _
                               CardNum = m_InitCardNum AndAlso _
                               (m_InitPortNum >= 0) And (m_InitPortNum < Chans) Then
                                Selected = cboCardNum.Items.Count - 1
                                DataGood = True
                            End If
                            ' Otherwise the card last used on this same device is chosen. If
                            ' several cards match, the later one is kept, unless a requested card
                            ' was already accepted.
                            If Not DataGood AndAlso _
                               m_MacNum = m_LastMacNum And _
                               CardNum = m_LastCardNum Then
                                Selected = cboCardNum.Items.Count - 1
                            End If
                        End If
                    Next

                End If

            End If

            ' The update is ended before SelectedIndex is set, and UpdateEnded stops the Finally
            ' block from ending it a second time.
            cboCardNum.EndUpdate()
            UpdateEnded = True

            If cboCardNum.Items.Count > 0 Then
                cboCardNum.SelectedIndex = Selected
            End If

            Return Success

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        Finally

            If Not UpdateEnded Then cboCardNum.EndUpdate()
            SetNavButtonStates()
            SetControlLocations()

        End Try

    End Function
    ''' <summary>
    ''' Locks and clears the VOX and both auto-destination inputs while aux-input limits apply.
    ''' Disable holds the inverse of UseAuxInputLimits, so True here means the controls stay usable.
    ''' </summary>
    Private Sub SetupForAuxInputLimits()

        Const RoutineName As String = "SetupForAuxInputLimits"

        Dim Disable As Boolean

        Try

            Disable = Not UseAuxInputLimits()

            chkVOX.Enabled = Disable
            lblAutoDest.Enabled = Disable
            txtAutoDest.Enabled = Disable
            cboAutoDest.Enabled = Disable
            lblSecAutoDest.Enabled = Disable
            txtSecAutoDest.Enabled = Disable
            cboSecAutoDest.Enabled = Disable

            ' Clearing the values as well as disabling the controls keeps limited channels from
            ' holding a VOX setting or destination codes that cannot be edited.
            If Not Disable Then
                chkVOX.Checked = False
                txtAutoDest.Text = ""
                txtSecAutoDest.Text = ""
                cboAutoDest.Text = ""
                cboSecAutoDest.Text = ""
            End If

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Marks the checked mode radio button with green bold text and a green border, and resets an
    ''' unchecked one to the default text colour and a grey border. Each call builds a new Font from
    ''' the button's current font.
    ''' </summary>
    Private Sub SetupModeButton(ByVal rb As RadioButton)

        Const RoutineName As String = "SetupModeButton"

        Try

            If rb IsNot Nothing Then

                If rb.Checked Then
                    rb.ForeColor = Color.DarkGreen
                    rb.FlatAppearance.BorderColor = Color.ForestGreen
                    rb.Font = New Font(rb.Font, FontStyle.Bold)
                Else
                    rb.ForeColor = SystemColors.ControlText
                    rb.FlatAppearance.BorderColor = Color.DarkGray
                    rb.Font = New Font(rb.Font, FontStyle.Regular)
                End If

            End If

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Shows the mode panel and the one-way and line-out buttons that the device and version allow,
    ''' and moves the controls panel to one of two stored tops. It returns True by assigning to the
    ''' function name, and returns False on an exception, which includes a Nothing BoxRec.
    ''' </summary>
    Private Function SetupModeControls(ByVal BoxRec As dbBox, ByVal FeatSet As FeatureSet) As Boolean

        Const RoutineName As String = "SetupModeControls"

        Dim DevType As Integer
        Dim VersObj As Version
        Dim AllowMode As Boolean
        Dim AllowOneWay As Boolean
        Dim AllowLineOut As Boolean

        Try

            SetupModeControls = True

            DevType = BoxRec.DevType
            VersObj = BoxRec.GetVersion

            '--- One-way mode?
            If DEVINFO(DevType).AllowOneWayToggle(VersObj) Then
                AllowMode = True
                AllowOneWay = True
            End If

            '--- Line out mode?
            If DEVINFO(DevType).AllowLineOutToggle(FeatSet, VersObj) Then
                AllowMode = True
                AllowLineOut = True
            End If

            If AllowMode Then

                If AllowOneWay Then
                    ' The line-out button keeps the same gap that separates talkback from one-way.
                    ' For example, with talkback at 10 and width 80 and one-way at 100 and width
                    ' 80, the gap is 10 and line-out moves to 190.
                    Dim BtnGap As Integer = (rbOneWay.Left - rbTalkback.Width) - rbTalkback.Left
                    rbLineOut.Left = rbOneWay.Left + rbOneWay.Width + BtnGap
                Else
                    ' When one-way is not allowed, line-out takes over its slot so no empty space
                    ' is left.
                    rbLineOut.Left = rbOneWay.Left
                End If

                rbOneWay.Visible = AllowOneWay
                rbLineOut.Visible = AllowLineOut

                PanelControls.Top = m_InitCtrlTop

                PanelMode.Visible = True

            Else

                PanelControls.Top = m_InitModeTop

                PanelMode.Visible = False
                rbOneWay.Visible = False
                rbLineOut.Visible = False

            End If

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Writes the call and audio status settings of the channel record into the status button's
    ''' tooltip, one section per flag set by SetMainControlStates. The text turns USED_COLOR when
    ''' any section is enabled.
    ''' </summary>
    Private Sub SetupStatusButton(ByVal Rec As dbChannel)

        Const RoutineName As String = "SetupStatusButton"

        Dim Report As New StringBuilder(500)
        Dim Tip As String = String.Empty
        Dim TextColor As Color = SystemColors.ControlText

        Try

            If Rec IsNot Nothing Then

                If m_HasCallStatus Then

                    ' The line break is added only when a section already precedes this one, so
                    ' the sections are separated without a leading blank line.
                    If Report.Length > 0 Then Report.Append(vbCrLf)

                    If Not Rec.ExtStatusEnabled Then
                        Report.Append("Caller ID Status : DISABLED")
                    Else
                        TextColor = USED_COLOR
                        Report.Append("Caller ID Bank ID : ")
                        Report.Append(Rec.ExtStatusBankID)
                    End If

                End If

                If m_HasAudioStatus Then

                    If Report.Length > 0 Then Report.Append(vbCrLf)

                    If Not Rec.AudioStatusEnabled Then
                        Report.Append("Audio Status : DISABLED")
                    Else
                        TextColor = USED_COLOR
                        Report.Append("Audio Destination : ")
                        Report.Append(Rec.AudioStatusAddress)
                        Report.Append(vbCrLf)
                        Report.Append("Audio Port : ")
                        Report.Append(Rec.AudioStatusPort)
                        Report.Append(vbCrLf)
                        Report.Append("Audio ID : ")
                        Report.Append(Rec.AudioStatusExtID)
                    End If

                End If

                If Report.Length > 0 Then Tip = Report.ToString

            End If

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)

        Finally

            ' These run in Finally, so a Nothing record or an exception still resets the colour
            ' and clears the tooltip instead of leaving the previous channel's report.
            cmdStatusReport.ForeColor = TextColor
            ToolTip1.SetToolTip(cmdStatusReport, Tip)

        End Try

    End Sub
    ''' <summary>
    ''' Enables the stealth password field and its label only while stealth mode is checked. The
    ''' password text is left unchanged.
    ''' </summary>
    Private Sub SetupStealthModeState()

        Const RoutineName As String = "SetupStealthModeState"

        Try

            Dim StealthOn As Boolean = chkStealthEnable.Checked
            lblStealthPassword.Enabled = StealthOn
            txtStealthPassword.Enabled = StealthOn

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)

        End Try

    End Sub
    Private Sub SetupSuperButton()

        Const RoutineName As String = "SetupSuperButton"

        Try

            ' The super-speaker settings button follows the super-speaker checkbox, so it can only
            ' be used while that feature is on.
            cmdSuperSettings.Enabled = chkSuperSpeaker.Checked

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Builds one tab per station of the selected card and chooses the starting tab. The count
    ''' comes from the card's CardItem, or else from the station count stored in the combo item's
    ''' tag, which is the path for devices without serial cards. With no card selected, all tabs are
    ''' removed.
    ''' </summary>
    Private Function SetupTabsForActiveCard() As Boolean

        Const RoutineName As String = "SetupTabsForActiveCard"

        Dim Success As Boolean
        Dim NumTabs As Integer
        Dim CardIndex As Integer
        Dim CardItem As VoipDeviceInfo.VCSDevice.CardItem
        Dim Selected As Integer
        Dim DataGood As Boolean
        Dim Item As clsItemForList

        Try

            Success = True
            Selected = 0
            DataGood = False
            CardItem = Nothing

            If cboCardNum.SelectedIndex < 0 Then

                If Not SetNumTabs(0) Then Success = False

            Else

                Item = cboCardNum.SelectedItem
                CardIndex = Item.ItemVal

                CardItem = GetCardItem(CardIndex)
                If CardItem Is Nothing Then
                    NumTabs = CInt(Item.ItemTag)
                Else
                    NumTabs = CardItem.NumStations
                End If

                If Not SetNumTabs(NumTabs) Then
                    Success = False
                ElseIf TabControl1.TabCount > 0 Then
                    ' A requested starting port is used only on devices with serial cards, only
                    ' for the requested card, and only if it is within the tab count. For example,
                    ' port 5 on a card with 4 tabs is ignored.
                    If m_HasSerialCards AndAlso _
                       Not m_InitCardNum = -1 And _
                       CardIndex = m_InitCardNum AndAlso _
                       (m_InitPortNum >= 0) And (m_InitPortNum < TabControl1.TabCount) Then
                        Selected = m_InitPortNum
                        DataGood = True
                    End If
                    ' Otherwise the last used port is restored when the device and card match and
                    ' the port still exists. If neither case applies, the first tab is selected.
                    If Not DataGood AndAlso _
                       m_MacNum = m_LastMacNum And _
                       CardIndex = m_LastCardNum AndAlso _
                       (m_LastPortNum >= 0) And (m_LastPortNum < TabControl1.TabCount) Then
                        Selected = m_LastPortNum
                    End If
                End If

            End If

            If TabControl1.TabCount > 0 Then
                If (Selected >= 0) And (Selected < TabControl1.TabCount) Then
                    TabControl1.SelectedIndex = Selected
                End If
            End If

            Return Success

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        End Try

    End Function
   ''' <summary>
   ''' Moves focus to the dial-code box only when it can accept it. Any exception is ignored without
   ''' being logged.
   ''' </summary>
   Private Sub ShiftFocusToCode()

        Const RoutineName As String = "ShiftFocusToCode"

        Try

            If txtDialCode.Enabled AndAlso txtDialCode.Visible Then txtDialCode.Focus()

        Catch Except As Exception

        End Try

    End Sub
   ''' <summary>
   ''' Records the channel's dial code in the static address cache against the device's cache IP
   ''' address. AnyChanged is cleared first and then set by the cache update. It returns False if
   ''' the IP lookup or the cache update fails.
   ''' </summary>
   Private Function UpdateCacheFromChannel( _
      ByVal DialCode As String, _
      ByVal OldCode As String, _
      ByVal DevType As Integer, _
      ByVal FeatSet As FeatureSet, _
      ByVal VersObj As Version, _
      ByRef AnyChanged As Boolean) As Boolean

        Const RoutineName As String = "UpdateCacheFromChannel"

        Dim Success As Boolean
        Dim IPAddress As String = ""

        Try

            Success = True
            AnyChanged = False

            If Not dbAccess.Devices_GetIPForCache(m_MacNum, False, IPAddress) Then Success = False

            ' If the device has no defined address, nothing is written and the call still succeeds
            ' with AnyChanged False.
            If Success AndAlso _
               DeviceSupport.IsDefinedAddress(IPAddress) Then

                Dim CacheDev As Integer
                Dim CacheDevIsParent As Boolean

                '--- Account for dialing code length enforcement
                Dim EnforceLen As Integer = GetEnforceCodeLength()

                ' Depending on the feature set and version, the cache entry may use the device's
                ' parent type instead of its own type. OldCode lets the cache update act on the
                ' entry that held the previous code.
                CacheDevIsParent = DEVINFO(DevType).AllowParentTypeByFeature(FeatSet, VersObj)
                CacheDev = dbAccess.DevTypes_GetParentType(DevType, True, CacheDevIsParent)

                If Not dbAccess.StaticCache_Modify(DialCode, _
                                                   IPAddress, _
                                                   m_ChannelNum, _
                                                   CacheDev, _
                                                   OldCode, _
                                                   EnforceLen, _
                                                   AnyChanged) Then Success = False

            End If

            Return Success

        Catch Except As Exception

            Trace.WriteLine(Except.ToString)
            Return False

        End Try

    End Function
   ''' <summary>
   ''' Aux-input limits apply only when the form enables them and the aux-input box is checked.
   ''' Otherwise the function keeps its default result of False.
   ''' </summary>
   Private Function UseAuxInputLimits() As Boolean

        If m_AuxInputLimits Then
            UseAuxInputLimits = chkAuxInput.Checked
        End If

    End Function

#End Region

End Class
