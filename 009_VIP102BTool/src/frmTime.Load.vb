' Fills the time settings dialog for the device identified by m_MacNum from its database records,
' and decides which panels and controls are visible. LoadData is the entry point. It resets the
' form-level flags, reads the box record and the DEVINFO entry for the device type to derive
' feature flags, then loads the network, sign, gateway, clock info and properties records into
' controls. When a read fails it substitutes a defaulted record and reports False.
' LoadClockGWValues, LoadDstDateFields and PrepareClockFormats fill particular groups of controls,
' and ResizeForVisibleControls shrinks the form when the clock format list is not needed.
' m_IgnoreClicks stays True while controls are populated, and the Finally block of LoadData reruns
' the setup routines and clears the changed state however loading ends.
Imports VIP102BTool.modVIPTool
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports InputBoxTool
Imports Nortavio.VoipUtilities
Imports Crc32NET
Imports System.ComponentModel
Imports System.Drawing.Design
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmTime
    Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------------------------

#Region " Form-Level Constants "

#End Region

#Region " Form-Level Data "

#End Region

#Region " Controls "

#End Region

#Region " Dialog Methods "

    ''' <summary>
    ''' Copies a gateway record into the gateway controls and returns False if any field could not
    ''' be shown. Loading continues past each failure so the remaining fields are still filled.
    ''' m_ICTime must already be set, as LoadData does before calling, because it decides whether
    ''' the daylight-saving controls are touched at all.
    ''' </summary>
    Private Function LoadClockGWValues(ByVal ClockGWRec As dbClockGateway) As Boolean

        Dim RetState As Boolean

        Try
            RetState = True

            ' If the record is empty, then create it
            ' and place some defaults in it.  A database
            ' record for this gateway may not exist yet.

            If (ClockGWRec Is Nothing) Then
                ' ClockGWRec is passed ByVal, so this defaulted record exists only inside this
                ' call and the caller's variable is unchanged.
                ClockGWRec = New dbClockGateway
                InitDefaults(ClockGWRec)
                ClockGWRec.MacNum = m_MacNum
            End If

            With ClockGWRec

                chkNTPDaemon.Checked = .NTPDaemon
                chkDaytimeDaemon.Checked = .DaytimeDaemon
                chkBCDEnable.Checked = .BCDEnable
                chkRS485Enable.Checked = .RS485Enable
                dpBCDInterval.Duration = .BCDInterval
                dpRS485Interval.Duration = .RS485Interval

                ' When time comes from a server, the daylight-saving combos and time pickers keep
                ' whatever they held and cannot make the result False.
                If Not m_ICTime Then

                    ' Start and stop dates use separate month, week and day combos, but both go
                    ' through the same parser, so both share its format rules.
                    If Not LoadDstDateFields(.DSTStartDate, cboStartMonth, cboStartWeek, cboStartDay) Then
                        RetState = False
                    End If

                    If Not LoadDstDateFields(.DSTEndDate, cboStopMonth, cboStopWeek, cboStopDay) Then
                        RetState = False
                    End If

                    ' Start and end times are both passed the same "0200" string alongside the
                    ' stored value.
                    If Not LoadTimeField(.DSTStartTime, "0200", dtpStartTime) Then
                        RetState = False
                    End If

                    If Not LoadTimeField(.DSTEndTime, "0200", dtpStopTime) Then
                        RetState = False
                    End If
                End If

            End With

        Catch ex As Exception
            ' Log error
            RetState = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs on success and after an exception alike, so gateway control setup always
            ' follows whatever values were loaded.
            SetupGatewayCtrls()
        End Try

        Return RetState

    End Function

    ''' <summary>
    ''' Parses a daylight-saving date stored as three dot-separated numbers in month.week.day order
    ''' and selects each number by value in its combo. For example "3.2.0" splits into "3", "2" and
    ''' "0", and each is looked up in cboMonth, cboWeek and cboDay. A part that is not all digits,
    ''' or whose value is not in its combo, leaves that combo with no selection and makes the result
    ''' False.
    ''' </summary>
    Private Function LoadDstDateFields(ByVal DstDate As String, ByRef cboMonth As ComboBox, ByRef cboWeek As ComboBox, ByRef cboDay As ComboBox) As Boolean

        Dim MonthSet As Boolean
        Dim WeekSet As Boolean
        Dim DaySet As Boolean
        Dim DateVal As Integer
        Dim RetState As Boolean
        Dim DateElements() As String = Nothing

        Try
            RetState = True

            ' Split of an empty or Nothing string yields a one-element array, so such input is
            ' rejected by the length test below rather than the Nothing test.
            DateElements = Split(DstDate, ".")
            If (DateElements Is Nothing) Then
                RetState = False
            ElseIf (DateElements.Length <> 3) Then
                RetState = False
            Else

                ' Load the values from DST date
                ' fields into the dialog controls

                ' Month

                If IsDigitString(DateElements(0)) Then
                    ' IsDigitString guards CInt, so "03" becomes 3. A digit string too large for
                    ' Integer throws, is caught below, and every combo not yet set is cleared.
                    DateVal = CInt(DateElements(0))
                    If SelectComboByValue(cboMonth, DateVal) Then
                        MonthSet = True
                    End If
                End If

                ' Week

                If IsDigitString(DateElements(1)) Then
                    DateVal = CInt(DateElements(1))
                    If SelectComboByValue(cboWeek, DateVal) Then
                        WeekSet = True
                    End If
                End If

                ' Day

                If IsDigitString(DateElements(2)) Then
                    DateVal = CInt(DateElements(2))
                    If SelectComboByValue(cboDay, DateVal) Then
                        DaySet = True
                    End If
                End If

            End If

        Catch ex As Exception
            ' Log error
            RetState = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Evaluated even after an exception. A date that failed part way keeps the combos
            ' already selected and clears only the later ones.
            If Not MonthSet Then
                RetState = False
                cboMonth.SelectedIndex = (-1)
            End If

            If Not WeekSet Then
                RetState = False
                cboWeek.SelectedIndex = (-1)
            End If

            If Not DaySet Then
                RetState = False
                cboDay.SelectedIndex = (-1)
            End If
        End Try

        Return RetState

    End Function

    ''' <summary>
    '''   Called by higher-level routing to initialize data on dialog.
    ''' </summary>
    ''' <param name="InitDevice">Specifies if reloading just this IP device (True) or all devices (False)</param>
    ''' <returns>True if successful initialization, False otherwise.</returns>
    ''' <remarks></remarks>
    Public Function LoadData(InitDevice As Boolean) As Boolean

        Dim BoxRec As dbBox = Nothing
        Dim VersObj As VoipDeviceInfo.FeatureSet = Nothing
        Dim DispName As String
        Dim RetState As Boolean
        Dim FoundIndex As Integer
        Dim ItemName As String
        Dim ICEnabled As Boolean
        Dim ShowButtons As Boolean
        Dim ICMainRec As dbICMain = Nothing
        Dim SignRec As dbSign = Nothing
        Dim NetRec As dbNetwork = Nothing
        Dim ServerRec As dbTimeServer = Nothing
        Dim ClockRec As dbClockInfo = Nothing
        Dim TimeGWRec As dbClockGateway = Nothing
        Dim PropRec As dbProperties = Nothing
        Dim HybridRec As dbHybridProps = Nothing
        Dim EncryptRec As dbEncryptComms = Nothing
        Dim ItemCount As Integer
        Dim IsDhcp As Boolean
        Dim IsLiveAdjustPoss As Boolean
        Dim IsTimeZonePoss As Boolean
        Dim IsTimeZoneEnabled As Boolean
        Dim NewColWidth As Integer
        Dim FeatValues As HashSet(Of Integer) = Nothing
        Dim ClockGW As Boolean
        Dim ClockTime As Boolean
        Dim ServerList As List(Of String)
        Dim TimeServers As List(Of dbTimeServer) = Nothing
        Dim TimeZones As List(Of dbTimeZone) = Nothing

        ' The doc comment above does not cover the result rules. A False result means at least one
        ' record or value could not be loaded, but the dialog is still filled, with defaults where
        ' reads failed.
        Try
            RetState = True
            ' Held True until the Finally block, so every control change made while loading
            ' happens with the flag set.
            m_IgnoreClicks = True

            ' All device-derived flags return to neutral values first, so reloading for a
            ' different device carries nothing over. If the box record cannot be read, they stay
            ' at these values.
            m_DevType = (-1)
            m_VersObj = VersFuncs.DefaultVersion()
            m_PropType = 0
            m_TimeLevel = 0
            m_AddrStyle = 0
            m_NtpCorrectType = 0
            m_ICTime = False
            m_HasMultiNtp = False
            m_HasNtpOrder = False
            m_ShowClockColor = False
            m_ShowClockFormat = False
            m_Show24Hour = False
            m_ShowRateValues = False
            m_PosixAllowed = False
            m_PosixSupport = False
            m_CheckForServer = False
            ' A cast of -1 marks that no clock format is current until a sign record supplies one.
            m_CurrFormat = CType(-1, ClockFormats)
            m_DefaultNtpOrder = 0
            m_MaxBrightAllowed = 12


            ' Make sure this is off to start with for all
            ' tabs that share changed state.

            rbManual.Checked = True
            chkDST.Checked = False
            chkFmt24Hour.Checked = False
            chkNTPCorrect.Checked = False
            txtTimeServer.Text = ""
            txtPosix.Text = ""

            ClearServersGrid()
            ClearAllClockFormat()

            ' Set the default hour to correct the time

            SetNTPCorrectTime(2, 45)

            ' Default the NTP synch interval

            SelectComboByValue(cboNTPSynchInt, 1)

            ' Get device information from database
            ' and save in global variables

            If Not dbAccess.Boxes_GetItem(BoxRec, m_MacNum) Then
                RetState = False
                BoxRec = Nothing
            Else
                m_DevType = BoxRec.DevType
                m_VersObj = BoxRec.GetVersion()

                ' DEVINFO, indexed by device type, supplies fixed capabilities. The per-device
                ' feature set read later refines them.
                m_TimeLevel = DEVINFO(m_DevType).TimeLevel
                m_PropType = DEVINFO(m_DevType).PropType
                m_DefaultNtpOrder = DEVINFO(m_DevType).DefaultNtpOrder
            End If

            ' Preselect NTP default order for where not in database

            If (cboNtpOrder.Items.Count > 0) Then
                If Not SelectComboByValue(cboNtpOrder, CInt(m_DefaultNtpOrder)) Then
                    cboNtpOrder.SelectedIndex = 0
                End If
            End If

            ' See if there is a properties record.

            If ((BoxRec Is Nothing) Or (m_TimeLevel = 0)) Then
                GroupBox1.Visible = False
                PanelButtons.Visible = False
            Else
                ' Initialize InformaCast state
                ICEnabled = False

                DispName = ""

                ' Load device's feature set

                If Not dbAccess.Features_GetDeviceSet(VersObj, m_MacNum, Nothing, False) Then
                    RetState = False
                End If

                ' Get the DHCP setting for this device.

                If dbAccess.Network_GetItem(NetRec, m_MacNum) Then
                    IsDhcp = NetRec.EditDHCP
                Else
                    RetState = False
                    NetRec = Nothing
                End If

                ' Set if live adjustment allowed

                IsLiveAdjustPoss = DEVINFO(m_DevType).LiveTimeAdjust.HasFeature(VersObj, m_VersObj)
                m_MaxBrightAllowed = DEVINFO(m_DevType).GetSignMaxBrightness(VersObj)
                m_AddrStyle = DEVINFO(m_DevType).GetAddrStyle(m_VersObj)
                m_NtpCorrectType = DEVINFO(m_DevType).NtpCorrectType
                m_HasMultiNtp = DEVINFO(m_DevType).NtpMultiServers.HasFeature(VersObj, m_VersObj)
                m_HasNtpOrder = DEVINFO(m_DevType).Allow_Ntp_Order(VersObj, m_VersObj, IsDhcp)
                m_PosixSupport = DEVINFO(m_DevType).TimePosixSupported(VersObj, BoxRec.TimeRev)
                ' Starts equal to device support, but it can be raised further down when a stored
                ' POSIX string exists and TimePosixPossible allows it.
                m_PosixAllowed = m_PosixSupport

                ' Set flag whether to show timezone adjust control
                ' if system does not directly handle time zone.

                If ((DeviceInfo.IsSampleDevice(m_MacNum) = False) AndAlso (DEVINFO(m_DevType).TimeZoneAdjust = True)) Then
                    IsTimeZonePoss = True
                    If (BoxRec.WasReplaced = False) Then
                        IsTimeZoneEnabled = True
                    End If
                End If

                ' Get values to show on InformaCast page
                ' depending on device feature set.

                If (HasGatewayValues() = False) Then

                    If DEVINFO(m_DevType).Sign_Main.HasFeature(VersObj, m_VersObj) Then
                        m_ShowClockColor = DEVINFO(m_DevType).Sign_ClockColor.HasFeature(VersObj, m_VersObj)
                        m_ShowClockFormat = DEVINFO(m_DevType).Sign_ClockFormat.HasFeature(VersObj, m_VersObj)
                    End If

                    If (m_ShowClockFormat = False) Then
                        m_Show24Hour = DEVINFO(m_DevType).Fmt24Hour.HasFeature(m_VersObj)
                    End If

                End If

                ' Check for InformaCast time

                If DEVINFO(m_DevType).IC_Main.HasFeature(VersObj, m_VersObj) Then
                    If (DEVINFO(m_DevType).IC_NtpOnly.HasFeature(VersObj, m_VersObj) = False) Then
                        If (dbAccess.ICMain_GetItem(m_MacNum, ICMainRec) = False) Then
                            RetState = False
                            ' A defaulted record lets the checks below proceed even though the
                            ' read failed.
                            ICMainRec = New dbICMain
                            InitDefaults(ICMainRec, False)
                            ICMainRec.MacNum = m_MacNum
                        End If

                        ' If this device is under control of an 
                        ' IC Controller then warn user.

                        If ICMainRec.ICEnabled Then
                            If DEVINFO(m_DevType).IC_TimeCtrl.HasFeature(VersObj, m_VersObj) Then
                                ICEnabled = True
                                m_ICTime = ICMainRec.UseServerTime
                            Else
                                m_ICTime = True
                            End If

                            If (m_ICTime = True) Then
                                DispName = "This device is using time from an InformaCast server."
                                If (ICEnabled = True) Then
                                    DispName = DispName & "  Alternate settings can be entered by disabling this feature on the InformaCast tab."
                                End If
                            End If

                        End If
                    End If
                End If

                ' Get the encryption status.  If encrypted then we need to check
                ' if an IP address exists for any of the content server settings.

                If (m_ICTime = False) Then
                    If (dbAccess.EncryptComms_GetItem(m_MacNum, 1, EncryptRec)) Then
                        If EncryptRec.IsEncrypted Then
                            If (IsDhcp = True) Then
                                If (DEVINFO(m_DevType).IgnoresDHCP = True) Then
                                    m_CheckForServer = True
                                ElseIf (m_HasNtpOrder = True) Then
                                    m_CheckForServer = True
                                End If
                            Else
                                m_CheckForServer = True
                            End If
                        End If
                    End If
                End If

                ' Load clock color if necessary

                If (InitDevice = True) Or (m_ShowClockColor = True And cboClockColor.Items.Count = 0) Then
                    FeatValues = Nothing
                    If m_ShowClockColor Then
                        FeatValues = VersObj.GetFeatStringValues(FeatureTypes.Sign_ClockColor)
                    End If
                    FillClockColor(FeatValues)
                End If

                ' Load clock formats if necessary

                If (InitDevice = True) Or ((m_ShowClockFormat = True) And (cboClockStyle.Items.Count <= 1)) Then
                    FeatValues = Nothing
                    If m_ShowClockFormat Then
                        FeatValues = VersObj.GetFeatStringValues(FeatureTypes.Sign_ClockFormat)
                    End If
                    PrepareClockFormats(FeatValues)
                End If

                ' Set if gateway time properties show

                If HasGatewayValues() Then
                    ClockGW = True
                Else
                    ClockTime = HasClockValues()
                End If

                ' Display the main component if any
                ' items are going to be displayed.

                ShowButtons = (Not m_ICTime) Or ClockTime Or ClockGW

                ' If IC is controlling the clock time then only
                ' show the message.

                lblMsgIC.Text = DispName
                PanelIC.Visible = m_ICTime
                PanelMain.Visible = Not m_ICTime

                ' Determine which panels to show in main area

                PanelClock.Visible = ClockTime
                PanelGW.Visible = ClockGW

                ' Show apply, defaults, and cancel buttons if
                ' something is showing for the device.

                cmdCopy.Visible = ShowButtons
                cmdApply.Visible = ShowButtons
                cmdCancel.Visible = ShowButtons
                cmdDefaults.Visible = ShowButtons

                ' The same three assignments are repeated in the Finally block, so they still hold
                ' if an exception occurs later.
                cmdAdjust.Visible = IsLiveAdjustPoss
                cmdTimeZone.Visible = IsTimeZonePoss
                cmdTimeZone.Enabled = IsTimeZoneEnabled

                PanelButtons.Visible = (ShowButtons Or IsLiveAdjustPoss Or IsTimeZonePoss)
                GroupBox1.Visible = True

                ' Show 24 hour check box where necessary

                chkFmt24Hour.Visible = m_Show24Hour

                ' Set the maximum length of the string

                NewColWidth = DeviceInfo.GetMaxAddrLength(m_AddrStyle)
                txtTimeServer.MaxLength = NewColWidth
                colServer.MaxInputLength = NewColWidth

                ' Show clock color if necessary

                lblClockColor.Visible = m_ShowClockColor
                cboClockColor.Visible = m_ShowClockColor

                ' Show clock format controls if necessary

                lblClockFormat.Visible = m_ShowClockFormat
                lvClockFormat.Visible = m_ShowClockFormat
                cboClockStyle.Visible = m_ShowClockFormat

                ' If time is being controlled by IC then
                ' hide necessary control.

                If (m_ICTime = True) Then
                    lblNtpOrder.Visible = False
                    cboNtpOrder.Visible = False
                    lblTimeServer.Visible = False
                    txtTimeServer.Visible = False
                    dgServers.Visible = False
                Else

                    ' Show the NTP controls

                    lblNtpOrder.Visible = m_HasNtpOrder
                    cboNtpOrder.Visible = m_HasNtpOrder

                    If m_HasMultiNtp Then
                        lblTimeServer.Text = If(m_HasNtpOrder, "Static NTP Servers:", "NTP Time Servers:")
                    Else
                        lblTimeServer.Text = "NTP Time Server:"
                    End If

                    lblTimeServer.Visible = True
                    txtTimeServer.Visible = (Not m_HasMultiNtp)
                    dgServers.Visible = m_HasMultiNtp

                End If

                ' Only show NTP correct options for
                ' those devices that support it.

                Select Case m_NtpCorrectType

                    Case NtpCorrectTypes.TimeBased
                        chkNTPCorrect.Visible = True
                        dtp1.Visible = True
                        cboNTPSynchInt.Visible = False

                    Case NtpCorrectTypes.Interval
                        chkNTPCorrect.Visible = True
                        dtp1.Visible = False
                        cboNTPSynchInt.Visible = True

                    Case Else   ' Not supported
                        chkNTPCorrect.Visible = False
                        dtp1.Visible = False
                        cboNTPSynchInt.Visible = False

                End Select

                ' Only show NTP rate conversions for devices that include
                ' this information in their data.

                m_ShowRateValues = DEVINFO(m_DevType).ClockInfo

                lblNTPRate.Visible = m_ShowRateValues
                lblNTPErrorRate.Visible = m_ShowRateValues
                dpNTPRate.Visible = m_ShowRateValues
                dpNTPErrorRate.Visible = m_ShowRateValues

                ' Display any controls for fields on the
                ' main InformaCast page, if they exist.

                If (m_ShowClockColor Or m_ShowClockFormat) Then
                    If (dbAccess.Signs_GetItem(m_MacNum, SignRec) = False) Then
                        RetState = False
                        SignRec = New dbSign
                        InitDefaults(SignRec, m_MaxBrightAllowed)
                        SignRec.MacNum = m_MacNum
                    End If

                    If m_ShowClockColor Then
                        If (SelectComboByValue(cboClockColor, SignRec.ClockColor) = False) Then
                            RetState = False
                            cboClockColor.SelectedIndex = (-1)
                        End If
                    End If

                    If m_ShowClockFormat Then
                        ' m_CurrFormat is recorded even when SelectClockFormat then fails to find
                        ' the format.
                        m_CurrFormat = SignRec.ClockFormat
                        If Not SelectClockFormat(SignRec.ClockFormat) Then
                            RetState = False
                        End If
                    End If

                End If

                ' Display timezone 

                cboBoxTimeZone.Items.Clear()
                If (m_TimeLevel = TimeLevels.NamedZones) Then

                    ' Fill in the entries for Time Zones

                    If Not dbAccess.TimeZones_GetZones(TimeZones, m_MacNum) Then
                        RetState = False
                    ElseIf (TimeZones.Count > 0) Then
                        For ItemCount = 0 To (TimeZones.Count - 1)
                            FoundIndex = TimeZones(ItemCount).ZoneIndex
                            ItemName = TimeZones(ItemCount).ToString()
                            cboBoxTimeZone.Items.Add(New clsItemForList(FoundIndex, ItemName))
                        Next
                    End If

                    ' An empty list keeps the drop-down as wide as the box. Otherwise the first
                    ' zone is preselected until the properties record chooses the real one.
                    If (cboBoxTimeZone.Items.Count = 0) Then
                        cboBoxTimeZone.DropDownWidth = cboBoxTimeZone.Width
                    Else
                        cboBoxTimeZone.SelectedIndex = 0
                        cboBoxTimeZone.DropDownWidth = m_Scaler.ScaleWidthByCurrent(TIME_ZONE_WIDTH)
                    End If

                End If

                ' Create a list of addresses to load into the grid
                ' control. This list comes from the IP assignments
                ' table and not the rollover time server table.

                ServerList = New List(Of String)

                If (NetRec IsNot Nothing) Then

                    If DeviceSupport.IsDefinedAddress(NetRec.TimeServer) Then
                        If m_HasMultiNtp Then
                            ServerList.Add(NetRec.TimeServer)
                        Else
                            txtTimeServer.Text = NetRec.TimeServer
                        End If
                    End If

                    If m_HasNtpOrder Then
                        If Not SelectComboByValue(cboNtpOrder, NetRec.NtpOrder) Then
                            RetState = False
                        End If
                    End If
                End If

                ' Only multi-server devices read the rollover table and fill the grid.
                ' Single-server devices use just the text box set above.
                If m_HasMultiNtp Then
                    If Not dbAccess.TimeServers_GetAll(m_MacNum, TimeServers) Then
                        RetState = False
                    ElseIf TimeServers IsNot Nothing Then
                        For Each ServerRec In TimeServers
                            If (DeviceSupport.IsDefinedAddress(ServerRec.ServerAddress) = True) Then
                                ServerList.Add(ServerRec.ServerAddress)
                            End If
                        Next
                    End If

                    If (FillServersGrid(ServerList) = False) Then
                        RetState = False
                    End If

                End If

                ' Load the gateway values

                If HasGatewayValues() Then
                    If (dbAccess.ClockGateway_GetItem(m_MacNum, TimeGWRec) = False) Then
                        RetState = False
                        TimeGWRec = New dbClockGateway
                        InitDefaults(TimeGWRec)
                        TimeGWRec.MacNum = m_MacNum
                    End If

                    If (LoadClockGWValues(TimeGWRec) = False) Then
                        RetState = False
                    End If
                End If

                ' For NTP devices correct from either
                ' properties object or NTP correct object.

                If (m_NtpCorrectType <> NtpCorrectTypes.None) Then
                    If HasGatewayValues() Then
                        ' Don't display values for IC gateway devices if
                        ' the gateway object is not available in the
                        ' database cache.

                        If (TimeGWRec IsNot Nothing) Then
                            chkNTPCorrect.Checked = TimeGWRec.NTPCorrect
                            Select Case m_NtpCorrectType
                                Case NtpCorrectTypes.TimeBased
                                    If SetNTPCorrectTime(TimeGWRec.NTPHour, TimeGWRec.NTPMinutes) = False Then
                                        RetState = False
                                    End If
                                Case NtpCorrectTypes.Interval
                                    If SelectComboByValue(cboNTPSynchInt, TimeGWRec.NTPSynchInt) = False Then
                                        RetState = False
                                        cboNTPSynchInt.SelectedIndex = (-1)
                                    End If
                            End Select
                        End If
                    ElseIf DEVINFO(m_DevType).UseHybridPropsRec Then
                        ' Get the NTP correct values as part of the hybrid properties record.

                        If (dbAccess.HybridProps_GetItem(m_MacNum, HybridRec) = False) Then
                            RetState = False
                        Else
                            chkNTPCorrect.Checked = HybridRec.NTPCorrect
                            If (m_NtpCorrectType = NtpCorrectTypes.TimeBased) Then
                                If Not SetNTPCorrectTime(HybridRec.NTPHour, HybridRec.NTPMinutes) Then
                                    RetState = False
                                End If
                            End If
                        End If
                    End If
                End If

                ' See if clock info object exists if necessary

                If m_ShowRateValues Then
                    If (dbAccess.ClockInfo_GetItem(m_MacNum, ClockRec) = False) Then
                        RetState = False
                        ClockRec = New dbClockInfo
                        InitDefaults(ClockRec)
                        ClockRec.MacNum = m_MacNum
                    End If

                    ' Load the rate values

                    dpNTPRate.Duration = ClockRec.NTPRate
                    dpNTPErrorRate.Duration = ClockRec.NTPErrorRate

                End If

                ' Load any other data in form controls

                If (dbAccess.Properties_GetItem(PropRec, m_MacNum) = False) Then
                    RetState = False
                    PropRec = New dbProperties
                    InitDefaults(PropRec)
                    PropRec.MacNum = m_MacNum
                End If

                ' Load 24 Hour Format if necessary.

                If m_Show24Hour Then
                    chkFmt24Hour.Checked = PropRec.Fmt24Hour
                End If

                If (m_TimeLevel = TimeLevels.NamedZones) Then
                    ' Display the time zone

                    FoundIndex = PropRec.BoxTimeZone
                    ' A stored zone index not in the list is added as an "Unrecognized Time Zone"
                    ' entry and selected, so the stored value is kept. For example, an unknown
                    ' index 57 becomes a new last item and is selected. Items.Add returns that
                    ' item's index.
                    If (SelectComboByValue(cboBoxTimeZone, FoundIndex) = False) Then
                        NewColWidth = cboBoxTimeZone.Items.Add(New clsItemForList(FoundIndex, "Unrecognized Time Zone"))
                        cboBoxTimeZone.SelectedIndex = NewColWidth
                    End If

                ElseIf (m_TimeLevel = TimeLevels.Offsets) Then
                    chkDST.Checked = PropRec.UseDST

                    If Not SelectTimeOffset(PropRec) Then
                        RetState = False
                    End If

                    ' A stored POSIX string is kept if the device supports it or TimePosixPossible
                    ' allows it, and cleared otherwise. rbPosix is checked only when allowed, so
                    ' otherwise the rbManual choice from the reset stays.
                    If Not String.IsNullOrWhiteSpace(PropRec.PosixString) Then
                        txtPosix.Text = PropRec.PosixString

                        If Not m_PosixAllowed Then
                            If DEVINFO(m_DevType).TimePosixPossible(VersObj) Then
                                m_PosixAllowed = True
                            Else
                                txtPosix.Text = ""
                            End If
                        End If

                        If m_PosixAllowed Then
                            rbPosix.Checked = True
                        End If
                    End If

                End If

            End If

            ' Returning inside Try still runs the Finally block before the caller gets the result.
            Return RetState

        Catch ex As Exception
            ' Log error
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            cmdAdjust.Visible = IsLiveAdjustPoss
            cmdTimeZone.Visible = IsTimeZonePoss
            cmdTimeZone.Enabled = IsTimeZoneEnabled
            ' Resizing runs first, then the setup routines. SetChangedState(False) comes after
            ' them, so the dialog starts unchanged whatever they adjusted, and m_IgnoreClicks is
            ' released last.
            ResizeForVisibleControls()
            SetCorrectState()
            SetupGatewayCtrls()
            SetupServerWarning()
            SetupAdjustmentCtrls()
            SetChangedState(False)
            m_IgnoreClicks = False
        End Try

    End Function

    ''' <summary>
    ''' Walks m_ClockInfo and marks each format IsSupported when its ClockFormat value is in
    ''' AvailFormats. It collects the styles of supported formats and fills the style combo with
    ''' them. For example, formats A and B with style 1 and C with style 2, given {A, B}, yield
    ''' styles {1}, because the HashSet drops the repeated style. A Nothing set marks every format
    ''' unsupported.
    ''' </summary>
    Private Function PrepareClockFormats(ByVal AvailFormats As HashSet(Of Integer)) As Boolean

        Dim IsSupported As Boolean
        Dim RetState As Boolean
        Dim FormatRec As ClockFormatInfo

        Dim StyleColl As New HashSet(Of ClockStyles)

        Try
            RetState = True

            ' This reads as (m_ClockInfo Is Nothing) = False, which is a not-Nothing test.
            If (m_ClockInfo Is Nothing = False) Then
                For Each FormatRec In m_ClockInfo
                    ' The per-entry Try lets one faulty entry fail alone. Its Finally block writes
                    ' IsSupported, which stays False if the exception came before it was set.
                    Try
                        ' Figure out if this device supports this clock format.
                        '
                        ' If there is a set of available formats provided then
                        ' only include the format if is in the set of supported
                        ' formats.

                        IsSupported = False
                        If (AvailFormats IsNot Nothing) Then
                            If AvailFormats.Contains(CInt(FormatRec.ClockFormat)) Then
                                IsSupported = True
                            End If
                        End If

                        ' Add this style to final list if format is supported
                        If (IsSupported = True) Then
                            StyleColl.Add(FormatRec.ClockStyle)
                        End If

                    Catch ex As Exception
                        ' Log error
                        RetState = False
                        Trace.WriteLine(ex.ToString())
                    Finally
                        ' Record if format is supported by this device
                        FormatRec.IsSupported = IsSupported
                    End Try
                Next
            End If

        Catch ex As Exception
            ' Log error
            RetState = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs in Finally, so the style combo is rebuilt even when m_ClockInfo is Nothing or
            ' an error occurred, possibly with no styles.
            If (Not FillClockStyles(StyleColl)) Then
                RetState = False
            End If
        End Try

        Return RetState

    End Function

    ''' <summary>
    ''' Resizes form and controls and displayed if necessary
    ''' </summary>
    Private Sub ResizeForVisibleControls()

        ' Heights are always computed from the saved originals, so repeated calls never shrink the
        ' form twice. Without clock format or gateway values, the list height is removed from the
        ' form, group and clock panel. For example, a 500 form with a 120 list becomes 380. The
        ' button panel is then placed 5 scaled units below the group.
        Try
            If (m_ShowClockFormat = True) Or (HasGatewayValues() = True) Then
                Me.Height = m_OrigFormHeight
                GroupBox1.Height = m_OrigGroupHeight
                PanelClock.Height = m_OrigPanelHeight
            Else
                Dim lvHeight As Integer = lvClockFormat.Height
                Me.Height = m_OrigFormHeight - lvHeight
                GroupBox1.Height = m_OrigGroupHeight - lvHeight
                PanelClock.Height = m_OrigPanelHeight - lvHeight
            End If
            PanelButtons.Top = GroupBox1.Top + GroupBox1.Height + m_Scaler.ScaleHeightByCurrent(5)
        Catch ex As Exception
            ' Log error
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

#End Region

End Class
