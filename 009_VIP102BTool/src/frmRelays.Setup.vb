' Configures the relay form's controls to match the device and the selected relay function.
' SetNumTabs resizes the tab strip and always finishes by calling SetTabPageSize.
' SetupHybridFunction and SetupStandardFunction show or hide panels for the chosen function: the
' hybrid path refreshes the pulse panel through SetupPulseControls, and the standard path always
' ends by applying the door-unlock and supervision-warning settings. The combo fillers populate
' their lists only while empty, so calling them again leaves the user's choice alone. They all
' read shared form state (m_Scaler, m_RelayStyle and the m_Has/m_Allow flags), and errors are
' written to Trace rather than raised.
Option Explicit On
Option Strict On

Imports VoipDeviceInfo

Partial Friend Class frmRelays
    Inherits System.Windows.Forms.Form

#Region "Members"

#End Region

#Region "Controls"
#End Region

#Region "Functions"
#Region "Helper Functions"
    ''' <summary>
    ''' Picks singular or plural wording for the count, so 1 gives "( 1 Event Configured )" and 0
    ''' gives "( 0 Events Configured )". The Delete button is shown only when at least one event
    ''' exists.
    ''' </summary>
    Private Sub SetNumScheduleEvents(NumEvents As Integer)
        Try
            'Set the label
            If NumEvents = 1 Then
                lblNumEvents.Text = String.Format("( {0} Event Configured )", NumEvents)
            Else
                lblNumEvents.Text = String.Format("( {0} Events Configured )", NumEvents)
            End If

            'Display/hide the Delete button
            If NumEvents > 0 Then
                cmdDeleteEvents.Visible = True
            Else
                cmdDeleteEvents.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Grows or shrinks TabControl1 to NeedCount pages, treating a negative count as 0. Returns
    ''' True only when the final page count equals NeedCount. The Finally block resizes the tabs
    ''' even after an exception.
    ''' </summary>
    Private Function SetNumTabs(NeedCount As Integer) As Boolean
        Try
            'Validate
            If NeedCount < 0 Then
                NeedCount = 0
            End If

            Dim i As Integer
            Dim tp As TabPage
            Dim CurCount As Integer = TabControl1.TabCount

            If NeedCount > CurCount Then
                'Add
                For i = CurCount + 1 To NeedCount
                    ' New pages are titled by their 1-based position, so going from 2 pages to 4
                    ' adds "3" and "4".
                    TabControl1.TabPages.Add(CStr(i))
                Next
            ElseIf NeedCount < CurCount Then
                'Remove
                For i = CurCount To NeedCount + 1 Step -1
                    ' Pages are removed from the end backwards, so the remaining pages keep their
                    ' indexes, and i - 1 turns the 1-based position into a collection index. For
                    ' example, going from 5 to 3 removes index 4 and then index 3.
                    tp = TabControl1.TabPages(i - 1)
                    TabControl1.TabPages.Remove(tp)
                    ' Taking a page out of the collection does not dispose it, so it is disposed
                    ' here to release its window resources.
                    tp.Dispose()
                    tp = Nothing
                Next
            End If

            ' Renumbering runs only when the count changed, and it rewrites only the titles that
            ' differ, keeping the titles a contiguous "1".."N".
            If TabControl1.TabCount <> CurCount Then
                'Re-number
                For i = 1 To TabControl1.TabCount
                    If StrComp(TabControl1.TabPages(i - 1).Text, CStr(i)) <> 0 Then
                        TabControl1.TabPages(i - 1).Text = CStr(i)
                    End If
                Next
            End If

            If TabControl1.TabCount = NeedCount Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            'Reset the size of the tabs
            SetTabPageSize()
        End Try
    End Function


    ''' <summary>
    ''' Splits the control's width evenly among the tabs, less one scaled pixel, and clamps the
    ''' result between the scaled 24 and 45. Height is a fixed scaled 18, and with no tabs the
    ''' maximum width is used. At scale 1 with a width of 300: 10 tabs gives 300 \ 10 - 1 = 29,
    ''' while 20 tabs gives 14, which is raised to 24.
    ''' </summary>
    Private Function SetTabPageSize() As Boolean
        Try
            Dim MinWidth As Integer = m_Scaler.ScaleWidthByCurrent(24)
            Dim MaxWidth As Integer = m_Scaler.ScaleWidthByCurrent(45)
            Dim TabHeight As Integer = m_Scaler.ScaleHeightByCurrent(18)

            Dim idealWidth As Integer = MaxWidth
            Dim NumTabs As Integer = TabControl1.TabCount
            If NumTabs > 0 Then
                idealWidth = TabControl1.Width \ NumTabs - m_Scaler.ScaleWidthByCurrent(1)
                If idealWidth < MinWidth Then
                    idealWidth = MinWidth
                ElseIf idealWidth > MaxWidth Then
                    idealWidth = MaxWidth
                End If
            End If

            TabControl1.ItemSize = New Size(idealWidth, TabHeight)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Checks that the hour is 0-23 and the minutes and seconds are 0-59. If any value is out of
    ''' range, all three are reset to zero and False is returned, but the picker is still set to
    ''' midnight. Valid input such as 7, 30, 0 sets the picker to today at 07:30:00.
    ''' </summary>
    Private Function SetPulseStart(PulseHour As Integer, PulseMins As Integer, PulseSecs As Integer) As Boolean
        Try
            'Validate
            Dim Result As Boolean = True
            If (PulseHour < 0 Or PulseHour > 23) Then
                Result = False
            ElseIf (PulseMins < 0 Or PulseMins > 59) Then
                Result = False
            ElseIf (PulseSecs < 0 Or PulseSecs > 59) Then
                Result = False
            End If
            If Result = False Then
                PulseHour = 0
                PulseMins = 0
                PulseSecs = 0
            End If

            'Configure
            Dim TimeVal As Date = Date.Now.Date
            ' When all three parts are zero the additions are skipped, leaving today's date at
            ' midnight.
            If (PulseHour > 0 Or PulseMins > 0 Or PulseSecs > 0) Then
                TimeVal = DateAdd(DateInterval.Hour, PulseHour, TimeVal)
                TimeVal = DateAdd(DateInterval.Minute, PulseMins, TimeVal)
                TimeVal = DateAdd(DateInterval.Second, PulseSecs, TimeVal)
            End If
            ' The picker is updated whether or not validation passed, so it never keeps a stale
            ' time.
            dtpPulseStart.Value = TimeVal

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Chooses the large or small icon set according to the scaler, so button images match the
    ''' scaled layout. Each control gets the same kind of icon in either mode.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages = True Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                cmdAddRelay.Image = My.Resources.PencilLarge
                cmdFullRange.Image = My.Resources.UndoLarge
                cmdSuperTransfer.Image = My.Resources.WarningLarge
                pbFuncWarn.Image = My.Resources.WarningLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                cmdAddRelay.Image = My.Resources.PencilSmall
                cmdFullRange.Image = My.Resources.UndoSmall
                cmdSuperTransfer.Image = My.Resources.WarningSmall
                pbFuncWarn.Image = My.Resources.WarningSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Each label is shown or hidden together with its combo, so a caption never appears without
    ''' its control.
    ''' </summary>
    Private Sub SetupDoorUnlock(ShowDoorTime As Boolean, ShowRelayTone As Boolean)
        Try
            lblDoorTime.Visible = ShowDoorTime
            cboDoorTime.Visible = ShowDoorTime

            lblRelayTone.Visible = ShowRelayTone
            cboRelayTone.Visible = ShowRelayTone
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region
#Region "Hybrid Functions"
    ''' <summary>
    ''' FuncID stays -1 when nothing is selected. DeviceInfo then decides from the relay style and
    ''' that ID whether the clock and schedule panels apply.
    ''' </summary>
    Private Sub SetupHybridFunction()
        Dim FuncID As Integer = -1

        Try
            If cboHybridFunction.SelectedItem IsNot Nothing Then
                ' The selected item is expected to be a clsItemForList. Any other type makes the
                ' cast throw, which is caught below and leaves the panels as they were.
                FuncID = CType(cboHybridFunction.SelectedItem, clsItemForList).ItemVal
            End If

            'Schedule and Clock info
            If DeviceInfo.IsClockCtrlRelay(m_RelayStyle, FuncID) = True Then
                PanelHybridClock.Visible = True
            Else
                PanelHybridClock.Visible = False
            End If
            If DeviceInfo.IsScheduleRelay(m_RelayStyle, FuncID) = True Then
                PanelHybridSched.Visible = True
            Else
                PanelHybridSched.Visible = False
            End If
            ' The pulse panel depends on the clock-type selection, so it is re-evaluated every
            ' time the hybrid function changes.
            SetupPulseControls()

            'Warning message
            If (m_RelayStyle = DeviceEnums.RelayStyles.HybridCPU And FuncID = DeviceEnums.RelayFuncsHybridCPU.WireFault) Then
                ' The note applies only to the Wire Fault function on a hybrid relay. The text
                ' is cleared otherwise.
                lblHybridMsg.Text = "Note: This function requires the use of Supervised Station Cards with speaker or input supervision enabled on the desired channels."
                ' The label text and its visibility are set together, so a hidden note never keeps
                ' old text.
                lblHybridMsg.Visible = True
            Else
                lblHybridMsg.Text = ""
                lblHybridMsg.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region
#Region "Standard Functions"
    ''' <summary>
    ''' RelayFunc stays -1 with no selection and falls into Case Else. The Finally block always
    ''' applies the door-unlock and warning settings. Their flags start False, so an exception hides
    ''' the door-time, relay-tone and warning controls.
    ''' </summary>
    Private Sub SetupStandardFunction()
        Dim RelayFunc As Integer = -1
        Dim ShowDevSuper As Boolean = False
        Dim ShowDoorTime As Boolean = False
        Dim ShowRelayTone As Boolean = False

        Try
            If cboStndFunction.SelectedIndex >= 0 Then
                RelayFunc = CType(cboStndFunction.SelectedItem, clsItemForList).ItemVal
            End If

            Select Case RelayFunc
                Case DeviceEnums.RelayFuncsStnd.OnCall
                    PanelStndMain.Visible = True
                    PanelStndSuper.Visible = False
                    PanelStndDTMF.Visible = False
                    ' Priority options appear only for the OnCall function, and only when the form
                    ' allows priority.
                    PanelStndPriority.Visible = m_AllowPriority
                    'Nothing else to set up

                Case DeviceEnums.RelayFuncsStnd.OnDTMF
                    PanelStndMain.Visible = True
                    PanelStndSuper.Visible = False
                    PanelStndDTMF.Visible = True
                    PanelStndPriority.Visible = False

                    ' Door time and relay tone are offered only for OnDTMF, and each only when the
                    ' device allows it.
                    ShowDoorTime = m_AllowDoorTime
                    ShowRelayTone = m_AllowRelayTone
                    'Nothing else to set up

                Case DeviceEnums.RelayFuncsStnd.Supervise
                    PanelStndMain.Visible = False
                    PanelStndDTMF.Visible = False
                    PanelStndPriority.Visible = False

                    ' A Supervise relay hides the normal panels. The supervision panel is shown
                    ' only when UseLocalSupervision returns True, and the same flag is passed on
                    ' to the warning in Finally.
                    ShowDevSuper = UseLocalSupervision()
                    PanelStndSuper.Visible = ShowDevSuper

                Case Else
                    PanelStndMain.Visible = True
                    PanelStndSuper.Visible = False
                    PanelStndDTMF.Visible = False
                    PanelStndPriority.Visible = False
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            SetupDoorUnlock(ShowDoorTime, ShowRelayTone)
            SetupSuperWarning(RelayFunc, ShowDevSuper)
        End Try
    End Sub


    ''' <summary>
    ''' A warning appears only when main device supervision exists and the function is Supervise.
    ''' Because the tooltip and visibility are always set in Finally, every other case leaves an
    ''' empty tooltip and a hidden icon.
    ''' </summary>
    Private Sub SetupSuperWarning(RelayFunc As Integer, UsingLocal As Boolean)
        Dim ShowWarning As Boolean
        Dim Msg As String = String.Empty

        Try
            If (m_HasDevSuperMain = True AndAlso RelayFunc = DeviceEnums.RelayFuncsStnd.Supervise) Then
                If UsingLocal = True Then
                    'Using Local Supervision - Warning about deleted devices
                    ShowWarning = True
                    Msg = "Devices that are selected here might no longer be supervised." & vbNewLine &
                          "Please make the necessary changes on the Supervision tab."

                ElseIf m_DevSuperActive = False Then
                    'Not Using Local Supervision - Warning that Supervision must be enabled
                    ShowWarning = True
                    ' When local supervision is not used and device supervision is active, neither
                    ' branch runs and no warning is shown.
                    Msg = "Device Supervision must be enabled and configured on the" & vbNewLine &
                          "Supervision tab before this relay will function properly."
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'Set up the warning
            ToolTip1.SetToolTip(pbFuncWarn, Msg)
            pbFuncWarn.Visible = ShowWarning
        End Try
    End Sub

#End Region
#Region "Setup Controls"
    ''' <summary>
    ''' NewState defaults to False, so the pulse panel shows only when the clock type is ClockOADP.
    ''' A missing selection or an error hides it.
    ''' </summary>
    Private Sub SetupPulseControls()
        Dim NewState As Boolean

        Try
            If cboClockType.SelectedItem IsNot Nothing Then
                If (CType(cboClockType.SelectedItem, clsItemForList).ItemVal) = DeviceEnums.RelayClockTypes.ClockOADP Then
                    NewState = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            PanelPulse.Visible = NewState
        End Try
    End Sub


    ''' <summary>
    ''' Runs only for Standard relays with VPH, and only while the list is empty. Returns False only
    ''' if filling fails, and True when the fill is skipped.
    ''' </summary>
    Private Function SetupBaseActiveTime() As Boolean
        Dim Result As Boolean = True
        If (m_RelayStyle = DeviceEnums.RelayStyles.Standard) And (m_HasVPH = True) Then
            If cboBaseActiveTime.Items.Count = 0 Then
                Dim strItem As String
                Try
                    ' Repainting is suspended while 100 items are added. EndUpdate sits in Finally
                    ' so the two calls stay paired even on failure.
                    cboBaseActiveTime.BeginUpdate()
                    cboBaseActiveTime.Items.Clear()

                    cboBaseActiveTime.Items.Add("0 - Indefinite")
                    For i As Integer = 1 To 99
                        strItem = String.Format("{0} seconds", i)
                        cboBaseActiveTime.Items.Add(strItem)
                    Next

                    ' Each item's index equals its number of seconds, so index 5 is "5 seconds"
                    ' and index 0 means no time limit.
                    cboBaseActiveTime.SelectedIndex = 0
                Catch ex As Exception
                    Result = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    cboBaseActiveTime.EndUpdate()
                End Try
            End If
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Same as the base list but gated by m_HasSIPActiveTime instead of m_HasVPH.
    ''' </summary>
    Private Function SetupSIPActiveTime() As Boolean
        Dim Result As Boolean = True
        If (m_RelayStyle = DeviceEnums.RelayStyles.Standard) And (m_HasSIPActiveTime = True) Then
            If cboSIPActiveTime.Items.Count = 0 Then
                Dim strItem As String
                Try
                    cboSIPActiveTime.BeginUpdate()
                    cboSIPActiveTime.Items.Clear()

                    cboSIPActiveTime.Items.Add("0 - Indefinite")
                    For i As Integer = 1 To 99
                        strItem = String.Format("{0} seconds", i)
                        cboSIPActiveTime.Items.Add(strItem)
                    Next

                    cboSIPActiveTime.SelectedIndex = 0
                Catch ex As Exception
                    Result = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    cboSIPActiveTime.EndUpdate()
                End Try
            End If
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Uses the same VPH gate and the same 0-99 layout as SetupBaseActiveTime.
    ''' </summary>
    Private Function SetupVPHActiveTime() As Boolean
        Dim Result As Boolean = True
        If (m_RelayStyle = DeviceEnums.RelayStyles.Standard) And (m_HasVPH = True) Then
            If cboVPHActiveTime.Items.Count = 0 Then
                Dim strItem As String
                Try
                    cboVPHActiveTime.BeginUpdate()
                    cboVPHActiveTime.Items.Clear()

                    cboVPHActiveTime.Items.Add("0 - Indefinite")
                    For i As Integer = 1 To 99
                        strItem = String.Format("{0} seconds", i)
                        cboVPHActiveTime.Items.Add(strItem)
                    Next

                    cboVPHActiveTime.SelectedIndex = 0
                Catch ex As Exception
                    Result = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    cboVPHActiveTime.EndUpdate()
                End Try
            End If
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Each AddItem call supplies a value, a display text and a tooltip text, with values 0 to 3 in
    ''' list order. The combo is linked to ToolTip1 before any items are added, and the default is
    ''' 0, "Input or Phone".
    ''' </summary>
    Private Function SetupCtlMode() As Boolean
        Dim Result As Boolean = True
        If (m_RelayStyle = DeviceEnums.RelayStyles.Standard) And (m_HasVPH = True) Then
            If cboCtlMode.Items.Count = 0 Then
                Dim TipInfo As String
                Try
                    cboCtlMode.BeginUpdate()
                    cboCtlMode.ToolTipControl = ToolTip1
                    cboCtlMode.Items.Clear()

                    TipInfo = "Inputs and/or SIP/VIP Phones can control" &
                              " the Relay Activation/Deactivation."
                    cboCtlMode.AddItem(0, "Input or Phone", TipInfo)

                    TipInfo = "Only an actual Input can control" &
                              " the Relay Activation/Deactivation."
                    cboCtlMode.AddItem(1, "Input Only", TipInfo)

                    TipInfo = "Only SIP/VIP Phones can control" &
                              " the Relay Activation/Deactivation."
                    cboCtlMode.AddItem(2, "Phone Only", TipInfo)

                    TipInfo = "When the Relay is Activated, the" &
                              " Activator type (Input or SIP/VIP Phone)" &
                              " must Deactivate it, before the other" &
                              " Activator type can Activate it."
                    cboCtlMode.AddItem(3, "Activator Only", TipInfo)

                    cboCtlMode.SelectedIndex = 0
                Catch ex As Exception
                    Result = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    cboCtlMode.EndUpdate()
                End Try
            End If
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Adds four deactivation modes with values 0 to 3 and their tooltips, and defaults to 0,
    ''' "Input Only". It shares the same Standard-with-VPH gate and fill-once rule as the other
    ''' lists.
    ''' </summary>
    Private Function SetupDeactivationMode() As Boolean
        Dim Result As Boolean = True
        If (m_RelayStyle = DeviceEnums.RelayStyles.Standard) And (m_HasVPH = True) Then
            If cboDeactivateMode.Items.Count = 0 Then
                Dim TipInfo As String
                Try
                    cboDeactivateMode.BeginUpdate()
                    cboDeactivateMode.ToolTipControl = ToolTip1
                    cboDeactivateMode.Items.Clear()

                    TipInfo = "Relay remains Activated until it" &
                              " receives a Deactivation message" &
                              " from the Input."
                    cboDeactivateMode.AddItem(0, "Input Only", TipInfo)

                    TipInfo = "Relay remains Activated until" &
                              " its Activation Duration expires."
                    cboDeactivateMode.AddItem(1, "Timeout Only", TipInfo)

                    TipInfo = "Relay remains Activated until it" &
                              " receives a Deactivation message" &
                              " from the Input, or its Activation" &
                              " Duration expires, whichever occurs first."
                    cboDeactivateMode.AddItem(2, "Input or Timeout - ( Whichever Occurs First )", TipInfo)

                    TipInfo = "Relay remains Activated until it" &
                              " receives a Deactivation message" &
                              " from the Input, or its Activation" &
                              " Duration expires, whichever occurs last."
                    cboDeactivateMode.AddItem(3, "Input or Timeout - ( Whichever Occurs Last )", TipInfo)

                    cboDeactivateMode.SelectedIndex = 0
                Catch ex As Exception
                    Result = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    cboDeactivateMode.EndUpdate()
                End Try
            End If
        End If

        Return Result
    End Function

#End Region
    ''' <summary>
    ''' Returns False only when main device supervision exists and no device is checked in lvSuper.
    ''' Without main supervision it always returns True.
    ''' </summary>
    Private Function UseLocalSupervision() As Boolean
        If m_HasDevSuperMain = True And lvSuper.CheckedItems.Count = 0 Then
            'Don't have supervision and don't need it
            Return False
        Else
            'Have supervision or want to use it.
            Return True
        End If
    End Function
#End Region

End Class
