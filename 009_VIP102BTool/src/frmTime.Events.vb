Imports VoipDataAccess.DataItems
Imports VoipDataAccess
Imports VoipDeviceInfo

Imports DeviceEnums = VoipDeviceInfo.DeviceEnums

Partial Friend Class frmTime
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)

        Try

            ' Base scaling runs first so the scaler and button images use the already scaled
            ' sizes. Errors are only traced so a scaling failure does not stop the form from
            ' laying out.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As System.Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#Region "Initialization"

#Region "Load Events"

    Private Sub frmTime_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            '------------------------------------------------
            ' Control scaling done by InitializeComponent().
            '------------------------------------------------
            m_IgnoreClicks = True

            ' Starts unchanged so loading values does not count as a user edit.
            SetChangedState(False)

            ' Heights are taken before LoadData and any layout change, so they hold the designer
            ' sizes.
            m_OrigFormHeight = Me.Height
            m_OrigGroupHeight = Me.GroupBox1.Height
            m_OrigPanelHeight = Me.PanelClock.Height

            ' The tracker is built before InitializeClockInfo and is used to find format items by
            ' key when the style changes.
            m_ListTracker = New clsListItemTracker(Me.lvClockFormat)

            '-------------------------------------------------------
            '    Missing items are used to both hide and show items
            ' that are no longer supported. This allows a user to
            ' view the setting with an old version of software, but
            ' disallows changing the option with a new version.
            '
            '    The item stays checked until reset. When ApplyChanges
            ' is called the information is obtained again from the GUI.
            ' Values from a future version are kept, until a reset is
            ' done. This is so that a nearby device with a higher level
            ' of firmware is not screwed up.
            '-------------------------------------------------------
            m_VersObj = VoipDeviceInfo.VersFuncs.DefaultVersion()
            m_MissingOffset = -1

            ' Every capability starts off; only LoadData can turn a feature on for this device.
            m_PropType = DeviceEnums.PropTypes.None
            m_TimeLevel = DeviceEnums.TimeLevels.None

            m_ICTime = False
            m_HasMultiNtp = False
            m_HasNtpOrder = False

            m_ShowClockColor = False
            m_ShowClockFormat = False
            m_Show24Hour = False
            m_ShowRateValues = False

            m_PosixAllowed = False
            m_PosixSupport = False

            m_ShowAllClocks = False
            m_CheckForServer = False

            m_MaxBrightAllowed = 12
            m_AddrStyle = DeviceEnums.AddrStyles.Unlimited
            m_NtpCorrectType = DeviceEnums.NtpCorrectTypes.None

            FillDstWeeks()
            FillDstDays()
            FillDstMonths()
            FillHoursOffset()
            FillMinsOffset()
            FillPosixLookup()

            FillSynchInterval()

            '------------------------------------------
            ' Order of initialization items is
            ' the same as the GUI.
            '------------------------------------------
            InitializeNtpOrder()
            InitializeGatewayControls()
            InitializeRateControls()
            InitializeClockInfo()

            ' MaxLength only limits typing; text assigned in code, such as the default rule, is
            ' not cut to 100 characters.
            Me.txtPosix.MaxLength = 100

            Me.ToolTip1.SetToolTip(Me.pbPosixWarn, "POSIX strings might be unsupported on this device.")
            Me.ToolTip1.SetToolTip(Me.pbServerWarn, "A Time Server is required for VoIP Protocol Encryption.")

            ' Runs after every Fill call so the combos already hold the items that the loaded
            ' values select.
            LoadData(True)

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        Finally

            ' Handlers stay suppressed for the whole load, including LoadData, and are re-enabled
            ' even if loading throws.
            m_IgnoreClicks = False
        End Try
    End Sub

#End Region

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Identifies the device that every button on this form acts on.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    '----------------------------------------------
    ' Server can use both IP address and IP name.
    ' Server is an IP address only.
    '----------------------------------------------
    Private ReadOnly Property ServerIPOnly() As Boolean
        Get
            ' True only for IPOnly; every other style, including the Unlimited default, allows
            ' host names.
            If m_AddrStyle = DeviceEnums.AddrStyles.IPOnly Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#End Region

#Region "Adjust Mode"

    '-------------------------------------------
    ' Entry point for Pst/Man mode change.
    '-------------------------------------------
    Private Sub AdjustModeCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles rbPosix.CheckedChanged, _
                rbManual.CheckedChanged

        Try

            If m_IgnoreClicks = False Then
                ' CheckedChanged fires for the button losing its check and for the one gaining it;
                ' acting only on the checked one keeps the work to once per switch.
                If CType(sender, System.Windows.Forms.RadioButton).Checked = True Then
                    SetupAdjustmentCtrls()
                    SetChangedState(True)
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Button Handlers"

    '-------------------------------------------------------------------------------------
    ' Enabled state for most buttons is handled in SetAllWidgets().
    ' Refresh and Defaults are always enabled and do not require GUI value checking.
    ' The gateway values can change using those functions.
    '-------------------------------------------------------------------------------------
    Private Sub cmdAdjust_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdjust.Click
        Dim AllowAdjust As Boolean
        Dim IsVerified As Boolean

        Dim MacSet As HashSet(Of String)
        Dim AdjustFrm As frmAdjustTime

        Try

            ' Pending edits must save first; if ApplyChanges fails, no dialog opens.
            If ApplyChanges() = True Then

                '------------------------------------------
                ' No Verify check required for Sample.
                '------------------------------------------
                If DeviceInfo.IsSampleDevice(m_MacNum) = True Then
                    ' Sample devices skip verification entirely.
                    AllowAdjust = True

                Else

                    MacSet = New HashSet(Of String)
                    MacSet.Add(m_MacNum)

                    ' A True result alone does not allow the dialog; the stored verified state is
                    ' read again below. On False nothing is shown and AllowAdjust stays False.
                    If frmMaine.DefInstance.VerifyDevices(DeviceEnums.VerifyTypes.TimeAdjust, MacSet) = True Then

                        ' IsVerified is only trusted after this read; a device that declined
                        ' verification gets the warning instead of the dialog.
                        dbAccess.Boxes_GetVerifiedState(m_MacNum, IsVerified)

                        If Not IsVerified Then

                            MsgBox("Verification is required before using Time Adjustments.", MsgBoxStyle.Exclamation, "Verification Required")

                        Else
                            AllowAdjust = True
                        End If
                    End If
                End If

                If AllowAdjust = True Then

                    AdjustFrm = New frmAdjustTime()
                    AdjustFrm.MacNum = m_MacNum

                    AdjustFrm.ShowDialog()
                    ' ShowDialog does not dispose the form on close, so it is disposed here.
                    AdjustFrm.Dispose()
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try

            ApplyChanges()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try

            ' Reloads stored values, discarding edits not yet applied.
            LoadData(False)

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Dim CopyFrm As frmCopySettings

        Try

            ' The copy dialog reads saved settings, so the current edits are applied first.
            If ApplyChanges() = True Then

                CopyFrm = New frmCopySettings()
                CopyFrm.CopyType = frmCopySettings.CopyTypes.CopyTime
                CopyFrm.MacNum = m_MacNum

                CopyFrm.ShowDialog()
                CopyFrm.Dispose()
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Dim DefProps As dbProperties
        Dim ServerList As List(Of String)
        ' Stays False when the server grid is not filled, which leaves NTP correction unchecked.
        Dim CorrectOn As Boolean       ' suppress compiler warning.

        Try

            DefProps = New dbProperties()
            InitDefaults(DefProps)
            DefProps.MacNum = m_MacNum

            If m_ICTime = False Then

                '-------------------------------------------------------------
                ' If the time is not IC initiated (times are described in
                ' frmMaine), then set appropriate values for real clock;
                ' otherwise, some default values are set behind the scenes.
                '-------------------------------------------------------------
                If m_TimeLevel = DeviceEnums.TimeLevels.NamedZones Then
                    modUtility.SelectComboByValue(Me.cboBoxTimeZone, DefProps.BoxTimeZone)

                ElseIf m_TimeLevel = DeviceEnums.TimeLevels.Offsets Then

                    SelectTimeOffset(DefProps)
                    Me.chkDST.Checked = DefProps.UseDST

                    '-------------------------------------------------------
                    ' For defaults POSIX is used, if there are values from
                    ' the Gateway and if POSIX input is allowed.
                    '-------------------------------------------------------
                    If HasGatewayValues() = True And m_PosixSupport = True Then
                        ' POSIX rule: standard time 5 hours behind UTC, daylight time from the
                        ' second Sunday of March to the first Sunday of November, switching at
                        ' 02:00.
                        Me.txtPosix.Text = "EST5EDT,M3.2.0/02:00,M11.1.0/02:00"
                        ' Setting Checked raises AdjustModeCheckedChanged, which rebuilds the
                        ' adjustment controls and marks the form changed. The guard skips the set
                        ' when the button is already checked.
                        If Me.rbPosix.Checked = False Then
                            Me.rbPosix.Checked = True
                        End If

                    Else
                        Me.txtPosix.Text = ""
                        If Me.rbManual.Checked = False Then
                            Me.rbManual.Checked = True
                        End If
                    End If
                End If
            End If

            '--------------------------------------------------------
            ' GUI settings for NTP servers and time correct methods,
            ' depend on if ICTime is TRUE.
            '--------------------------------------------------------
            If m_ICTime = False Then

                ' The server list is emptied first; it stays empty unless gateway values exist and
                ' multiple servers are allowed.
                Me.txtTimeServer.Text = ""
                ClearServersGrid()

                If HasGatewayValues() = True And m_HasMultiNtp = True Then

                    '-------------------------------------------------------------
                    ' If there is gateway information, multiple NTP hosts allowed,
                    ' then use the default servers. Calls to ShowServerGridItem()
                    ' are made by the fill code.
                    '-------------------------------------------------------------
                    ServerList = New List(Of String)
                    ' Public NTP pool host names; three entries fill the grid.
                    ServerList.Add("0.pool.ntp.org")
                    ServerList.Add("1.pool.ntp.org")
                    ServerList.Add("2.pool.ntp.org")
                    CorrectOn = FillServersGrid(ServerList)
                End If


                If m_HasNtpOrder = True Then
                    modUtility.SelectComboByValue(Me.cboNtpOrder, m_DefaultNtpOrder)
                End If


                ''''''''''''''''''''''''''''''''''''''''''''''
                ' Time Correction Control defaults.
                ''''''''''''''''''''''''''''''''''''''''''''''
                If m_NtpCorrectType <> DeviceEnums.NtpCorrectTypes.None Then
                    ' m_IgnoreClicks is False during defaults, so this also raises
                    ' chkNTPCorrect_CheckedChanged, which calls SetCorrectState and marks the form
                    ' changed. CorrectOn is False unless FillServersGrid ran and returned True.
                    Me.chkNTPCorrect.Checked = CorrectOn
                    SetCorrectState()

                    Select Case m_NtpCorrectType
                        Case DeviceEnums.NtpCorrectTypes.TimeBased
                            SetNTPCorrectTime(2, 45)

                        Case DeviceEnums.NtpCorrectTypes.Interval
                            modUtility.SelectComboByValue(Me.cboNTPSynchInt, 1)

                        Case Else
                            '------------------------------------------------------------------
                            ' If adding a new type, all code below must be added to all
                            ' locations where this has been done. Nothing else needs to be set.
                            '------------------------------------------------------------------
                            System.Diagnostics.Debug.Assert(False)
                    End Select
                End If


                ''''''''''''''''''''''''''''''''
                ' Rate Control defaults.
                ''''''''''''''''''''''''''''''''
                If m_ShowRateValues = True Then
                    Me.dpNTPRate.Duration = 3600
                    Me.dpNTPErrorRate.Duration = 30
                End If
            End If

            ''''''''''''''''''''''''''''''''''''''
            ' GUI values can eventually refer
            ' to controls that may be disabled
            ' if gateway values are not present.
            ' Go most independent to least independent.
            ''''''''''''''''''''''''''''''''''''''

            If m_Show24Hour = True Then
                Me.chkFmt24Hour.Checked = DefProps.Fmt24Hour
            End If

            If m_ShowClockColor = True Then
                modUtility.SelectComboByValue(Me.cboClockColor, 1)
            End If

            If m_ShowClockFormat = True Then
                ' Only reselected when it differs, to avoid rebuilding the selection for no
                ' change.
                If GetActiveClockFormat() <> DeviceEnums.ClockFormats.Large12PM Then
                    SelectClockFormat(DeviceEnums.ClockFormats.Large12PM)
                End If
            End If

            '--------------------------------------------------------
            ' These select the last saved values for a device.
            '--------------------------------------------------------
            If HasGatewayValues() = True Then
                ' Runs after every default above, so the device's last saved gateway values
                ' replace those defaults.
                LoadClockGWValues(Nothing)
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Try

            '-----------------------------------------
            ' The easiest refresh way.
            '-----------------------------------------
            SelectPosixLookup()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Special Buttons"

    Private Sub cmdTimeZone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTimeZone.Click
        Dim IsVerified As Boolean
        Dim MacSet As HashSet(Of String)
        Dim tzForm As frmTimeZone

        Try

            If ApplyChanges() = True Then
                If DeviceInfo.IsSampleDevice(m_MacNum) = True Then
                    MsgBox("Time Zone cannot be adjusted on sample devices.", MsgBoxStyle.Exclamation, "Time Zone Not Available")

                Else

                    ' Capability is checked before verification so a device that cannot adjust its
                    ' zone is never prompted to verify.
                    If modVIPTool.DEVINFO(m_DevType).TimeZoneAdjust = False Then
                        MsgBox("Time Zone adjustments are not allowed on this device.", MsgBoxStyle.Exclamation, "Time Zone Not Allowed")


                    Else

                        MacSet = New HashSet(Of String)
                        MacSet.Add(m_MacNum)

                        If frmMaine.DefInstance.VerifyDevices(DeviceEnums.VerifyTypes.TimeZoneAdjust, MacSet) = True Then

                            dbAccess.Boxes_GetVerifiedState(m_MacNum, IsVerified)

                            If Not IsVerified Then

                                MsgBox("Verification is required to adjust the Time Zone.", MsgBoxStyle.Exclamation, "Verification Required")

                            Else

                                tzForm = New frmTimeZone()
                                tzForm.MacNum = m_MacNum

                                tzForm.ShowDialog()
                                tzForm.Dispose()
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Modify Combos"

    Private Sub cboClockStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboClockStyle.SelectedIndexChanged

        If m_IgnoreClicks = False Then

            Try

                ' Refilling and re-checking the format list would otherwise raise ItemCheck and
                ' other handlers part way through; the flag makes them no-ops until Finally.
                m_IgnoreClicks = True

                '-----------------------------------------------------------------------
                ' Fill the correct values and try to set the state if possible.
                ' If a format for the clockstyle does not exist then do not select one.
                '-----------------------------------------------------------------------
                Dim ClStyle As DeviceEnums.ClockStyles = GetActiveClockStyle()
                Dim ClFormat As DeviceEnums.ClockFormats = GetActiveClockFormat()
                Dim OldKey As String
                Dim FormatItem As ListViewItem

                FillClockFormat(ClStyle, ClFormat)
                ' Read again because FillClockFormat replaces the items and may drop or change the
                ' selected format.
                ClFormat = GetActiveClockFormat()

                '-----------------------------------------------------
                ' Move the check mark to the new format. There may
                ' be times when changing the style, where there is
                ' no alternate format to change to.
                '-----------------------------------------------------
                If ClFormat = -1 AndAlso m_CurrFormat <> -1 Then

                    OldKey = BuildClockFormatKey(m_CurrFormat)
                    FormatItem = m_ListTracker.GetItem(OldKey)

                    If FormatItem Is Nothing = False Then
                        ' All marks are cleared first so the restored item is the only checked
                        ' one; the ItemCheck guard is bypassed here because m_IgnoreClicks is
                        ' True.
                        ClearAllClockFormat()
                        FormatItem.Checked = True
                    End If
                End If

                SetChangedState(True)

            Catch ex As Exception

                Trace.WriteLine(ex.ToString)

            Finally

                ' Clears the flag even if the refill throws; otherwise every handler on the form
                ' would stay silenced.
                m_IgnoreClicks = False
            End Try
        End If
    End Sub

    Private Sub cboLookup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLookup.SelectedIndexChanged
        Try

            If m_IgnoreClicks = False Then
                SelectPosixLookup()
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Modify NTP Servers"

    Private Sub cboNtpOrder_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNtpOrder.SelectedIndexChanged
        Try

            If m_IgnoreClicks = False Then
                SetChangedState(True)

                ' The server warning depends on the chosen order, so it is evaluated again after
                ' each change.
                SetupServerWarning()
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Modify Correction"

    '-------------------------------------------------------------------------
    ' These control changes apply for some devices.
    ' Event handler applies to Rs485 and BCD Input controls for 601 RX/RTRX.
    '-------------------------------------------------------------------------
    Private Sub CorrectGW_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRS485Enable.CheckedChanged, chkBCDEnable.CheckedChanged
        Try

            If m_IgnoreClicks = False Then
                ' Gateway controls are re-enabled before the form is marked changed.
                SetupGatewayCtrls()
                SetChangedState(True)
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub chkNTPCorrect_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNTPCorrect.CheckedChanged
        Try

            If m_IgnoreClicks = False Then
                SetCorrectState()
                SetChangedState(True)
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Checked Items"

    '---------------------------------------------------------------------------------
    ' This event is raised when the item selection has started and before it finishes.
    ' The CheckState is the current state, while NewValue is what the changed value
    ' will become. Setting NewValue to the CheckState will reverse the change.
    ' This situation does not indicate a selection has happened, but is only raised
    ' before the item is checked.
    '---------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------
    ' Ignore attempts to uncheck the last one unless clicking between two checked items,
    ' which means selecting a new format.
    '------------------------------------------------------------------------------------
    Private Sub lvClockFormat_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvClockFormat.ItemCheck
        Try

            If m_IgnoreClicks = False Then

                ' CheckedItems still counts the item being unchecked, so a count of 1 means it is
                ' the only checked format; restoring NewValue cancels the uncheck and at least one
                ' format always stays checked. Checking a different item is still allowed.
                If e.CurrentValue = CheckState.Checked And lvClockFormat.CheckedItems.Count = 1 Then
                    e.NewValue = e.CurrentValue
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
