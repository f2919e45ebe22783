Option Explicit On
Option Infer Off
Option Strict On

Imports System.Threading
Imports VoipShell
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports System.Text
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.IO
Imports VoipShell.ShellSupport

Friend Class frmTroubleshoot

    '==================================
    '*  This form is used to display a wizard to assist the user in
    '*  troubleshooting communication issues with the device.
    '==================================

#Region " Form Constants and Variables --------------------- "

    'Unique delegate signatures for the form
    Private Delegate Sub UpdateStatusMsgDelegate(ByVal msgStr As String, ByVal msgColor As Color)
    ''' <summary>
    ''' The delegates let the update routines and SetTestComplete re-run themselves on the UI
    ''' thread. The last one drives the secure test through BeginInvoke.
    ''' </summary>
    Private Delegate Sub UpdateMainMsgDelegate(ByVal msgStr As String)
    Private Delegate Sub SetTestCompleteDelegate()
    Private Delegate Function PerformTestSecureDelegate(ByVal IPAddr As String) As SecureResult

    'Constants
    Private Const PING_TIMEOUT As Integer = 5000
    Private Const DEF_NEXT_TEXT As String = "Next"

    'List of different steps available in the troubleshooter
    Private Enum WizSteps
        Initial = 0
        CheckIP = 1
        CheckSecure = 2
        ClearDNS = 3
        ViewLogs = 4
        UseDefaults = 5
        FinishFailed = 6
        FinishSuccess = 7
        AdjustTimeout = 8
        Recovery = 9
    End Enum

    'List of different link types to avoid fixed values
    Private Enum LinkTypes
        None = 0
        TestIP = 1
        AssignIP = 2
        TestSecure = 3
        SwitchSecure = 4
        ClearDNS = 5
        ViewLogs = 6
        ChangeDefaults = 7
        AdjustTimeout = 8
        Recovery = 9
    End Enum

    'Global form properties
    Private m_MacNum As String = ""
    Private m_IPAddr As String = ""
    Private m_BaseMsg As String = ""
    Private m_UseSecure As Boolean = False

    ''' <summary>
    ''' This is kept across steps, unlike the fields PrepareForStep resets, so UseDefaults and
    ''' FinishSuccess know a defaults scan was set up.
    ''' </summary>
    Private m_TriedDefaults As Boolean = False
    ''' <summary>
    ''' While True, navigation, link clicks, Cancel and closing are all ignored.
    ''' </summary>
    Private m_Active As Boolean = False
    ''' <summary>
    ''' This guards m_Ping and m_Token, which the UI thread and the test threads both touch.
    ''' </summary>
    Private m_TestLock As Object = Nothing
    Private m_ListSteps As List(Of WizSteps)
    ''' <summary>
    ''' This is the Back history; the last entry is always the step on screen.
    ''' </summary>
    Private m_DoneSteps As List(Of WizSteps)
    Private m_ProtocolType As ShellSupport.ShellProtocols = Nothing

    Private m_Scaler As New GuiScaler
    Private m_Ping As Ping = Nothing
    Private m_Step As WizSteps = WizSteps.Initial
    Private m_Token As CancellationTokenSource = Nothing

#End Region

#Region " Form Base Code ----------------------------------- "

    'This code is executed each time the form window is resized
    'or moved to a different monitor that has a different scale.
    '--------------------------------
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' The Stop icon is chosen again after each scale change because the size threshold may
            ' have been crossed.
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This code is ececuted only once when the form is loaded.
    '--------------------------------
    Private Sub frmTrouble_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Set the form icon
            Me.Icon = My.Resources.BoxGray
            ' The lock must exist before any test can start; the Stop button and the test
            ' callbacks both lock on it.
            m_TestLock = New Object()

            'Initialize the list of steps
            BuildListSteps()
            m_DoneSteps = New List(Of WizSteps)
            ' Initial is seeded here, and cmdBack_Click never removes the first entry, so Back
            ' always has a step to return to.
            m_DoneSteps.Add(WizSteps.Initial)

            'Setup the first step
            SetupStep(WizSteps.Initial)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This code is performed when the form is closing.
    '--------------------------------
    Private Sub frmTroubleshoot_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' While a test is running, its callbacks still write to rtb1 and the status strip and
            ' must clear m_Active, so closing is refused until they finish.
            If (m_Active = True) Then
                e.Cancel = True
            Else
                ' This detaches LinkClicked from the remaining labels before the form goes away.
                ClearAllLinks()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    'Sets the icons for the status buttons depending on the display size
    '--------------------------------
    Private Sub SetupButtonImages()
        Try
            If (m_Scaler.UseLargeImages = True) Then
                StatusStrip1.ImageScalingSize = New Size(32, 32)
                cmdStop.Image = My.Resources.CancelLarge
            Else
                StatusStrip1.ImageScalingSize = New Size(16, 16)
                cmdStop.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Form Navigation ---------------------------------- "

    'This event is raised when the 'Cancel' button is clicked.
    '--------------------------------
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            If (m_Active = False) Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This event is raised when the 'Back' button is clicked.
    '--------------------------------
    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        Try
            Dim Count As Integer
            Dim NewStep As WizSteps

            'Only perform this process if the current step is not busy
            If (m_Active = False) Then
                'Determine the previously completed step and remove from list
                Count = m_DoneSteps.Count
                If (Count > 1) Then
                    m_DoneSteps.RemoveAt(Count - 1)
                    ' The last entry is the step on screen, so it is dropped first and the entry
                    ' before it is shown. For example, with [Initial, CheckIP, CheckSecure], Count
                    ' is 3: index 2 is removed and index 1 (CheckIP) is set up. The Count > 1
                    ' check keeps the seeded Initial entry, so the list is never emptied.
                    NewStep = m_DoneSteps(Count - 2)
                    SetupStep(NewStep)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This event is raised when the 'Next' button is clicked.
    '--------------------------------
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        Try
            'Only perform this process if the current step is not busy
            If (m_Active = False) Then
                'Get the current step
                Dim CurStep As WizSteps = m_Step

                Select Case CurStep
                    Case WizSteps.FinishSuccess, WizSteps.FinishFailed
                        'The wizard is complete, so close the form
                        Me.Close()
                    Case Else
                        '===================================================================
                        '           Get Needed Device Data
                        '===================================================================
                        'Setup the availability flags
                        Dim TempBox As dbBox = Nothing
                        Dim DevType As Integer
                        Dim SSValue As Integer
                        Dim WasRecovered As Boolean
                        Dim PlatformTag As String
                        Dim AllowSecureBool As Boolean = False
                        Dim AllowTimeoutBool As Boolean = False
                        Dim AllowClearDNSBool As Boolean = False
                        Dim AllowDefaultsBool As Boolean = False
                        Dim AllowRecoveryBool As Boolean = False

                        'Get the device data
                        If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) Then
                            DevType = TempBox.DevType
                            SSValue = TempBox.ScanState
                            WasRecovered = TempBox.WasRecovered
                            PlatformTag = TempBox.PlatformTag

                            'The device can clear its DNS settings
                            If (DEVINFO(DevType).AllowClearDNS = True) Then AllowClearDNSBool = True

                            'Secure communications can only be switched if the device type
                            'does not always use a secure connection.
                            If (DEVINFO(DevType).AlwaysSecureComm(PlatformTag) = False) Then
                                AllowSecureBool = True
                            End If

                            'The timeouts can be adjusted if the device does not use a TCP FTP port
                            If (DEVINFO(DevType).CommSettings.UseTcpFTP = False) Then
                                AllowTimeoutBool = True
                            End If

                            'Recovery is allowed if the device supports it and its state allows it
                            If (DEVINFO(DevType).AllowRecovery = True) AndAlso
                               (DeviceInfo.StateAllowsRecovery(SSValue, WasRecovered) = True) Then
                                AllowRecoveryBool = True
                            End If
                        End If

                        'Cached defaults can be reset if they are currently selected,
                        'or if the flag is true.
                        If (m_TriedDefaults = True) Then
                            AllowDefaultsBool = True
                        ElseIf (TempBox Is Nothing = False) Then
                            If (TempBox.UseDefaults = False) Then
                                'If the configuration files are missing or corrupt,
                                'then allow it to use defaults to see if it works.
                                SSValue = TempBox.ScanState
                                Select Case SSValue
                                    Case ScanStates.StateVersOK,
                                         ScanStates.StateGotFiles
                                        AllowDefaultsBool = True
                                    Case Else
                                End Select
                            End If
                        End If

                        '===================================================================
                        '           Get Next Applicable Step
                        '===================================================================
                        'Setup the comparison steps
                        Dim MaxSteps As Integer = m_ListSteps.Count - 1
                        ' MaxSteps is the index of the last entry, 8 for the nine steps in
                        ' BuildListSteps.
                        Dim CurIndex As Integer = m_ListSteps.IndexOf(CurStep)

                        'Check the next steps based on the current step 
                        Dim NewStep As WizSteps = CurStep
                        ' FinishSuccess is not in m_ListSteps, so IndexOf returns -1 for it.
                        ' CurIndex equal to MaxSteps means the current step is already
                        ' FinishFailed, the last entry.
                        If (CurIndex < 0) Or (CurIndex >= MaxSteps) Then
                            'If the step was not found or is at the maximum,
                            'then set it back to the fail step.
                            NewStep = WizSteps.FinishFailed
                        Else
                            ' NewStep starts equal to CurStep, and each step appears only once in
                            ' the list. A step whose flag is False leaves NewStep unchanged, so
                            ' the loop moves on; the first allowed step ends it. CheckIP, ViewLogs
                            ' and FinishFailed always qualify, so FinishFailed is reached when
                            ' nothing earlier applies.
                            For NdxStep As Integer = (CurIndex + 1) To MaxSteps
                                Dim CheckStep As WizSteps = m_ListSteps(NdxStep)
                                Select Case CheckStep
                                    Case WizSteps.CheckSecure
                                        If (AllowSecureBool = True) Then NewStep = CheckStep
                                    Case WizSteps.ClearDNS
                                        If (AllowClearDNSBool = True) Then NewStep = CheckStep
                                    Case WizSteps.AdjustTimeout
                                        If (AllowTimeoutBool = True) Then NewStep = CheckStep
                                    Case WizSteps.UseDefaults
                                        If (AllowDefaultsBool = True) Then NewStep = CheckStep
                                    Case WizSteps.Recovery
                                        If (AllowRecoveryBool = True) Then NewStep = CheckStep
                                    Case Else
                                        NewStep = CheckStep
                                End Select

                                'Exit the loop when a different step is found
                                If (CurStep <> NewStep) Then Exit For
                            Next
                        End If

                        '===================================================================
                        '           Setup the Next Applicable Step
                        '===================================================================
                        If (CurStep <> NewStep) Then
                            'Setup the new step
                            SetupStep(NewStep)
                            ' PrepareForStep sets m_Step first in every setup routine, so this
                            ' holds only if that routine got that far. That keeps the Back history
                            ' in step with what is actually shown.
                            If (m_Step = NewStep) Then
                                'If successfully setup, add the newstep to the list
                                'of completed items for use by the 'back' button.
                                m_DoneSteps.Add(NewStep)
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This event is raised if the user attempts to rescan to device
    '--------------------------------
    Private Sub cmdScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScan.Click
        Dim StatusMsg As String
        Dim TempBox As dbBox = Nothing

        Try
            'Only scan the device if doing nothing else
            If (m_Active = False) AndAlso
               (m_MacNum.Length > 0) Then

                'Clear the status message before proceeding
                UpdateStatusMsg("", WORK_COLOR)

                'Setup the device to be scanned
                Dim dictMacs As New HashSet(Of String)
                dictMacs.Add(m_MacNum)

                'Scan the device
                Dim ScanForm As New frmScan
                ' During the CheckSecure step the scan must keep the selected mode, so auto-secure
                ' is told not to change it.
                If (m_Step = WizSteps.CheckSecure) Then
                    'This step is used to figure out of defaults should be used
                    '   so don't let auto-secure push back on the settings
                    ScanForm.SkipAutoSecure = True
                End If
                ScanForm.SetScanSelected(dictMacs)
                ScanForm.SkipShowConflicts = True
                ScanForm.ShowDialog()
                ScanForm.Dispose()
                ScanForm = Nothing

                'Determine state of device after scan
                If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = False) Then
                    ' A missing record leaves m_Step unchanged but disables Back and Next until
                    ' another scan.
                    SetupForScanUnknown()
                Else
                    Select Case TempBox.ScanState
                        Case ScanStates.StateLoaded
                            'The device has been loaded, so the wizard is complete
                            SetupStep(WizSteps.FinishSuccess)
                            StatusMsg = "Scan was successful.  The device has been loaded."
                            UpdateStatusMsg(StatusMsg, GOOD_COLOR)

                        Case ScanStates.StateUnknown
                            'Still cannot detect, send back to previous step
                            SetupStep(m_Step)
                            StatusMsg = "The device could not be detected during the scan."
                            UpdateStatusMsg(StatusMsg, FAIL_COLOR)

                        Case Else
                            'Device is now detected, but it failed to load, so not success
                            SetupStep(m_Step)
                            StatusMsg = "The scan is complete, but the device was not loaded."
                            UpdateStatusMsg(StatusMsg, FAIL_COLOR)
                    End Select
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Handle Link Control   --------------------------- "

    'This event is raised when the 'Stop' button is clicked.
    '--------------------------------
    Private Sub cmdStop_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.ButtonClick
        Try
            If (m_Step = WizSteps.CheckIP) Then
                'Stop the ping test
                Task.Factory.StartNew(Sub()
                                          StopPingTest()
                                      End Sub)
            Else
                'Send a cancel request to the token
                SyncLock m_TestLock
                    If (m_Token Is Nothing = False) Then
                        m_Token.Cancel()
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub handles the different link types
    '--------------------------------
    Private Sub LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Try
            'Only perform this process if the current step is not busy
            If (m_Active = False) Then
                'Get the link type for the click and start
                Dim LinkType As LinkTypes = CType(e.Link.LinkData, LinkTypes)
                Select Case LinkType
                    Case LinkTypes.TestIP : LaunchPingIP()
                    Case LinkTypes.AssignIP : LaunchAssignIP()
                    Case LinkTypes.TestSecure : LaunchTestSecure()
                    Case LinkTypes.SwitchSecure : LaunchSwitchSecure()
                    Case LinkTypes.ClearDNS : LaunchClearDNS()
                    Case LinkTypes.ViewLogs : LaunchViewLogs()
                    Case LinkTypes.AdjustTimeout : LaunchAdjustTimeout()
                    Case LinkTypes.ChangeDefaults : LaunchSwitchDefaults()
                    Case LinkTypes.Recovery : LaunchRecovery()
                End Select
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This function adds a new link to the control
    ' If successful, the function returns True
    '--------------------------------
    Private Function AddLinkControl(ByVal LinkType As LinkTypes,
                                    ByVal LinkText As String) As Boolean
        ' False is returned for Nothing or text that is blank after trimming; no label is added
        ' then.
        AddLinkControl = False

        Try
            If (LinkText Is Nothing = False) Then
                LinkText = Trim(LinkText)
                If (LinkText.Length > 0) Then
                    Dim PriorLink As LinkLabel
                    Dim CurLeft As Integer
                    Dim NewLink As LinkLabel

                    'Setup the left position for the new link
                    Dim CountLinks As Integer = CInt(PanelLinks.Controls.Count)
                    ' Links are laid out left to right. The first one lines up with rtb1, and each
                    ' later one starts 20 pixels after the previous label's right edge. This
                    ' assumes every child of PanelLinks is a LinkLabel.
                    If (CountLinks = 0) Then
                        CurLeft = rtb1.Left
                    Else
                        'Place the new label 20 pixels from
                        'the end of the previous label.
                        PriorLink = CType(PanelLinks.Controls.Item(CountLinks - 1), LinkLabel)
                        CurLeft = PriorLink.Left + PriorLink.Width + 20
                    End If

                    'Create the new link label
                    NewLink = New LinkLabel
                    NewLink.AutoSize = True
                    NewLink.Text = LinkText
                    NewLink.Top = 8
                    NewLink.Left = CurLeft
                    ' The default link spanning the whole text carries the link type, which
                    ' LinkClicked casts back to choose the action.
                    NewLink.Links.Item(0).LinkData = LinkType
                    AddHandler NewLink.LinkClicked, AddressOf LinkClicked
                    PanelLinks.Controls.Add(NewLink)
                    AddLinkControl = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'The panel is set to visible if there are links.
            If (PanelLinks.Controls.Count > 0) Then
                PanelLinks.Visible = True
            Else
                PanelLinks.Visible = False
            End If
        End Try
    End Function

#End Region

#Region " Setup Linked Events ----------------------------- "

    'This routine removes the click events from all of the link labels
    '--------------------------------
    Private Sub ClearAllLinks()
        Try
            'The link event are setup on the link labels, so need to unsubscribe to them.
            'In this case, the labels are cleared and destroyed when the buttons are cleared.
            Dim ctlItem As Control
            Dim ctlItems(PanelLinks.Controls.Count - 1) As Control
            PanelLinks.Controls.CopyTo(ctlItems, 0)
            For Each ctlItem In ctlItems
                ' Each removal has its own Try so one failing label does not stop the others from
                ' being detached.
                Try
                    If (TypeOf ctlItem Is LinkLabel) Then
                        RemoveHandler DirectCast(ctlItem, LinkLabel).LinkClicked, AddressOf LinkClicked
                    End If
                Catch ex As Exception
                    'No action
                End Try
            Next

            'Clear the links and hide the container
            PanelLinks.Controls.Clear()
            For Each ctlItem In ctlItems
                ctlItem.Dispose()
            Next
            PanelLinks.Visible = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Adjust Timeouts --------------------------------- "

    'This routine creates a new frmTimeout form and displays
    ' it to allow the user to adjust the timeout
    '--------------------------------
    Private Sub LaunchAdjustTimeout()
        Try
            'Stop operation if the data is not available
            If (m_ProtocolType = Nothing) Then
                MsgBox("Timeout adjustments cannot be made at this time.",
                       MsgBoxStyle.Exclamation,
                       "Data Error")
                Exit Sub
            End If

            'Launch the time out dialog
            Dim TimeForm As New frmTimeout()
            TimeForm.ProtocolType = m_ProtocolType
            TimeForm.ShowDialog()
            ' The result is read before Dispose. A change re-runs the step so the new current
            ' value is shown.
            Dim HasChanges As Boolean = TimeForm.TimeoutChanged
            TimeForm.Dispose()

            'If the timeout was changed, restart the step
            If (HasChanges = True) Then SetupStep(m_Step)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


#End Region

#Region " Assign IP Address ------------------------------- "

    'This routine creates a new frmAssignIP form and 
    ' displays it to allow the user to assign a new address
    '--------------------------------
    Private Sub LaunchAssignIP()
        Dim ChangedMacs As HashSet(Of String) = Nothing
        Dim StatusMsg As String

        Try
            Me.Cursor = Cursors.WaitCursor

            'Create and launch the assign address form
            Dim AssignForm As New frmAssignIP()
            AssignForm.SetAssignByMac(m_MacNum)
            AssignForm.ShowDialog()
            ' ChangedMacs is read before Dispose. A rescan is demanded only if this device's MAC
            ' is in the set; Nothing means no change was made.
            ChangedMacs = AssignForm.ChangedMacs
            AssignForm.Dispose()

            'Notify user to rescan if needed
            If (ChangedMacs Is Nothing = False) Then
                If (ChangedMacs.Contains(m_MacNum) = True) Then
                    StatusMsg = "The IP address and network settings have been changed for this device.  A scan must be completed to see if the changes have resolved the issue."
                    SetupForScanContinue(StatusMsg)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Clear DNS Settings ------------------------------ "

    'This routine creates a new frmClearDNS form and displays
    ' it to allow the user to DNS addresses to be cleared.
    '--------------------------------
    Private Sub LaunchClearDNS()
        Dim ChangedMacs As HashSet(Of String) = Nothing
        Dim StatusMsg As String
        Try
            Me.Cursor = Cursors.WaitCursor

            'Start the DNS form
            Dim DNSForm As New frmClearDNS()

            'Launch the form to clear the DNS 
            DNSForm.SingleMac = m_MacNum
            DNSForm.ShowDialog()
            ' ChangedMacs is read before Dispose and handled the same way as in LaunchAssignIP.
            ChangedMacs = DNSForm.ChangedMacs
            DNSForm.Dispose()

            'Notify user to rescan if needed
            If (ChangedMacs Is Nothing = False) Then
                If (ChangedMacs.Contains(m_MacNum) = True) Then
                    StatusMsg = "The DNS settings have been cleared from this device.  A scan must be completed to see if the changes have resolved the issue."
                    SetupForScanContinue(StatusMsg)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Recovery ---------------------------------------- "

    'This routine creates a new frmRecovery form and displays
    ' it to allow the user to perform recovery on the device.
    '--------------------------------
    Private Sub LaunchRecovery()
        Dim ChangesMade As Boolean
        Dim StatusMsg As String

        Try
            Me.Cursor = Cursors.WaitCursor

            'Start the recovery form and see if any changes have been made
            Dim RecoveryForm As New frmRecovery()
            RecoveryForm.SingleMac = m_MacNum
            RecoveryForm.ShowDialog()
            ChangesMade = RecoveryForm.ChangesMade
            RecoveryForm.Dispose()

            'If changes were made, see if the device is detected
            If (ChangesMade = True) Then
                Dim DeviceRecovered As Boolean = False
                Dim TempBox As dbBox = Nothing
                If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) Then
                    ' Recovery counts as successful only if the record is marked recovered and its
                    ' scan state shows a loaded device. Anything else re-runs the current step
                    ' with the refreshed record.
                    If (TempBox.WasRecovered = True) Then
                        If (TempBox.ScanState = ScanStates.StateLoaded) Then
                            DeviceRecovered = True
                        End If
                    End If
                End If

                'If detected, report success
                If (DeviceRecovered = True) Then
                    SetupStep(WizSteps.FinishSuccess)
                    StatusMsg = "Recovery was successful.  The device has been loaded."
                    UpdateStatusMsg(StatusMsg, GOOD_COLOR)
                Else
                    '   Set the state back to the previous 
                    '   step attempt to see if the issue
                    '   can be resolved.            
                    SetupStep(m_Step)
                End If
                
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " Switch Defaults --------------------------------- "

    'This event toggles whether device scanning uses default configuration
    'settings or not
    '--------------------------------
    Private Sub LaunchSwitchDefaults()
        Dim ErrMsg As String

        Try
            'Set the busy flags
            m_Active = True
            Me.Cursor = Cursors.WaitCursor
            rtb1.Cursor = Cursors.WaitCursor
            UpdateStatusMsg("", WORK_COLOR)

            'Default value are set when scanning the device, so
            ' simply switch the state and tell the user next steps
            Dim UseDefaults As Boolean = Not (m_TriedDefaults)
            If (dbAccess.Boxes_SetUseDefaults(m_MacNum, UseDefaults) = True) Then
                m_TriedDefaults = UseDefaults

                'The user has triggered the state change, so tell
                'him to rescan to evaluate if is negates the problems.
                If (UseDefaults = True) Then
                    ErrMsg = "The tool has been switched to load default settings when scanning this device.  A scan must be completed to see if the changes have resolved the issue."
                Else
                    ErrMsg = "The normal scanning operation has been restored, and future scans will obtain data directly from the device.  A scan must be completed to continue."
                End If

                ' Back and Next are disabled here, so the effect of the change can only be judged
                ' by a scan.
                SetupForScanContinue(ErrMsg)

                'Update the device list form so it has the same data
                frmMaine.DefInstance.RefreshDeviceDataSource()

            Else
                If (UseDefaults = True) Then
                    ErrMsg = "Failed to switch scanning to use default settings"
                Else
                    ErrMsg = "Failed to restore the normal scanning operation"
                End If

                UpdateStatusMsg(ErrMsg, FAIL_COLOR)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            rtb1.Cursor = Cursors.Default
            Me.Cursor = Cursors.Default
            m_Active = False
        End Try
    End Sub

#End Region

#Region " Log Files --------------------------------------- "

    'This function opens a directory window that shows the log files
    '--------------------------------
    Private Sub LaunchViewLogs()
        Try
            'Get the device directory
            Dim DirName As String = DataFiles.GetDeviceDataDir(VoipShared.PATH_DATA, m_MacNum)

            'Check if the directory exists
            Dim ExistsBool As Boolean = False
            ' Len of Nothing is 0, so a missing directory name takes the no-files branch without
            ' an exception.
            If (Len(DirName) > 0) AndAlso
               (Directory.Exists(DirName) = True) Then
                ExistsBool = True
            End If

            'If the directory exists, then open it with the file explorer
            If (ExistsBool = False) Then
                Dim StatusMsg As String = "There are no cached files present for this device.  Scanning the device will typically create the files." & vbCrLf & vbCrLf &
                                          "If you do not want to view the files, click 'Next' to continue."
                UpdateMainMsg(StatusMsg)
            Else
                Dim proc As Process = New Process()
                proc.StartInfo.FileName = "explorer.exe"
                proc.StartInfo.Arguments = DirName
                proc.Start()
            End If

        Catch ex As Exception
            ' Errors go to the main text, not to the trace, because this step has nothing else to
            ' report.
            Dim StatusMsg As String = "Error:  Cached files cannot be viewed for this device" & vbCrLf & vbCrLf &
                                      ex.Message
            UpdateMainMsg(StatusMsg)
        End Try
    End Sub

#End Region

#Region " Setup Secure/Standard Test ---------------------- "

    'This function is called whenever a test is started
    ' it changes all of the cursors and buttons to match
    '--------------------------------
    Private Sub SetTestActive(ByVal msgStr As String)
        Try
            'Set the flags
            m_Active = True
            cmdStop.Visible = True
            Me.Cursor = Cursors.WaitCursor
            rtb1.Cursor = Cursors.WaitCursor
            ' The status strip keeps the normal cursor so the Stop button still looks clickable
            ' while the rest of the form shows busy.
            StatusStrip1.Cursor = Cursors.Default
            UpdateStatusMsg(msgStr, WORK_COLOR)

            'The token is used to stop the test function
            SyncLock m_TestLock
                ' A new token is made for each test, so a cancel from an earlier test cannot
                ' affect this one.
                m_Token = New CancellationTokenSource()
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This function is called when all tests have completed
    ' and returns everything to original settings
    '--------------------------------
    Private Sub SetTestComplete()
        Try
            ' Test callbacks arrive on worker threads. Invoke is synchronous, so the form is
            ' restored before the callback returns.
            If (Me.InvokeRequired = True) Then
                Me.Invoke(New SetTestCompleteDelegate(AddressOf SetTestComplete))
                Return
            End If

            Try
                'Clear the status screen
                UpdateStatusMsg("", WORK_COLOR)

                'Restore the form and buttons
                cmdStop.Visible = False
                Me.Cursor = Cursors.Default
                rtb1.Cursor = Cursors.Default

                'Dispose of the test token
                SyncLock m_TestLock
                    If (m_Token Is Nothing = False) Then
                        m_Token.Dispose()
                    End If
                    m_Token = Nothing
                End SyncLock

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                ' This is in a Finally block so a failed restore cannot leave the wizard locked
                ' with every button ignoring clicks.
                m_Active = False
            End Try

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'If an test exception is detected, this function is called to 
    ' show the error details to the user
    '--------------------------------
    Private Sub ShowTestException(ByVal TestEx As System.Exception)
        Try
            ' m_BaseMsg is the heading the current step set up, so error text appears below the
            ' same opening line as a normal result.
            Dim StatusStr As String = m_BaseMsg
            StatusStr &= "An error occurred while trying to perform the test.  "
            If (TestEx Is Nothing = False) Then
                StatusStr &= "The error details are:" & vbCrLf & vbCrLf
                StatusStr &= TestEx.GetType.ToString & vbCrLf
                StatusStr &= TestEx.Message
            End If
            UpdateMainMsg(StatusStr)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Ping Connection --------------------------------- "

    'This routine performs a ping operation to the device 
    ' and displays the results to the user
    '--------------------------------
    Private Sub LaunchPingIP()
        Dim PingOK As Boolean = Nothing
        Dim StatusStr As String

        Try
            'The value is set to 'true' if the test was successfully started.
            '   If an error occurred, set to false so controls can be enabled again.
            PingOK = False

            'Set the status screen
            StatusStr = "Pinging address " & m_IPAddr & "..."
            SetTestActive(StatusStr)

            'Do the ping
            Dim PingData() As Byte = Encoding.ASCII.GetBytes(WhoAmITitle)
            ' The ping is created, wired and sent under the lock, so StopPingTest and DestroyPing
            ' never see a half-built object. The handler is attached before SendAsync so the
            ' completion cannot be missed.
            SyncLock m_TestLock
                m_Ping = New Ping()
                AddHandler m_Ping.PingCompleted, New PingCompletedEventHandler(AddressOf PingCompleted)
                m_Ping.SendAsync(m_IPAddr, PING_TIMEOUT, PingData, Nothing)
            End SyncLock

            'The test is in progress now and the ping complete event will handle all else
            PingOK = True

        Catch ex As Exception
            ShowTestException(ex)
        Finally
            'If test is not ok, dispose and set back to initial mode
            If (PingOK = False) Then
                DestroyPing()
                SetTestComplete()
            End If
        End Try
    End Sub

    'This event is called when the ping operation is complete.  The results
    ' of the operation or aborting can be viewed by the user.
    '--------------------------------
    Private Sub PingCompleted(ByVal sender As Object, ByVal e As PingCompletedEventArgs)
        Try
            'Update the status screen
            ShowPingResult(e)

        Catch ex As Exception
            ShowTestException(ex)
        Finally
            'Dispose of the ping and activate buttons
            DestroyPing()
            SetTestComplete()
        End Try
    End Sub

    'This function attempts to unsubscribe to the ping events and
    ' dispose of the ping object.
    '--------------------------------
    Private Sub DestroyPing()
        ' Both the failure path of LaunchPingIP and PingCompleted may call this; the Nothing check
        ' makes a second call do nothing. m_Ping is set to Nothing even if Dispose throws.
        SyncLock m_TestLock
            Try
                If (m_Ping Is Nothing = False) Then
                    RemoveHandler m_Ping.PingCompleted, AddressOf PingCompleted
                    m_Ping.Dispose()
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                m_Ping = Nothing
            End Try
        End SyncLock
    End Sub

    'This routine shows the ping results to the user
    '--------------------------------
    Private Sub ShowPingResult(ByVal e As PingCompletedEventArgs)
        Dim StatusStr As String

        Try
            StatusStr = m_BaseMsg
            If (e.Cancelled = True) Then
                StatusStr &= "The ping request was aborted before it could be completed."
            Else
                Dim PingReply As PingReply = e.Reply
                If (PingReply Is Nothing = True) Then
                    StatusStr &= "The address was tested, but the result is unknown."
                Else
                    'A valid ping response occurred, so check the status value for an issue
                    Select Case PingReply.Status
                        Case IPStatus.Success
                            StatusStr &= "A ping request was sent to the address and the reply was successful."
                        Case Else
                            StatusStr &= "A ping request was sent to the address, but a valid reply was not received.  " &
                                         "This suggests that a new IP address might be required.  " &
                                         "The details of the request are:" & vbCrLf & vbCrLf &
                                         PingReply.Status.ToString & " (" & CStr(PingReply.Status) & ")"
                    End Select

                End If
            End If

            UpdateMainMsg(StatusStr)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This routine is used to abort pending ping operation
    '--------------------------------
    Private Sub StopPingTest()
        Try
            SyncLock m_TestLock
                If (m_Ping Is Nothing = False) Then
                    m_Ping.SendAsyncCancel()
                End If
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Secure Connection ------------------------------- "

    'This event switches the current device to Secure or Standard
    ' mode and allows the user to rescan the device
    '--------------------------------
    Private Sub LaunchSwitchSecure()
        Dim StatusStr As String
        Dim TypeStr As String

        Try
            'Set the busy flags
            m_Active = True
            Me.Cursor = Cursors.WaitCursor
            rtb1.Cursor = Cursors.WaitCursor
            UpdateStatusMsg("", WORK_COLOR)

            'Switch the database and see if it was successful
            Dim UseSecure As Boolean = Not (m_UseSecure)
            If (UseSecure = True) Then
                TypeStr = "secure"
            Else
                TypeStr = "standard"
            End If

            If (dbAccess.Boxes_SetUseSecure(m_MacNum, UseSecure, False) = True) Then
                'If the switch was successful, then update the local flag,
                '   notify the user, and ask them to rescan the device.
                m_UseSecure = UseSecure
                StatusStr = "The tool has been switched to use " & TypeStr & " communcations with " &
                            "this device.  A scan must be completed to see if the " &
                            "changes have resolved the issue."

                SetupForScanContinue(StatusStr)

                'Update the device list form so it has the same data
                frmMaine.DefInstance.RefreshSecureComm()

            Else
                'On an error, notify the user.
                StatusStr = "Failed to switch to " & TypeStr & " communications"
                UpdateStatusMsg(StatusStr, FAIL_COLOR)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            rtb1.Cursor = Cursors.Default
            Me.Cursor = Cursors.Default
            m_Active = False
        End Try
    End Sub

#End Region

#Region " Secure/Standard Test ---------------------------- "

    'This routine checks the device to see if it supports secure
    ' or standard communications and displays the results to the user.
    '--------------------------------
    Private Sub LaunchTestSecure()
        Dim StatusStr As String
        Dim StartOK As Boolean = Nothing

        Try
            'The value is set to 'true' if the test was successfully started.
            '   If an error occurred, set to false so controls can be enabled again.
            StartOK = False

            'Set the status screen
            StatusStr = "Testing communications with " & m_IPAddr & "..."
            SetTestActive(StatusStr)

            'Perform the test
            Dim TestSecureDel As New PerformTestSecureDelegate(AddressOf PerformTestSecure)
            ' The delegate's BeginInvoke runs PerformTestSecure on a pool thread, and
            ' TestSecureComplete is called on that thread. For that reason the update routines
            ' marshal through Invoke.
            TestSecureDel.BeginInvoke(m_IPAddr, AddressOf TestSecureComplete, Nothing)

            'The test is in progress now and the completion callback will handle all else
            StartOK = True

        Catch ex As Exception
            ShowTestException(ex)
        Finally
            'If test is not ok, set back to initial mode
            If (StartOK = False) Then SetTestComplete()
        End Try
    End Sub

    'This routine actually performs the secure test
    '--------------------------------
    Private Function PerformTestSecure(ByVal IPAddr As String) As SecureResult
        ' This is returned as-is if either stage fails, so TestSecureComplete always has a result
        ' to read.
        PerformTestSecure = New SecureResult

        Try
            '===================================================================
            'Get a possible tuned SSH port
            '===================================================================
            Dim TunedSSHPort As Integer = 0

            Try
                'Get the device type
                Dim TempBox As dbBox = Nothing
                If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) Then
                    Dim DevType As Integer = TempBox.DevType
                    Dim SwVersion As Version = TempBox.GetVersion()

                    'Check what it would be if it used the tuned port
                    Dim TunedPort As Integer = DEVINFO(DevType).CommSettings.AltSSHPort
                    ' The alternate SSH port is used only if it is positive and the stored
                    ' firmware version supports the feature. A failed lookup is only logged, and
                    ' the test keeps the default port.
                    If (TunedPort > 0) AndAlso
                        DEVINFO(DevType).UseAltSSHPort.HasFeature(SwVersion) Then
                        'Do not use a tuned port if it is less than or equal to zero
                        'or if the the firmware version does not support it.
                        TunedSSHPort = TunedPort
                    End If
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try


            '===================================================================
            'Perform the secure test
            '===================================================================
            Try
                'Perform the test
                Dim HostIP As IPAddress = clsNetInterface.GetLocalIPAddress()
                Dim ScanTest As New SecureTest(HostIP)
                AddHandler ScanTest.TestActive, AddressOf HandleTestActiveEvent
                If (TunedSSHPort > 0) Then ScanTest.SSHPort = TunedSSHPort
                ' This runs on the worker thread. m_Token is created by SetTestActive before
                ' BeginInvoke, so it is set here, and a Stop click cancels it through this token.
                PerformTestSecure = ScanTest.PerformTest(m_IPAddr, m_Token.Token, True)
                RemoveHandler ScanTest.TestActive, AddressOf HandleTestActiveEvent

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    'This event is raised when a new protocol test is performed
    '--------------------------------
    Private Sub HandleTestActiveEvent(ByVal sender As Object, ByVal e As TestActiveArgs)
        Try
            'Update the status message
            Dim StatusMsg As String = String.Format("Testing {0} communications with {1}...", e.ProtocolDesc, e.IPAddr)
            UpdateStatusMsg(StatusMsg, WORK_COLOR)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This is the callback event when the secure test is complete
    '--------------------------------
    Private Sub TestSecureComplete(ByVal ar As IAsyncResult)
        Dim UpdateMsg As String
        Dim AltSecureStr As String

        Try
            'Get the value of the result and close the handle
            Dim ClassResult As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            ' The delegate is recovered from the AsyncResult because EndInvoke must be called on
            ' the same instance that started the call. EndInvoke also rethrows any exception from
            ' PerformTestSecure, which lands in ShowTestException.
            Dim TestSecureDel As PerformTestSecureDelegate = CType(ClassResult.AsyncDelegate, PerformTestSecureDelegate)
            Dim SecureOK As SecureResult = TestSecureDel.EndInvoke(ar)
            ' EndInvoke does not release the wait handle, so it is disposed here once the result
            ' has been read.
            ar.AsyncWaitHandle.Dispose()

            'Set the base message for the status
            UpdateMsg = m_BaseMsg

            If (SecureOK.Canceled = True) Then
                UpdateMsg &= "The communications test was aborted before it could be completed."

            Else
                'Build the results of the test for the secure search
                AltSecureStr = ""
                UpdateMsg &= "The results of the communications test are as follows:" & vbCrLf & vbCrLf
                UpdateMsg &= SecureOK.ResultString(ShellSupport.ShellProtocols.Telnet) & vbCrLf
                UpdateMsg &= SecureOK.ResultString(ShellSupport.ShellProtocols.FTP) & vbCrLf
                UpdateMsg &= SecureOK.ResultString(ShellSupport.ShellProtocols.SSH2) & vbCrLf
                UpdateMsg &= vbCrLf

                'Add notes on the results depending on the protocols available
                If (SecureOK.HasFTP = True) And
                   (SecureOK.HasSSH = True) Then
                    UpdateMsg &= "These results suggest that the device supports both Standard and Secure communications." & vbCrLf & vbCrLf

                ElseIf (SecureOK.HasFTP = True) And
                       (SecureOK.HasSSH = False) Then
                    UpdateMsg &= "These results suggest that the device only supports Standard communications." & vbCrLf & vbCrLf
                    'If the device is selected as standard, switching to secure goes against the results
                    If (m_UseSecure = False) Then AltSecureStr = "anyway "

                ElseIf (SecureOK.HasFTP = False) And
                       (SecureOK.HasSSH = True) Then
                    UpdateMsg &= "These results suggest that the device only supports Secure communications." & vbCrLf & vbCrLf
                    'If the device is selected as secure, switching to standard goes against the results
                    If (m_UseSecure = True) Then AltSecureStr = "anyway "

                Else
                    UpdateMsg &= "The suggested mode cannot be determined from these results." & vbCrLf & vbCrLf

                End If

                'Add the change mode notes
                If (m_UseSecure = True) Then
                    UpdateMsg &= "Click the link to switch to Standard communications " & AltSecureStr & "or click 'Next' to remain Secure."
                Else
                    UpdateMsg &= "Click the link to switch to Secure communications " & AltSecureStr & "or click 'Next' to remain Standard."
                End If
            End If

            UpdateMainMsg(UpdateMsg)

        Catch ex As Exception
            ShowTestException(ex)
        Finally
            'Dispose of the test
            SetTestComplete()
        End Try
    End Sub

#End Region

#Region " Setup Wizard Steps ------------------------------ "

    'This function initializes the list of steps
    '--------------------------------
    Private Sub BuildListSteps()
        ' This order sets the order of the Next button, not the enum values; AdjustTimeout (8)
        ' comes before UseDefaults (5). FinishSuccess is left out because it is reached only
        ' through a successful scan or recovery. FinishFailed must stay last because it is the
        ' fallback.
        Try
            m_ListSteps = New List(Of WizSteps)
            m_ListSteps.Add(WizSteps.Initial)
            m_ListSteps.Add(WizSteps.CheckIP)
            m_ListSteps.Add(WizSteps.CheckSecure)
            m_ListSteps.Add(WizSteps.ClearDNS)
            m_ListSteps.Add(WizSteps.ViewLogs)
            m_ListSteps.Add(WizSteps.AdjustTimeout)
            m_ListSteps.Add(WizSteps.UseDefaults)
            m_ListSteps.Add(WizSteps.Recovery)
            m_ListSteps.Add(WizSteps.FinishFailed)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This routine prepares the form for the next step.  This
    'routine should be called by each setup step.
    '--------------------------------
    Private Sub PrepareForStep(ByVal NewStep As WizSteps)
        Try
            'Set the current step 
            m_Step = NewStep

            'Reset the form variables
            m_IPAddr = ""
            m_BaseMsg = ""
            m_UseSecure = False
            ' Nothing here is the enum's zero value, which LaunchAdjustTimeout treats as "no
            ' timeout protocol".
            m_ProtocolType = Nothing

            'Clear the links and message
            ClearAllLinks()
            UpdateMainMsg("")
            UpdateStatusMsg("", WORK_COLOR)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Call the specified setup step based on the enumeration list
    '--------------------------------
    Private Sub SetupStep(ByVal StepValue As WizSteps)
        Try
            Select Case StepValue
                Case WizSteps.Initial : SetupStepIntitial()
                Case WizSteps.CheckIP : SetupStepCheckIP()
                Case WizSteps.CheckSecure : SetupStepSecurity()
                Case WizSteps.ClearDNS : SetupStepClearDNS()
                Case WizSteps.ViewLogs : SetupStepViewLogs()
                Case WizSteps.AdjustTimeout : SetupStepTimeout()
                Case WizSteps.UseDefaults : SetupStepUseDefaults()
                Case WizSteps.Recovery : SetupStepRecovery()
                Case WizSteps.FinishFailed : SetupStepFinishFailed()
                Case WizSteps.FinishSuccess : SetupStepFinishSuccess()
            End Select
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This routine sets up the initial step of the wizard 
    '--------------------------------
    Private Sub SetupStepIntitial()
        Dim StatusMsg As String

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.Initial)

            cmdBack.Enabled = False
            cmdNext.Text = DEF_NEXT_TEXT

            lblHead.Text = "Welcome to the Troubleshooting Wizard"
            ' With no MAC set, Next and Scan Device are disabled, so the wizard can only be
            ' cancelled. MacNum must therefore be assigned before the form loads.
            If (m_MacNum.Length = 0) Then
                cmdNext.Enabled = False
                cmdScan.Enabled = False
                StatusMsg = "The troubleshooting wizard could not be initialized and must be closed."
            Else
                cmdNext.Enabled = True
                cmdScan.Enabled = True
                StatusMsg = "This wizard will allow you to troubleshoot a device that cannot " &
                            "be scanned correctly by testing for problems and " &
                            "recommending common solutions.  The device may be rescanned " &
                            "at any time by clicking the 'Scan Device' button to see if the " &
                            "issue has been resolved." & vbCrLf & vbCrLf &
                            "Please click 'Next' to begin."
            End If

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub sets up step 1 of the wizard to see if the device
    ' has a valid and unique IP address.
    '--------------------------------
    Private Sub SetupStepCheckIP()
        Dim TempBox As dbBox = Nothing

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.CheckIP)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = DEF_NEXT_TEXT

            lblHead.Text = "Does the device have a valid and unique IP address?"
            Dim StatusMsg As String = ""

            If ((dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True)) Then
                Dim DevType As Integer = TempBox.DevType
                Dim ScanState As Integer = TempBox.ScanState

                Dim IPAddressInUseBool As Boolean = False
                Dim AllowAssignBool As Boolean = False

                m_IPAddr = TempBox.IPAddr

                StatusMsg = "The IP address currently assigned to the device is " & m_IPAddr & "." &
                         vbCrLf & vbCrLf
                ' m_BaseMsg holds only the address line, so ping results and errors replace the
                ' advice text but keep the address at the top.
                m_BaseMsg = StatusMsg

                If (DeviceInfo.HasDefaultIPAddr(m_IPAddr) = True) Then
                    StatusMsg &= "This is one of the known factory default addresses, " &
                                 "so it appears that a valid address has not yet been assigned." &
                                 vbCrLf & vbCrLf

                Else
                    ' A conflict is taken from the scan state when it says so; otherwise the
                    ' database is searched for another device with this address.
                    If (ScanState = ScanStates.StateIPConflict) Then
                        IPAddressInUseBool = True
                    Else
                        'Check the database for devices that are using this address
                        Dim ConflictBool As Boolean
                        If (dbAccess.Boxes_IPAddressInUse(m_IPAddr, m_MacNum, ConflictBool) = True) Then
                            IPAddressInUseBool = True
                        End If
                    End If

                    If (IPAddressInUseBool = True) Then
                        StatusMsg &= "This address appears to be used by another device, " &
                                     "so a new address might be required to resolve the conflict." &
                                     vbCrLf & vbCrLf
                    End If

                End If

                'If the device has a fixed address, it cannot be changed
                If (DEVINFO(DevType).FixedNetwork = True) Then
                    StatusMsg &= "The nework settings on this device are fixed, however, " &
                                 "and cannot be changed." & vbCrLf & vbCrLf

                Else
                    'Check if the device is verified and the state allows assignments
                    If (TempBox.WasVerified = True) AndAlso
                       (DeviceInfo.StateAllowsAssignIP(ScanState) = True) Then
                        AllowAssignBool = True
                    End If

                    If (AllowAssignBool = False) Then
                        StatusMsg &= "If a new address is required, the device must be rescanned first " &
                                     "because it is not currently in a state that allows IP address " &
                                     "assignments." & vbCrLf & vbCrLf
                    End If

                End If

                'Display the link to test the current address
                If (AddLinkControl(LinkTypes.TestIP, "Test Address") = True) Then
                    StatusMsg &= "The current address can be tested for ping connectivity by " &
                                 "clicking the 'Test Address' link."
                    StatusMsg &= "  "
                End If

                If (AllowAssignBool = True) Then
                    If (AddLinkControl(LinkTypes.AssignIP, "Assign Address") = True) Then
                        StatusMsg &= "A new address can be assigned to this device by " &
                                     "clicking the 'Assign Address' link."
                        StatusMsg &= "  "
                    End If
                End If
            End If

            StatusMsg &= "If you know that the current address is valid and unique, you may click 'Next' to continue."

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub sets up step 2 of the wizard to see if the 
    ' device uses a secure or standard communication method.
    '--------------------------------
    Private Sub SetupStepSecurity()
        Dim StatusMsg As String
        Dim AllowSwitchBool As Boolean
        Dim TempBox As dbBox = Nothing

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.CheckSecure)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = DEF_NEXT_TEXT

            lblHead.Text = "Are the correct security settings being used?"
            StatusMsg = ""

            If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) Then
                Dim PlatformTag As String = TempBox.PlatformTag
                Dim DevType As Integer = TempBox.DevType
                m_IPAddr = TempBox.IPAddr
                ' m_UseSecure is loaded from the record so that LaunchSwitchSecure toggles the
                ' stored setting, not a default.
                m_UseSecure = TempBox.UseSecure

                ' Always-secure devices get no links, and m_BaseMsg stays empty.
                If (DEVINFO(DevType).AlwaysSecureComm(PlatformTag) = True) Then
                    'This devive always uses a secure connection.
                    StatusMsg = "This device always uses secure communications, " &
                                "so settings cannot be changed." & vbCrLf & vbCrLf

                Else
                    'Depending on the flag, display the settings.
                    If (m_UseSecure = True) Then
                        StatusMsg = "Secure communications have been selected for this device." & vbCrLf & vbCrLf
                        m_BaseMsg = StatusMsg
                        StatusMsg &= "All communications will be attempted over a secure SSH connection.  " &
                                     "If secure communications are not supported by the device, scanning " &
                                     "will fail.  In this case, standard communications using FTP and Telnet " &
                                     "will be required." & vbCrLf & vbCrLf

                    Else
                        StatusMsg = "Standard communications have been selected for this device." & vbCrLf & vbCrLf
                        m_BaseMsg = StatusMsg
                        StatusMsg &= "All communications will be attempted using standard FTP and Telnet.  " &
                                     "This is the default operation and the most common configuration.  " &
                                     "If the device has been restricted, however, to only allow secure " &
                                     "communications, scanning will fail.  " &
                                     "In this case, secure communications using SSH will be required." & vbCrLf & vbCrLf

                    End If

                    'If the device connections can be tested, display the link
                    If (AddLinkControl(LinkTypes.TestSecure, "Test Communications") = True) Then
                        StatusMsg &= "The supported protocols can be tested by clicking the " &
                                     "'Test Communications' link." & vbCrLf & vbCrLf
                    End If

                    'The security settings can be switched
                    If (m_UseSecure = True) Then
                        AllowSwitchBool = AddLinkControl(LinkTypes.SwitchSecure, "Switch to Standard Communications")
                    Else
                        AllowSwitchBool = AddLinkControl(LinkTypes.SwitchSecure, "Switch to Secure Communications")
                    End If

                    If (AllowSwitchBool = True) Then
                        StatusMsg &= "The tool settings can be switched for this device by " &
                                     "clicking the appropriate link." & vbCrLf & vbCrLf
                    End If

                End If
            End If

            StatusMsg &= "Click 'Next' to continue without changing the security settings."
            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub sets up step 3 of the wizard to see if device 
    ' has valid and accessible DNS settings.
    '--------------------------------
    Private Sub SetupStepClearDNS()
        Dim StatusMsg As String
        Dim AllowClearDNSBool As Boolean = Nothing
        Dim TempBox As dbBox = Nothing

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.ClearDNS)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = DEF_NEXT_TEXT

            lblHead.Text = "Does the device have valid and accessible DNS settings?"
            StatusMsg = "Communication errors are sometimes caused by DNS settings on the " &
                        "device that refer to an invalid or inaccessible server.  " &
                        "Please note that just because a server is accessible from this PC, it " &
                        "does not guarantee that the server is accessible from the device itself." &
                        "  If you suspect that invalid settings have been " &
                        "programmed into the device or the servers are not currently accessible, " &
                        "they can be cleared to see if it resolves the problem." & vbCrLf & vbCrLf

            If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) Then
                Dim DevType As Integer = TempBox.DevType
                Dim ScanState As Integer = TempBox.ScanState
                m_IPAddr = TempBox.IPAddr

                If (DEVINFO(DevType).AllowClearDNS = True) Then
                    'Check if the device is verified and the state allows DNS change
                    If (TempBox.WasVerified = True) AndAlso
                       (DeviceInfo.StateAllowsClearDNS(ScanState) = True) Then
                        AllowClearDNSBool = True
                    End If

                    If (AllowClearDNSBool = False) Then
                        StatusMsg &= "If you want to clear the settings, the device must be rescanned first " &
                                     "because it is not currently in a state that allows them to be cleared." &
                                     vbCrLf & vbCrLf
                    End If
                Else
                    'Stop if not available
                    StatusMsg &= "This specific device, however, does not support the " &
                                "clearing of DNS settings through this tool.  " &
                                "If the device has a web interface, you may use it to " &
                                "try and clear the settings." & vbCrLf & vbCrLf

                End If
            End If


            If (AllowClearDNSBool = True) Then
                'If available, add the link 
                If (AddLinkControl(LinkTypes.ClearDNS, "Clear DNS Settings") = True) Then
                    StatusMsg &= "The DNS settings can be cleared by clicking the " &
                                 "'Clear DNS Settings' link." & vbCrLf & vbCrLf
                End If
            End If

            StatusMsg &= "If you want to keep the current settings or DNS settings have not been programmed " &
                         "into this device, you may click 'Next' to continue."

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub sets up step 4 of the wizard to view the 
    ' log files and see if additional information is available.
    '--------------------------------
    Private Sub SetupStepViewLogs()
        Dim StatusMsg As String

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.ViewLogs)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = DEF_NEXT_TEXT

            lblHead.Text = "Have you viewed the log files for the device?"
            StatusMsg = "Log files are usually created for each device during communications " &
                        "and are stored with the cached configuration files.  The " &
                        "file 'scan.log' is typically created when a device is scanned and " &
                        "might provide additional clues as the why the scan is failing." & vbCrLf & vbCrLf

            If (AddLinkControl(LinkTypes.ViewLogs, "View Log Files") = True) Then
                StatusMsg &= "Log files can be viewed by clicking the 'View Log Files' " &
                             "link.  Once the directory is open, individual files can be read with " &
                             "any standard text viewer." & vbCrLf & vbCrLf
            End If

            StatusMsg &= "If you do not want to view the log files, you may click 'Next' to continue."

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub sets up step 5 of the wizard to view the 
    ' current time out value and allow it to be increased.
    '--------------------------------
    Private Sub SetupStepTimeout()
        Dim StatusMsg As String = ""
        Dim AllowTimeoutBool As Boolean = False
        Dim DefaultVal As Integer
        Dim CurrentVal As Integer
        Dim ProtocolDesc As String = ""
        Dim OptionsValue As dbNetOption = Nothing

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.AdjustTimeout)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = DEF_NEXT_TEXT

            lblHead.Text = "Do adjustments need to be made to the connection timeout?"
            'Get the protocol that will apply for this type of device
            m_ProtocolType = GetTimeoutProtocol()

            'Get the current timeout
            If (m_ProtocolType <> Nothing) AndAlso
               (dbAccess.NetOptions_GetOptions(OptionsValue) = True) Then

                ' The stored value is used only if it is positive; otherwise the per-protocol
                ' default applies. For example, FTPConnectSeconds = 0 shows "current timeout of 10
                ' seconds". The defaults are FTP 10, SCP 60 and SFTP 30 seconds.
                Select Case m_ProtocolType
                    Case ShellSupport.ShellProtocols.FTP
                        'Get the current and default values
                        AllowTimeoutBool = True
                        DefaultVal = 10
                        ProtocolDesc = "Standard Connection with FTP"
                        CurrentVal = OptionsValue.FTPConnectSeconds
                        CurrentVal = If((CurrentVal > 0), CurrentVal, DefaultVal)

                    Case ShellSupport.ShellProtocols.SCP
                        'Get the current and default values
                        AllowTimeoutBool = True
                        DefaultVal = 60
                        ProtocolDesc = "Secure Connection with SCP"
                        CurrentVal = OptionsValue.SCPConnectSeconds
                        CurrentVal = If((CurrentVal > 0), CurrentVal, DefaultVal)

                    Case ShellSupport.ShellProtocols.SFTP
                        'Get the current and default values
                        AllowTimeoutBool = True
                        DefaultVal = 30
                        ProtocolDesc = "Server Connection with SFTP"
                        CurrentVal = OptionsValue.SFTPConnectSeconds
                        CurrentVal = If((CurrentVal > 0), CurrentVal, DefaultVal)

                    Case Else
                        'Do not increase non-ftp timeouts since it will just delay the error
                        AllowTimeoutBool = False
                        ' Clearing the protocol also makes LaunchAdjustTimeout refuse with a data
                        ' error if it is ever called from this state.
                        m_ProtocolType = Nothing
                End Select

                If (AllowTimeoutBool = True) And
                   (String.IsNullOrWhiteSpace(ProtocolDesc) = False) Then
                    StatusMsg = "Opening a " & ProtocolDesc & " has a current timeout of " & CStr(CurrentVal) & " seconds." &
                                "  The default timeout for this protocol is " & CStr(DefaultVal) & " seconds." & vbCrLf & vbCrLf
                End If
            End If

            StatusMsg &= "In some cases, it might take longer to establish a connection than the " &
                         "timeout allows.  An increased timeout could be required, especially if " &
                         "the log files indicate a timeout issue.  " & vbCrLf & vbCrLf &
                         "NOTE : Caution should be taken when adjusting the timeout.  " &
                         "ALL devices that use this protocol will use the new timeout and a " &
                         "value that is too high could cause unnecessary delays." & vbCrLf & vbCrLf

            If (AllowTimeoutBool = True) Then
                If (AddLinkControl(LinkTypes.AdjustTimeout, "Adjust Timeout") = True) Then
                    StatusMsg &= "The timeout can be changed by clicking the 'Adjust Timeout' link." & vbCrLf & vbCrLf
                    StatusMsg &= "The default value can always be restored through the " &
                                 "'File / Tool Network Settings' menu." & vbCrLf & vbCrLf
                End If

                StatusMsg &= "If you do not want to adjust the timeout, you may click 'Next' to continue."

            Else
                StatusMsg &= "Data errors were detected that prevent timeout adjustments at this time."
            End If

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub sets up step 6 of the wizard to see if the 
    ' device should reload default settings during scan.
    '--------------------------------
    Private Sub SetupStepUseDefaults()
        Dim StatusMsg As String = ""
        Dim ScanState As Integer
        Dim InDefaults As Boolean
        Dim InDefaultsFail As Boolean
        Dim TempBox As dbBox = Nothing

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.UseDefaults)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = DEF_NEXT_TEXT

            If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) Then
                If (TempBox Is Nothing = False) Then
                    InDefaults = True
                    ScanState = TempBox.ScanState
                    ' Once the stored record no longer uses defaults, the earlier attempt no
                    ' longer counts.
                    If (TempBox.UseDefaults = False) Then m_TriedDefaults = False
                End If
            End If

            ' Arriving here with m_TriedDefaults still True means a defaults scan was set up but
            ' the wizard was not closed through success. The flag is switched back off in the
            ' database.
            If (m_TriedDefaults = True) Then
                'Defaults were not loaded, so do not allow a scan using the defaults
                lblHead.Text = "Factory defaults could not be loaded while scanning the device."

                If (dbAccess.Boxes_SetUseDefaults(m_MacNum, False) = True) Then
                    m_TriedDefaults = False

                    'Update the device list form so it has the same data
                    frmMaine.DefInstance.RefreshDeviceDataSource()
                End If

                StatusMsg = "An attempt to load factory defaults while scanning the device failed." & vbCrLf & vbCrLf
                ' The restore link is offered only if the database write above failed. Clicking it
                ' calls LaunchSwitchDefaults, which toggles from True to False.
                If (m_TriedDefaults = True) Then
                    If (AddLinkControl(LinkTypes.ChangeDefaults, "Restore Normal Scanning") = True) Then
                        StatusMsg &= "The normal scanning operation can be restored by clicking the link." & vbCrLf & vbCrLf &
                                     "Otherwise, click 'Next' to continue."
                    End If
                Else
                    StatusMsg &= "Normal scanning operation was restored and future scans will obtain data directly from the device." & vbCrLf & vbCrLf &
                                 "Click 'Next' to continue."
                End If

            Else
                'Let the user determine whether to use defaults
                lblHead.Text = "Should factory defaults be loaded while scanning the device?"

                ' InDefaults is True only when the record was read. If it was not, and no defaults
                ' were tried, the main text stays empty.
                If (InDefaults = True) Then
                    'Check the current state to see if current files are missing
                    Select Case ScanState
                        Case ScanStates.StateVersOK
                            InDefaultsFail = True
                            StatusMsg = "Communications with this device were successful, but " &
                                        "it appears that all configuration files were not received.  " &
                                        "This could indicate that some files on the device are missing " &
                                        "or corrupt." & vbCrLf & vbCrLf
                        Case ScanStates.StateGotFiles
                            InDefaultsFail = True
                            StatusMsg = "Configuration files were received from this device, but errors " &
                                        "occurred while trying to read them into the system.  " &
                                        "This could indicate that some files on the device " &
                                        "are missing or corrupt." & vbCrLf & vbCrLf
                        Case Else
                            StatusMsg = "This device is no longer in a state where " &
                                        "loading defaults is recommended." & vbCrLf & vbCrLf
                    End Select

                    If (InDefaultsFail = True) Then
                        StatusMsg &= "One possible solution is to load a recent saved snapshot file, verify the device, " &
                                     "and update it with the saved settings in " &
                                     "hopes of restoring any missing or corrupt files." & vbCrLf & vbCrLf

                        StatusMsg &= "Another possible solution is to scan the device while loading " &
                                     "factory default settings, then reconfigure and update the device." & vbCrLf & vbCrLf

                        StatusMsg &= "WARNING:  Loading defaults will remove all programming and settings " &
                                     "will have to be reentered.  To avoid loosing data, this should only " &
                                     "be attempted if necessary." & vbCrLf & vbCrLf

                        If (AddLinkControl(LinkTypes.ChangeDefaults, "Scan Using Defaults") = True) Then
                            StatusMsg &= "Click the link if you want to try scanning using factory defaults." & vbCrLf & vbCrLf
                        End If
                    End If

                    StatusMsg &= "Click 'Next' to continue using normal scanning."
                End If
            End If

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub sets up step 7 of the wizard to see if the 
    ' device should be recovered. Recovery is allowed if 
    ' the state of the device allows it.
    '--------------------------------
    Private Sub SetupStepRecovery()
        Dim StatusMsg As String
        Dim AllowRecoveryBool As Boolean
        Dim TempBox As dbBox = Nothing

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.Recovery)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = DEF_NEXT_TEXT

            lblHead.Text = "Do you want to attempt recovery of this device?"
            StatusMsg = "In some rare cases, the scanning application on the device may have " &
                        "stopped responding even though the device is running and has a valid " &
                        "IP address.  This could be due to corrupted firmware or invalid data " &
                        "settings on the device.  In these cases, a process called 'Device Recovery' " &
                        "may be attempted on the device to retrieve its data." & vbCrLf & vbCrLf

            StatusMsg &= "Once recovery is successful, the device will often need firmware or " &
                         "data updates to repair it before a normal scan can be completed.  " &
                         "As an example, if a switch to DHCP is now causing issues, changing the " &
                         "device back to a static IP address after recovery and performing " &
                         "an update may repair the device." & vbCrLf & vbCrLf

            'Check if the state allows recovery
            If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) AndAlso
               (DeviceInfo.StateAllowsRecovery(TempBox.ScanState, TempBox.WasRecovered) = True) Then
                AllowRecoveryBool = True
            End If

            If (AllowRecoveryBool = True) Then
                If (AddLinkControl(LinkTypes.Recovery, "Recover Device") = True) Then
                    StatusMsg &= "Recovery can be attempted by clicking the 'Recover Device' link." & vbCrLf & vbCrLf
                End If
            Else
                StatusMsg &= "Please note that this device is no longer in a state where recovery can " &
                             "be attempted, but rescanning it might enable access to this feature." & vbCrLf & vbCrLf
            End If

            StatusMsg &= "If you do not want to attempt recovery, you may click 'Next' to continue."

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub handles the fail step of the wizard
    '--------------------------------
    Private Sub SetupStepFinishFailed()
        Dim StatusMsg As String

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            PrepareForStep(WizSteps.FinishFailed)

            cmdBack.Enabled = True
            cmdNext.Enabled = True
            cmdNext.Text = "Finish"
            lblHead.Text = "Troubleshooting Wizard was Unsuccessful"

            StatusMsg = "No additional suggestions are available at this time.  " &
                        "You may try scanning the device again or click 'Finish' to " &
                        "close the wizard.  If you are still unable to scan the device " &
                        "and further assistance is required, Nortavio Technical Support " &
                        "may be contacted as needed."

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This sub handles the success step of the wizard
    '--------------------------------
    Private Sub SetupStepFinishSuccess()
        Dim StatusMsg As String
        Dim LastStep As WizSteps

        Try
            'Setup the initial screen step with what to expect
            '   update the navigation, and show the info.
            LastStep = m_Step

            PrepareForStep(WizSteps.FinishSuccess)

            ' Scan, Cancel and Back are disabled, so Finish is the only way out. Finish works
            ' because m_Active is False.
            cmdScan.Enabled = False
            cmdCancel.Enabled = False
            cmdBack.Enabled = False

            cmdNext.Enabled = True
            cmdNext.Text = "Finish"

            lblHead.Text = "Troubleshooting Wizard Complete"

            StatusMsg = "The Troubleshooting Wizard was successful and the device has been " &
                        "scanned into the system"

            If (LastStep = WizSteps.UseDefaults) And
               (m_TriedDefaults = True) Then
                StatusMsg &= " using the factory default settings.  The device will need to be reconfigured " &
                             "and updated to restore the desired settings." & vbCrLf & vbCrLf

            Else
                StatusMsg &= "." & vbCrLf & vbCrLf
            End If

            StatusMsg &= "Please click 'Finish' to close the wizard and continue configuring the device."

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Update Form Text -------------------------------- "

    'This routine updates the form to wait for a scan cmd
    '--------------------------------
    Private Sub SetupForScanContinue(ByVal msgStr As String)
        Try
            'Setup the screen so that the device must be scanned
            '   before the wizard can continue.
            UpdateStatusMsg("", WORK_COLOR)
            ClearAllLinks()

            ' Back and Next stay disabled until a scan is done. cmdScan_Click then re-runs the
            ' current step, which enables them again; m_Step is not changed here.
            cmdScan.Enabled = True
            cmdBack.Enabled = False
            cmdNext.Enabled = False

            lblHead.Text = "Please scan the device to continue."
            If (Len(msgStr) = 0) Then
                msgStr = "The device must be scanned to test the new settings before continuing."
            End If

            UpdateMainMsg(msgStr)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This routine updates the form to an unknown uninitialized state
    '--------------------------------
    Private Sub SetupForScanUnknown()
        Dim StatusMsg As String

        Try
            'Setup the form for a scan unknown query
            StatusMsg = "Scan failed.  The device could not be detected."
            UpdateStatusMsg(StatusMsg, FAIL_COLOR)

            ClearAllLinks()

            ' As with SetupForScanContinue, only Scan Device leads on. A later scan that finds the
            ' device re-runs the unchanged m_Step.
            cmdScan.Enabled = True
            cmdBack.Enabled = False
            cmdNext.Enabled = False

            lblHead.Text = "Scan Attempt Failed"
            StatusMsg = "The device did not respond to the previous scan.  " &
                        "If a reset was in progress, it might not have been ready " &
                        "when the scan was performed.  A rescan must be attempted " &
                        "to detect the device before the troubleshooting wizard " &
                        "can continue."

            UpdateMainMsg(StatusMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This routine sets the text label to the message
    '--------------------------------
    Private Sub UpdateMainMsg(ByVal msgStr As String)
        Try
            ' Invoke is synchronous, so the text is set before a worker-thread caller goes on.
            If (rtb1.InvokeRequired = True) Then
                rtb1.Invoke(New UpdateMainMsgDelegate(AddressOf UpdateMainMsg), New Object() {msgStr})
            Else
                rtb1.Text = msgStr
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'This routine sets text and color for a status message
    '--------------------------------
    Private Sub UpdateStatusMsg(ByVal msgStr As String, ByVal msgColor As Color)
        Try
            'Make update procedure thread safe.
            If (StatusStrip1.InvokeRequired = True) Then
                StatusStrip1.Invoke(New UpdateStatusMsgDelegate(AddressOf UpdateStatusMsg), New Object() {msgStr, msgColor})
            Else
                StatusLabelMsg.ForeColor = msgColor
                ' Null or whitespace-only messages are written as a single space, not empty text.
                If (String.IsNullOrWhiteSpace(msgStr) = True) Then
                    StatusLabelMsg.Text = " "
                Else
                    StatusLabelMsg.Text = msgStr
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Menu Command Functions -------------------------- "

    'This function returns the appropriate protocol type to compare to the
    ' protocol of the current file transfer in order to set the correct
    ' timeout.
    '--------------------------------
    Private Function GetTimeoutProtocol() As ShellSupport.ShellProtocols
        ' Nothing, the enum's zero value, is returned when the record cannot be read or the device
        ' uses a TCP FTP port. Otherwise the order of precedence is SFTP, then SCP for
        ' always-secure devices, then SCP when secure is selected, then FTP.
        GetTimeoutProtocol = Nothing

        Try
            Dim DevType As Integer
            Dim PlatformTag As String
            Dim TempBox As dbBox = Nothing

            If (dbAccess.Boxes_GetItem(TempBox, m_MacNum) = True) Then
                DevType = TempBox.DevType
                PlatformTag = TempBox.PlatformTag

                'If the device does not use a TCP FTP port, then return the protocol type
                If (DEVINFO(DevType).CommSettings.UseTcpFTP = False) Then
                    If (DEVINFO(DevType).CommSettings.SecureFTP = True) Then
                        GetTimeoutProtocol = ShellSupport.ShellProtocols.SFTP
                    ElseIf (DEVINFO(DevType).AlwaysSecureComm(PlatformTag) = True) Then
                        GetTimeoutProtocol = ShellSupport.ShellProtocols.SCP
                    ElseIf (TempBox.UseSecure = True) Then
                        GetTimeoutProtocol = ShellSupport.ShellProtocols.SCP
                    Else
                        GetTimeoutProtocol = ShellSupport.ShellProtocols.FTP
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

#End Region

End Class
