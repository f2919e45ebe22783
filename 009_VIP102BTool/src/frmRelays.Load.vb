' Fills the relay editing form from the database for the device in m_MacNum and the relay in
' m_RelayNum, and sends saving to a routine chosen by relay style. LoadData reads the device
' record, then picks one of three panels by m_RelayStyle: the 848 panel, the hybrid panel shared
' by HybridCPU, HybridAdmin and ClockGW, or the standard panel. For each style it fills that
' panel's lookup combos before the panel's Load routine selects the stored values in them. Every
' step reports failure by returning False, and callers combine these results while still running
' the later steps, so a partly loaded form is shown rather than abandoned. SaveData dispatches on
' the same style, but only when m_InfoChanged is set.
Imports VoipDataAccess.DataItems

Partial Friend Class frmRelays
    Inherits Form

#Region "Class Level Declarations"

#End Region

#Region "Load Data"

    ''' <summary>
    ''' Reloads the form for the current device and relay and returns False if any step failed,
    ''' though every step is still attempted. InitDevice also re-reads device variables and the
    ''' relay count; without it, the Redo flags let a caller rebuild only the lists it knows are
    ''' stale.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean, _
                             ByVal RedoFollowList As Boolean, _
                             ByVal RedoSuperList As Boolean, _
                             ByVal RedoFunctList As Boolean, _
                             ByVal RedoClockList As Boolean) As Boolean
        Dim bRet As Boolean
        Dim iMaxTime As Integer
        Dim oItem As dbBox = Nothing

        Try
            bRet = True
            ' m_IgnoreClicks stays raised for the whole load and is cleared in Finally whatever
            ' path is taken, as is the suspended layout of PanelMain.
            m_IgnoreClicks = True
            PanelMain.SuspendLayout()

            m_Description = ""

            ' Initialising a device implies rebuilding all four lists, whatever flags were passed
            ' in.
            If InitDevice = True Then
                RedoFollowList = True
                RedoSuperList = True
                RedoFunctList = True
                RedoClockList = True
            End If

            ' Switching to another device returns to the first tab, while reloading the same
            ' device keeps the current tab. m_LastMacNum is updated in Finally, so this comparison
            ' sees the device of the previous load.
            If m_MacNum <> m_LastMacNum Then
                If TabControl1.TabCount > 0 Then
                    TabControl1.SelectedIndex = 0
                End If
            End If

            ' When the device record can't be read, the relay count is set to zero and no panel is
            ' reconfigured, so the panels keep the visibility they already had.
            If dbAccess.Boxes_GetItem(oItem, m_MacNum) = False Then
                bRet = False
                SetNumRelays(0)
            Else
                If InitDevice = True Then
                    If SetDeviceVariables(oItem) = False Then
                        bRet = False
                    End If
                    If SetNumRelays(oItem.Relays) = False Then
                        bRet = False
                    End If
                End If

                ' In each style the lookup lists are filled before the panel's Load routine runs,
                ' because those routines select stored values in these combos by value or index
                ' and would find nothing in an empty list.
                Select Case m_RelayStyle
                    Case VoipDeviceInfo.DeviceEnums.RelayStyles.Type848
                        cmdDefaults.Visible = True

                        PanelHybrid.Visible = False
                        PanelStandard.Visible = False

                        ' These Setup calls run even when the device lacks SIP or VPH support;
                        ' Load848Relay hides the unsupported controls afterwards.
                        If SetupSIPActiveTime() = False Then bRet = False
                        If SetupVPHActiveTime() = False Then bRet = False
                        If SetupBaseActiveTime() = False Then bRet = False
                        If SetupCtlMode() = False Then bRet = False
                        If SetupDeactivationMode() = False Then bRet = False
                        If FillFollowList(RedoFollowList) = False Then bRet = False

                        Panel848.Visible = True
                        If Load848Relay() = False Then bRet = False

                    Case VoipDeviceInfo.DeviceEnums.RelayStyles.HybridCPU,
                         VoipDeviceInfo.DeviceEnums.RelayStyles.HybridAdmin,
                         VoipDeviceInfo.DeviceEnums.RelayStyles.ClockGW

                        cmdDefaults.Visible = False
                        Panel848.Visible = False
                        PanelStandard.Visible = False

                        ' ClockGW shares this path with the two hybrid styles, so the clock type
                        ' list is filled for all three.
                        If FillRelayFuncsList(cboHybridFunction, RedoFunctList) = False Then bRet = False
                        If FillClockTypeList(RedoClockList) = False Then bRet = False

                        PanelHybrid.Visible = True
                        If LoadHybridRelay() = False Then bRet = False

                    Case VoipDeviceInfo.DeviceEnums.RelayStyles.Standard
                        cmdDefaults.Visible = False
                        PanelHybrid.Visible = False
                        Panel848.Visible = False

                        If FillRelayFuncsList(cboStndFunction, RedoFunctList) = False Then bRet = False
                        If FillSuperviseList(RedoSuperList) = False Then bRet = False

                        ' The door time combo is filled with a range starting at 1 whose top is 99
                        ' when door time is kept locally or the device version has the extended
                        ' door time feature, and 5 otherwise.
                        If m_AllowDoorTime = True Then
                            If m_LocalDoorTime = True OrElse DEVINFO(m_DevType).DoorTimeExt.HasFeature(m_VersObj) = True Then
                                iMaxTime = 99
                            Else
                                iMaxTime = 5
                            End If

                            If FillComboBox(cboDoorTime, 1, iMaxTime) = False Then bRet = False
                        End If

                        PanelStandard.Visible = True
                        If LoadStandardRelay() = False Then bRet = False

                    ' An unrecognised relay style hides all three panels and the defaults button
                    ' and reports failure.
                    Case Else
                        bRet = False
                        cmdDefaults.Visible = False
                        PanelHybrid.Visible = False
                        Panel848.Visible = False
                        PanelStandard.Visible = False
                End Select
            End If

            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs after success, failure or an exception: remembers the device for the tab check,
            ' marks the form unchanged because the controls now show stored data rather than user
            ' edits, and resumes layout.
            m_LastMacNum = m_MacNum

            SetChangedState(False)

            PanelMain.ResumeLayout(False)
            m_IgnoreClicks = False
        End Try

    End Function

    ''' <summary>
    ''' Shows the 848 controls the device supports and selects the stored 848 settings for
    ''' m_RelayNum, falling back to Load848Defaults when no record can be read. An unmatched SIP,
    ''' VPH, control or deactivation value only clears its combo, whereas an unmatched default
    ''' state, monitor interval or blink setting also makes the result False.
    ''' </summary>
    Private Function Load848Relay() As Boolean
        Dim oItem As dbRelay848 = Nothing
        Dim sTgt As String
        Dim iIdx As Integer
        Dim i As Integer
        Dim iFound As Integer
        Dim iFormat As VoipDeviceInfo.DeviceEnums.CodeMapFormats
        Dim oCode As dbCodeMap
        Dim bRet As Boolean

        Try
            bRet = True

            m_Description = ""

            Panel848.SuspendLayout()

            ' Visibility follows the device flags: SIP active time on its own flag, the four
            ' VPH-related combos together on m_HasVPH, and every blink control on m_Ext848Values.
            lblSIPActiveTime.Visible = m_HasSIPActiveTime
            cboSIPActiveTime.Visible = m_HasSIPActiveTime

            lblVPHActiveTime.Visible = m_HasVPH
            cboVPHActiveTime.Visible = m_HasVPH
            lblBaseActiveTime.Visible = m_HasVPH
            cboBaseActiveTime.Visible = m_HasVPH
            lblCtlMode.Visible = m_HasVPH
            cboCtlMode.Visible = m_HasVPH
            lblDeactivateMode.Visible = m_HasVPH
            cboDeactivateMode.Visible = m_HasVPH

            lblBlinkOn.Visible = m_Ext848Values
            cboBlinkOn.Visible = m_Ext848Values
            lblBlinkRate.Visible = m_Ext848Values
            txtBlinkSecs.Visible = m_Ext848Values
            cboBlinkMS.Visible = m_Ext848Values
            lblBlinkSecs.Visible = m_Ext848Values
            lblBlinkMS.Visible = m_Ext848Values
            lblBlinkMsg.Visible = m_Ext848Values

            ' A missing record loads defaults and still returns False, so the caller knows nothing
            ' stored was found.
            If dbAccess.Relays848_GetItem(m_MacNum, m_RelayNum, oItem) = False Then
                bRet = False
                Load848Defaults()
            Else
                m_Description = oItem.Description

                txt848Name.Text = m_Description

                ' An unmatched stored state falls back to the first entry, so the combo is never
                ' left blank when it has items.
                If SelectStrComboByValue(cboDefState, oItem.DefState) = False Then
                    bRet = False
                    If cboDefState.Items.Count > 0 Then
                        cboDefState.SelectedIndex = 0
                    End If
                End If

                If Load848MonitorInterval(oItem.MonitorInterval) = False Then bRet = False


                If m_HasSIPActiveTime = True Then
                    If SelectComboIndex(cboSIPActiveTime, oItem.SIPActiveTime) = False Then
                        cboSIPActiveTime.SelectedIndex = -1
                    End If
                End If

                If m_HasVPH = True Then
                    If SelectComboIndex(cboVPHActiveTime, oItem.VPHActiveTime) = False Then
                        cboVPHActiveTime.SelectedIndex = -1
                    End If
                    If SelectComboIndex(cboBaseActiveTime, oItem.BaseActiveTime) = False Then
                        cboBaseActiveTime.SelectedIndex = -1
                    End If
                    If cboCtlMode.SelectItemValue(oItem.CtlMode) = False Then
                        cboCtlMode.SelectedIndex = -1
                    End If
                    If cboDeactivateMode.SelectItemValue(oItem.DeactivateMode) = False Then
                        cboDeactivateMode.SelectedIndex = -1
                    End If
                End If

                ' The follow target is matched by its code string. OFF or an empty code both mean
                ' OFF with the Unknown wildcard format; otherwise the string is the follow code, a
                ' dash and the follow relay, matched together with the stored format.
                iFound = -1

                If oItem.FollowCode = "OFF" Or Len(oItem.FollowCode) = 0 Then
                    sTgt = "OFF"
                    iFormat = VoipDeviceInfo.DeviceEnums.CodeMapFormats.Unknown
                Else
                    sTgt = oItem.FollowCode & "-" & oItem.FollowRelay
                    iFormat = oItem.FollowFormat
                End If

                If cboFollowRelay.Items.Count > 0 Then
                    ' Preselects the first entry, so an unmatched target leaves index 0 selected
                    ' until the missing-entry handling below replaces it.
                    cboFollowRelay.SelectedIndex = 0

                    For i = 0 To (cboFollowRelay.Items.Count - 1)
                        oCode = CType(cboFollowRelay.Items(i), dbCodeMap)
                        ' An Unknown format acts as a wildcard and matches an entry of any
                        ' MapFormat. Any other format must equal the entry's MapFormat exactly.
                        If oCode.CodeString = sTgt AndAlso
                           (iFormat = VoipDeviceInfo.DeviceEnums.CodeMapFormats.Unknown Or iFormat = oCode.MapFormat) Then
                            iFound = i
                            cboFollowRelay.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If

                ' m_MissingFollow holds the index of an entry added for a follow target that
                ' wasn't in the list. A match on that same entry keeps it; a match anywhere else
                ' removes it, so added entries from an earlier relay don't pile up.
                If iFound >= 0 Then
                    If iFound <> m_MissingFollow Then
                        RemoveMissingFollow()
                    End If
                Else
                    ' With no match, any earlier added entry is removed first, then a new one is
                    ' built from the stored code, relay and format, added, selected and its index
                    ' recorded. An empty follow code adds nothing and leaves the first entry
                    ' selected.
                    RemoveMissingFollow()

                    If Len(oItem.FollowCode) > 0 Then
                        oCode = BuildCodeMapItem(VoipDeviceInfo.DeviceEnums.CodeMapModes.FollowItem, oItem.FollowCode, oItem.FollowRelay, oItem.FollowFormat)
                        If oCode Is Nothing Then
                            bRet = False
                        Else
                            iIdx = -1
                            iIdx = cboFollowRelay.Items.Add(oCode)
                            If iIdx >= 0 Then
                                cboFollowRelay.SelectedIndex = iIdx
                                m_MissingFollow = iIdx
                            Else
                                bRet = False
                            End If
                        End If
                    End If
                End If

                ' An unmatched blink mode falls back to the CLOSED entry, and the result of that
                ' fallback isn't checked.
                If m_Ext848Values = True Then
                    If SelectStrComboByValue(cboBlinkOn, oItem.BlinkOn) = False Then
                        bRet = False
                        SelectStrComboByValue(cboBlinkOn, "CLOSED")
                    End If
                    If Load848BlinkRate(oItem.BlinkRate) = False Then bRet = False
                End If
            End If

            Return bRet
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Panel848.ResumeLayout(False)
        End Try

    End Function

    ''' <summary>
    ''' Fills the 848 controls from a freshly initialised dbRelay848 when no stored record exists,
    ''' naming it from the one-based relay number: m_RelayNum 0 gives REL-1 and 3 gives REL-4. A
    ''' negative relay number keeps the description InitDefaults set. It returns by assigning to its
    ''' own name, so any path that doesn't clear it ends True.
    ''' </summary>
    Private Function Load848Defaults() As Boolean
        Dim oItem As dbRelay848

        Try
            Load848Defaults = True

            oItem = New dbRelay848

            InitDefaults(oItem)
            If m_RelayNum >= 0 Then
                oItem.Description = String.Format("REL-{0}", m_RelayNum + 1)
            End If

            txt848Name.Text = oItem.Description

            ' The follow list isn't searched here; the first entry is taken as the default target.
            If cboFollowRelay.Items.Count > 0 Then
                cboFollowRelay.SelectedIndex = 0
            End If

            If SelectStrComboByValue(cboDefState, oItem.DefState) = False Then
                Load848Defaults = False
                If cboDefState.Items.Count > 0 Then
                    cboDefState.SelectedIndex = 0
                End If
            End If

            If Load848MonitorInterval(oItem.MonitorInterval) = False Then Load848Defaults = False

            If m_HasSIPActiveTime = True Then
                If SelectComboIndex(cboSIPActiveTime, oItem.SIPActiveTime) = False Then
                    cboSIPActiveTime.SelectedIndex = -1
                End If
            End If

            If m_HasVPH = True Then
                If SelectComboIndex(cboVPHActiveTime, oItem.VPHActiveTime) = False Then
                    cboVPHActiveTime.SelectedIndex = -1
                End If
                If SelectComboIndex(cboBaseActiveTime, oItem.BaseActiveTime) = False Then
                    cboBaseActiveTime.SelectedIndex = -1
                End If
                If cboCtlMode.SelectItemValue(oItem.CtlMode) = False Then
                    cboCtlMode.SelectedIndex = -1
                End If
                If cboDeactivateMode.SelectItemValue(oItem.DeactivateMode) = False Then
                    cboDeactivateMode.SelectedIndex = -1
                End If
            End If

            If m_Ext848Values = True Then
                If SelectStrComboByValue(cboBlinkOn, oItem.BlinkOn) = False Then
                    If cboBlinkOn.Items.Count > 0 Then
                        cboBlinkOn.SelectedIndex = 0
                    End If
                End If
                If Load848BlinkRate(oItem.BlinkRate) = False Then Load848Defaults = False
            End If


        Catch ex As Exception
            Load848Defaults = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Splits a blink rate in milliseconds into whole seconds for txtBlinkSecs and a remainder
    ''' selected in cboBlinkMS. For 2500 the text becomes 2 and 500 is selected; for 700 the text
    ''' stays 0 and 700 is selected; zero or a negative rate is selected as it stands. The result of
    ''' selecting the remainder isn't checked, so only an exception makes this return False.
    ''' </summary>
    Private Function Load848BlinkRate(ByVal BlinkRate As Integer) As Boolean
        Dim iItem As Integer

        Try
            Load848BlinkRate = True

            ' Resets to zero seconds and the first millisecond entry before applying the value, so
            ' nothing from the previously shown relay remains.
            txtBlinkSecs.Text = "0"
            If cboBlinkMS.Items.Count > 0 Then
                cboBlinkMS.SelectedIndex = 0
            End If

            If BlinkRate > 0 Then
                iItem = BlinkRate \ 1000
                If iItem > 0 Then
                    BlinkRate = BlinkRate Mod 1000
                Else
                    iItem = 0
                End If
                txtBlinkSecs.Text = CStr(iItem)
            End If

            SelectComboValue(cboBlinkMS, BlinkRate)

        Catch ex As Exception
            Load848BlinkRate = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Breaks a monitor interval in milliseconds into hours, minutes, seconds and a millisecond
    ''' remainder, each stage working on what the previous one left. For 3725500: 1 hour leaves
    ''' 125500, 2 minutes leaves 5500, 5 seconds leaves 500, which is selected in cboMonMS. A stage
    ''' whose quotient is zero writes 0 and passes the value on unchanged, so 45000 gives 0 hours, 0
    ''' minutes and 45 seconds.
    ''' </summary>
    Private Function Load848MonitorInterval(ByVal MonitorInterval As Integer) As Boolean
        Dim iItem As Integer

        Try
            Load848MonitorInterval = True

            txtMonHours.Text = "0"
            txtMonMins.Text = "0"
            txtMonSecs.Text = "0"

            'Load first item then override
            If cboMonMS.Items.Count > 1 Then
                cboMonMS.SelectedIndex = 1
            ElseIf cboMonMS.Items.Count > 0 Then
                cboMonMS.SelectedIndex = 0
            End If

            If MonitorInterval > 0 Then
                iItem = MonitorInterval \ 3600000
                If iItem > 0 Then
                    MonitorInterval = MonitorInterval Mod 3600000
                Else
                    iItem = 0
                End If
                txtMonHours.Text = CStr(iItem)
            End If

            If MonitorInterval > 0 Then
                iItem = MonitorInterval \ 60000
                If iItem > 0 Then
                    MonitorInterval = MonitorInterval Mod 60000
                Else
                    iItem = 0
                End If
                txtMonMins.Text = CStr(iItem)
            End If

            If MonitorInterval > 0 Then
                iItem = MonitorInterval \ 1000
                If iItem > 0 Then
                    MonitorInterval = MonitorInterval Mod 1000
                Else
                    iItem = 0
                End If
                txtMonSecs.Text = CStr(iItem)
            End If

            ' Only an exception makes this return False; a remainder that isn't found in cboMonMS
            ' isn't reported.
            SelectComboValue(cboMonMS, MonitorInterval)

        Catch ex As Exception
            Load848MonitorInterval = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Loads the stored function, schedule flag, clock type and pulse timing for a hybrid or clock
    ''' relay after resetting the name, pulse fields and schedule checkbox. The schedule event count
    ''' is read before the relay record, so it is set even when the record is missing. Settings are
    ''' applied only where the function uses them: the schedule flag for schedule relays, the clock
    ''' type for clock-control relays, and pulse duration and start only for the ClockOADP clock
    ''' type.
    ''' </summary>
    Private Function LoadHybridRelay() As Boolean
        Dim oItem As dbRelay = Nothing
        Dim iEvents As Integer
        Dim iType As Integer
        Dim bRet As Boolean

        Try
            bRet = True

            PanelHybrid.SuspendLayout()

            m_Description = ""
            txtHybridName.Text = ""

            dpPulseDuration.Duration = 0
            SetPulseStart(0, 0, 0)

            chkScheduleEnable.Checked = True

            iEvents = dbAccess.RelaySchedule_GetNumEvents(m_MacNum, m_RelayNum)
            SetNumScheduleEvents(iEvents)

            ' A missing relay record keeps the reset values, selects the first clock type and
            ' clears the function selection.
            If dbAccess.Relays_GetItem(oItem, m_MacNum, m_RelayNum) = False Then
                bRet = False

                SelectFirstClockType()
                cboHybridFunction.SelectedIndex = -1
            Else
                m_Description = oItem.Description
                txtHybridName.Text = m_Description
                ' An unmatched function leaves iType at -1, which is what the schedule and clock
                ' checks below receive.
                If SelectComboByValue(cboHybridFunction, oItem.RelayFunction) = True Then
                    iType = oItem.RelayFunction
                Else
                    bRet = False
                    iType = -1
                    cboHybridFunction.SelectedIndex = -1
                End If

                If VoipDeviceInfo.DeviceInfo.IsScheduleRelay(m_RelayStyle, iType) = True Then
                    chkScheduleEnable.Checked = oItem.ScheduleEnable
                End If

                ' Relays that don't control a clock still get the first clock type selected, so
                ' the combo doesn't keep a value from another relay.
                If VoipDeviceInfo.DeviceInfo.IsClockCtrlRelay(m_RelayStyle, iType) = False Then
                    SelectFirstClockType()
                Else
                    If SelectComboByValue(cboClockType, oItem.ClockType) = False Then
                        bRet = False
                        SelectFirstClockType()
                    Else
                        If cboClockType.SelectedItem IsNot Nothing AndAlso  'This check not necessary but prevents a warning
                           CType(cboClockType.SelectedItem, clsItemForList).ItemVal = VoipDeviceInfo.DeviceEnums.RelayClockTypes.ClockOADP Then
                            dpPulseDuration.Duration = oItem.PulseDuration
                            If SetPulseStart(oItem.PulseHour, oItem.PulseMins, oItem.PulseSecs) = False Then bRet = False
                        End If
                    End If
                End If
            End If

            Return bRet
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' SetupHybridFunction runs after every outcome, so the panel matches whatever function
            ' ended up selected, including none.
            SetupHybridFunction()
            PanelHybrid.ResumeLayout(False)
        End Try

    End Function

    ''' <summary>
    ''' Fills the standard panel in order: channel list, defaults, function, priority range,
    ''' supervise addresses, door time and relay tone. Door time and relay tone come from the relay
    ''' itself only for an OnDTMF relay with the matching local flag, and otherwise from device-wide
    ''' records. Finally resets the priority combos when they weren't loaded and refreshes the
    ''' controls that depend on the function.
    ''' </summary>
    Private Function LoadStandardRelay() As Boolean
        Dim oItem As dbRelay = Nothing
        Dim oProp As dbProperties = Nothing
        Dim oSIP As dbSIPChannel = Nothing
        Dim sAddr As String
        Dim bRet As Boolean
        Dim iValue As Integer
        Dim iType As Integer
        Dim iItem As Integer
        Dim iTotal As Integer
        Dim i As Integer
        Dim bFound As Boolean
        Dim bPrio As Boolean
        Dim bRmtSuper As Boolean
        Dim sTone As String
        Dim lvItem As ListViewItem
        Dim oLst As List(Of String)
        Dim oNew As HashSet(Of String)
        Dim oTbl As HashSet(Of String) = Nothing


        Try
            bRet = True

            PanelStandard.SuspendLayout()

            ' The channel combo holds 1 up to the device's channel count and is indexed from zero,
            ' so index n means channel n+1. The relay number is the initial index when it fits;
            ' with 4 channels, relay number 5 falls back to index 0. A stored channel within range
            ' overrides this below.
            iTotal = dbAccess.Boxes_GetNumChannels(m_MacNum)

            cboChannel.Items.Clear()
            If iTotal > 0 Then
                For i = 1 To iTotal
                    cboChannel.Items.Add(i)
                Next
            End If
            AdjustChannelsCombo(iTotal)

            If cboChannel.Items.Count > 0 Then
                If m_RelayNum < cboChannel.Items.Count Then
                    cboChannel.SelectedIndex = m_RelayNum
                Else
                    cboChannel.SelectedIndex = 0
                End If
            End If

            ' Defaults are set before the record is read: door time 5, relay tone #, notify delay
            ' 0, the first fail threshold entry and every supervise row unchecked, so fields the
            ' stored function doesn't cover keep these values.
            txtSuperIP.Text = ""

            SelectComboValue(cboDoorTime, 5)
            SelectStrComboByValue(cboRelayTone, "#")
            lblNotifyDelay.Visible = m_AllowNotifyDelay
            txtNotifyDelay.Visible = m_AllowNotifyDelay
            txtNotifyDelay.Text = "0"

            If DEVINFO(m_DevType).RelayFailThreshold.HasFeature(m_VersObj) Then
                lblFailThreshold.Visible = True
                cboFailThreshold.Visible = True
            Else
                lblFailThreshold.Visible = False
                cboFailThreshold.Visible = False
            End If
            If cboFailThreshold.Items.Count > 0 Then
                cboFailThreshold.SelectedIndex = 0
            End If

            For Each lvItem In lvSuper.Items
                lvItem.Checked = False
            Next

            If dbAccess.Relays_GetItem(oItem, m_MacNum, m_RelayNum) = False Then
                bRet = False
                cboStndFunction.SelectedIndex = -1
            Else
                If cboChannel.Items.Count > 0 AndAlso oItem.Channel < cboChannel.Items.Count Then
                    cboChannel.SelectedIndex = oItem.Channel
                End If

                If SelectComboByValue(cboStndFunction, oItem.RelayFunction) = True Then
                    iType = oItem.RelayFunction
                Else
                    bRet = False
                    iType = -1
                    cboStndFunction.SelectedIndex = -1
                End If

                ' The priority range is loaded only for a OnCall when priority is allowed.
                ' Every other case resets both combos in Finally.
                If iType = VoipDeviceInfo.DeviceEnums.RelayFuncsStnd.OnCall AndAlso m_AllowPriority = True Then
                    bPrio = True
                    If SelectComboValue(cboMinPriority, oItem.LowerPriority) = False Then
                        bRet = False
                        InitMinPriority()
                    End If
                    If SelectComboValue(cboMaxPriority, oItem.UpperPriority) = False Then
                        bRet = False
                        InitMaxPriority()
                    End If
                End If

                ' Supervise relays also load their fail threshold, notify delay and the addresses
                ' they watch; the threshold selection result isn't checked.
                If iType = VoipDeviceInfo.DeviceEnums.RelayFuncsStnd.Supervise Then
                    SelectComboValue(cboFailThreshold, oItem.FailThreshold)
                    txtNotifyDelay.Text = CStr(oItem.NotifyDelay)

                    If dbAccess.RelaySupervise_GetAddresses(m_MacNum, m_RelayNum, oTbl) = False Then
                        bRet = False
                    ElseIf oTbl.Count > 0 Then
                        ' bRmtSuper becomes the device's supervise IP flag only here, when stored
                        ' supervise addresses exist; Finally uses it to show or hide the transfer
                        ' button.
                        bRmtSuper = m_HasDevSuperIP
                        oNew = New HashSet(Of String)

                        ' A row is checked when its address, taken from the second column, is in
                        ' the stored set. Matched addresses move from oTbl to oNew, so a later row
                        ' with the same address is still checked through oNew, and afterwards oTbl
                        ' holds only stored addresses that no row showed.
                        For Each lvItem In lvSuper.Items
                            sAddr = lvItem.SubItems(1).Text

                            If oTbl.Contains(sAddr) = True Then
                                lvItem.Checked = True
                                oTbl.Remove(sAddr)
                                oNew.Add(sAddr)
                            ElseIf oNew.Contains(sAddr) = True Then
                                lvItem.Checked = True
                            End If
                        Next

                        ' Stored addresses with no row are added as new checked rows in sorted
                        ' order and set m_AnyMissingSuper; a failed add makes the result False.
                        ' For example, stored B, A and C with only A listed adds B and then C.
                        If oTbl.Count > 0 Then
                            oLst = oTbl.ToList()
                            oLst.Sort()

                            For Each sAddr In oLst
                                If AddSuperviseItem("", sAddr, True, False) = True Then
                                    m_AnyMissingSuper = True
                                Else
                                    bRet = False
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            ' iValue stays 0 unless the relay's own door time applies, and any value of zero or
            ' less falls back to the device property. For example, an OnDTMF relay with door time
            ' 0 uses the device's door time instead.
            If m_AllowDoorTime = True Then
                iValue = 0

                ' The per-relay door time is used only for a OnDTMF relay when local door time
                ' applies. oItem is Nothing when the relay read failed, because this block runs
                ' outside the Else.
                If m_LocalDoorTime = True AndAlso
                   oItem IsNot Nothing AndAlso
                   oItem.RelayFunction = VoipDeviceInfo.DeviceEnums.RelayFuncsStnd.OnDTMF Then
                    iValue = oItem.DoorTime
                End If

                If iValue <= 0 Then
                    If dbAccess.Properties_GetItem(oProp, m_MacNum) = False Then
                        bRet = False
                    Else
                        iValue = oProp.DoorTime
                    End If
                End If

                ' A value that isn't already in the combo, such as 120 when the list stops at 99,
                ' is added as a new item and selected, so the stored value is shown rather than
                ' replaced.
                If iValue > 0 Then
                    If SelectComboValue(cboDoorTime, iValue) = False Then
                        iItem = cboDoorTime.Items.Add(iValue)
                        cboDoorTime.SelectedIndex = iItem
                    End If
                End If
            End If

            ' The relay's own tone is used only for an OnDTMF relay with local tone enabled;
            ' otherwise the tone comes from SIP channel 0. If both are blank, the # default stays
            ' selected.
            If m_AllowRelayTone = True Then
                bFound = False
                sTone = String.Empty

                If m_LocalRelayTone = True AndAlso
                   oItem IsNot Nothing AndAlso
                   oItem.RelayFunction = VoipDeviceInfo.DeviceEnums.RelayFuncsStnd.OnDTMF Then
                    sTone = oItem.RelayTone
                End If

                If String.IsNullOrWhiteSpace(sTone) Then
                    If dbAccess.SIPChannels_GetItem(oSIP, m_MacNum, 0) = False Then
                        bRet = False
                    Else
                        sTone = oSIP.RelayTone
                    End If
                End If

                If Not String.IsNullOrWhiteSpace(sTone) Then
                    If SelectStrComboByValue(cboRelayTone, sTone) = False Then bRet = False
                End If
            End If

            ' A width of -2 asks the ListView to autosize the address column after missing
            ' addresses have been added as rows.
            If m_AnyMissingSuper = True Then
                lvSuper.Columns(1).Width = -2
            End If

            Return bRet
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' bPrio is True only when an OnCall relay's priorities were loaded, so on every other
            ' path, an exception included, both priority combos are reset here.
            If bPrio = False Then
                InitMinPriority()
                InitMaxPriority()
            End If
            SetFullRangeState()
            SetupStandardFunction()

            ' bRmtSuper stays False unless a supervise relay had stored addresses, so the transfer
            ' button is hidden in every other case.
            cmdSuperTransfer.Visible = bRmtSuper

            PanelStandard.ResumeLayout(False)
        End Try

    End Function

    ''' <summary>
    ''' Removes the follow entry that Load848Relay added for a target not in the list and sets
    ''' m_MissingFollow back to -1. Only an index above zero and inside the list is removed; 0, -1
    ''' or an index past the end leaves both the list and the field unchanged.
    ''' </summary>
    Private Function RemoveMissingFollow() As Boolean

        Try
            RemoveMissingFollow = True

            If m_MissingFollow > 0 AndAlso
               m_MissingFollow < cboFollowRelay.Items.Count Then
                cboFollowRelay.Items.RemoveAt(m_MissingFollow)
                m_MissingFollow = -1
            End If

        Catch ex As Exception
            RemoveMissingFollow = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

#End Region

#Region "Save Data"

    ''' <summary>
    ''' Saves the shown relay through the routine for m_RelayStyle, but only when m_InfoChanged is
    ''' set; an unchanged form returns True without writing. MsgShown starts False and is passed on
    ''' by reference for the save routine to set. A style with no case, or an exception, returns
    ''' False, since the result is assigned only when a save call returns, and the cursor is
    ''' restored in Finally in every case.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Try
            SaveData = False
            MsgShown = False

            If m_InfoChanged = False Then
                SaveData = True
            Else
                Cursor = Cursors.WaitCursor

                Select Case m_RelayStyle
                    Case VoipDeviceInfo.DeviceEnums.RelayStyles.Type848
                        SaveData = Save848Relay(MsgShown)

                    Case VoipDeviceInfo.DeviceEnums.RelayStyles.HybridCPU,
                         VoipDeviceInfo.DeviceEnums.RelayStyles.HybridAdmin,
                         VoipDeviceInfo.DeviceEnums.RelayStyles.ClockGW
                        SaveData = SaveHybridRelay(MsgShown)

                    Case VoipDeviceInfo.DeviceEnums.RelayStyles.Standard
                        SaveData = SaveStandardRelay(MsgShown)
                End Select
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try

    End Function

#End Region

End Class
