Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Scans the network for devices and loads the files of those found into the database. The scan
''' starts when the form loads. Without a Set call it is a scan of all devices; SetScanMissing,
''' SetScanSelected and SetScanPrescanned choose the other kinds.
''' </summary>
Friend Class frmScan

    Friend Enum ScanModes
        All
        Missing
        Selected
        Prescanned
    End Enum

    Private m_Mode As ScanModes = ScanModes.All
    Private m_SelectedMacs As HashSet(Of String) = Nothing
    Private m_Prescanned As Dictionary(Of String, dbBox) = Nothing
    Private m_SkipAutoSecure As Boolean = False
    Private m_SkipShowConflicts As Boolean = False

    ''' <summary>
    ''' True from StartScan until SetEnvironmentDone; closing is refused meanwhile.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    Private m_ChangesMade As Boolean = False
    Private m_SecureTracker As clsSecureTracker = Nothing
    Private m_Token As Threading.CancellationTokenSource = Nothing
    Private m_CommLock As New Object
    Private m_ScanComm As VoipComm.clsUDPComm = Nothing

    Private Delegate Function PerformScanDelegate(ByRef ErrorMsg As String) As Boolean
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal Result As Boolean, ByVal ErrorMsg As String)
    Private Delegate Sub SetItemStatusDelegate(ByVal BoxRec As dbBox, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)

#Region " Public Members "

    ''' <summary>
    ''' Scan the network and load the devices found that are not loaded yet.
    ''' </summary>
    Public Sub SetScanMissing()
        m_Mode = ScanModes.Missing
    End Sub

    ''' <summary>
    ''' Scan for the given devices only.
    ''' </summary>
    Public Sub SetScanSelected(ByVal SelectedMacs As HashSet(Of String))
        m_Mode = ScanModes.Selected
        m_SelectedMacs = SelectedMacs
    End Sub

    ''' <summary>
    ''' Load devices already found by another window (for example the network diagnostics), keyed
    ''' by MAC. No network scan is run.
    ''' </summary>
    Public Sub SetScanPrescanned(ByVal BoxLookup As Dictionary(Of String, dbBox))
        m_Mode = ScanModes.Prescanned
        m_Prescanned = BoxLookup
    End Sub

    ''' <summary>
    ''' Keep the devices' secure or standard communication settings as they are during the scan.
    ''' </summary>
    Public Property SkipAutoSecure As Boolean
        Get
            Return m_SkipAutoSecure
        End Get
        Set(ByVal value As Boolean)
            m_SkipAutoSecure = value
        End Set
    End Property

    ''' <summary>
    ''' Only detect conflicts after the scan; the conflicts window is not shown.
    ''' </summary>
    Public Property SkipShowConflicts As Boolean
        Get
            Return m_SkipShowConflicts
        End Get
        Set(ByVal value As Boolean)
            m_SkipShowConflicts = value
        End Set
    End Property

#End Region

#Region " Scan Rules "

    ''' <summary>
    ''' The devices found that the scan stores and loads. Sample devices are never loaded, a device
    ''' marked ignored stays ignored, a selected scan keeps only the selected devices, and a scan
    ''' for missing devices skips those already loaded.
    ''' </summary>
    Friend Shared Function PickBoxesToLoad(ByVal Mode As ScanModes, ByVal FoundBoxes As Dictionary(Of String, dbBox),
                                           ByVal KnownBoxes As Dictionary(Of String, dbBox), ByVal SelectedMacs As HashSet(Of String)) As List(Of dbBox)
        Dim LoadList As New List(Of dbBox)
        Dim Known As dbBox = Nothing

        If FoundBoxes IsNot Nothing Then
            For Each Found As dbBox In FoundBoxes.Values
                If Found Is Nothing OrElse DeviceInfo.IsSampleDevice(Found.MacNum) Then Continue For
                If Mode = ScanModes.Selected AndAlso (SelectedMacs Is Nothing OrElse Not SelectedMacs.Contains(Found.MacNum)) Then Continue For
                If KnownBoxes IsNot Nothing AndAlso KnownBoxes.TryGetValue(Found.MacNum, Known) Then
                    If Known.ScanState = ScanStates.StateIgnored Then Continue For
                    If Mode = ScanModes.Missing AndAlso Known.ScanState = ScanStates.StateLoaded Then Continue For
                End If
                LoadList.Add(Found)
            Next
        End If

        Return LoadList
    End Function

    ''' <summary>
    ''' The stored devices the scan looked for that did not answer; they become StateUnknown. A
    ''' scan of all devices looks for every device, a selected scan for the selected ones, a scan
    ''' for missing devices for those not loaded; loading found devices looks for none. Sample
    ''' devices and devices ignored, removed, replaced or failed over are left alone.
    ''' </summary>
    Friend Shared Function PickLostMacs(ByVal Mode As ScanModes, ByVal FoundBoxes As Dictionary(Of String, dbBox),
                                        ByVal KnownBoxes As Dictionary(Of String, dbBox), ByVal SelectedMacs As HashSet(Of String)) As HashSet(Of String)
        Dim LostMacs As New HashSet(Of String)

        If Mode <> ScanModes.Prescanned AndAlso KnownBoxes IsNot Nothing Then
            For Each Known As dbBox In KnownBoxes.Values
                If DeviceInfo.IsSampleDevice(Known.MacNum) Then Continue For
                If FoundBoxes IsNot Nothing AndAlso FoundBoxes.ContainsKey(Known.MacNum) Then Continue For
                Select Case Known.ScanState
                    Case ScanStates.StateUnknown, ScanStates.StateIgnored, ScanStates.StateRemoved,
                         ScanStates.StateReplaced, ScanStates.StateFailover
                        Continue For
                End Select
                If Mode = ScanModes.Selected AndAlso (SelectedMacs Is Nothing OrElse Not SelectedMacs.Contains(Known.MacNum)) Then Continue For
                If Mode = ScanModes.Missing AndAlso Known.ScanState = ScanStates.StateLoaded Then Continue For
                LostMacs.Add(Known.MacNum)
            Next
        End If

        Return LostMacs
    End Function

    ''' <summary>
    ''' Readies the stored devices for a scan, so that the devices it loads are read anew: a scan
    ''' of all devices resets every device, a scan for missing devices those not loaded, a selected
    ''' scan the devices in ScanMacs and loading found devices those found (ScanMacs). The data of
    ''' the devices reset is removed.
    ''' </summary>
    Friend Shared Function PrepareForScan(ByVal Mode As ScanModes, ByVal ScanMacs As HashSet(Of String)) As Boolean
        Select Case Mode
            Case ScanModes.Selected : Return dbAccess.Devices_PrepareSelectedForScan(ScanMacs, True)
            Case ScanModes.Prescanned : Return dbAccess.Devices_PrepareSelectedForScan(ScanMacs, False)
            Case Else : Return dbAccess.Devices_PrepareAllForScan(Mode = ScanModes.Missing)
        End Select
    End Function

#End Region

#Region " Form Events "

    Private Sub frmScan_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            If m_SkipAutoSecure Then
                m_SecureTracker.AutoSecureUp = False
                m_SecureTracker.AutoSecureDown = False
                m_SecureTracker.AskToUnsecure = False
            Else
                m_SecureTracker.AutoSecureUp = True
            End If

            Select Case m_Mode
                Case ScanModes.Missing : Me.Text = "Scan Missing Devices"
                Case ScanModes.Selected : Me.Text = "Scan Selected Devices"
                Case ScanModes.Prescanned : Me.Text = "Add Devices"
                Case Else : Me.Text = "Scan All Devices"
            End Select

            StartScan()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmScan_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmScan_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If m_Token IsNot Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If
            If m_SecureTracker IsNot Nothing Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If
            If m_ChangesMade Then
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As System.EventArgs) Handles cmdClose.Click
        Try
            If Not m_AreWorking Then Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdStop_Click(sender As Object, e As System.EventArgs) Handles cmdStop.Click
        Try
            m_Token.Cancel()
            SyncLock m_CommLock
                If m_ScanComm IsNot Nothing Then m_ScanComm.StopActiveScan()
            End SyncLock
            cmdStop.Enabled = False
            UpdateMsgText("Stopping the scan...", WORK_COLOR)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

#End Region

#Region " Scan "

    Private Function StartScan() As Boolean
        Dim ErrorMsg As String = ""
        Dim ar As IAsyncResult = Nothing

        Try
            m_AreWorking = True
            cmdStop.Enabled = True
            cmdStop.Visible = True
            cmdClose.Enabled = False
            Me.Cursor = Cursors.WaitCursor
            lv1.Items.Clear()

            UpdateMsgText("Preparing to scan...", WORK_COLOR)
            Dim ScanDelegate As New PerformScanDelegate(AddressOf PerformScan)
            ar = ScanDelegate.BeginInvoke(ErrorMsg, AddressOf ScanComplete, Nothing)
            StartScan = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            StartScan = False
        Finally
            If ar Is Nothing Then
                SetEnvironmentDone(False, "The scan could not be started at this time.")
            End If
        End Try
    End Function

    ''' <summary>
    ''' The thread method: scans, stores the devices found, loads their files and marks the
    ''' devices that did not answer.
    ''' </summary>
    Private Function PerformScan(ByRef ErrorMsg As String) As Boolean
        Dim FoundBoxes As Dictionary(Of String, dbBox) = Nothing
        Dim KnownBoxes As Dictionary(Of String, dbBox) = Nothing
        Dim LoadedMacs As New HashSet(Of String)
        Dim RemovedMacs As HashSet(Of String) = Nothing
        Dim StatusMsg As String = ""
        Dim NumLoaded As Integer = 0

        Try
            PerformScan = False
            ErrorMsg = ""
            PASS_TRACK.StartPasswordPrompts()
            m_SecureTracker.ClearItems()

            If Not dbAccess.Boxes_GetAll(KnownBoxes, New BoxConditions With {.IncludeIgnored = True}) Then
                ErrorMsg = "Unable to retrieve the current devices.  The scan cannot continue."
                Exit Function
            End If
            If Not PrepareForScan(m_Mode, If(m_Mode = ScanModes.Prescanned, New HashSet(Of String)(m_Prescanned.Keys), m_SelectedMacs)) Then
                ErrorMsg = "Unable to prepare the current devices.  The scan cannot continue."
                Exit Function
            End If

            '--- Find the devices ---
            If m_Mode = ScanModes.Prescanned Then
                FoundBoxes = m_Prescanned
            Else
                UpdateMsgText("Scanning for devices...", WORK_COLOR)
                ClearARPTable()
                Dim EncryptKeys As List(Of String) = Nothing
                dbAccess.EncryptCache_GetAllKeys(EncryptKeys)
                ' A selected scan looks for the given devices only. The others look for all, less
                ' the devices listed: those on the ignore list and, for a scan of missing devices,
                ' those already loaded.
                Dim ScanMacs As New HashSet(Of String)
                Dim IgnoredMacs As HashSet(Of String) = Nothing
                If m_Mode = ScanModes.Selected AndAlso m_SelectedMacs IsNot Nothing Then ScanMacs.UnionWith(m_SelectedMacs)
                If m_Mode <> ScanModes.Selected AndAlso dbAccess.IgnoreList_GetMacs(IgnoredMacs) Then ScanMacs.UnionWith(IgnoredMacs)
                If m_Mode = ScanModes.Missing Then
                    For Each Known As dbBox In KnownBoxes.Values
                        If Known.ScanState = ScanStates.StateLoaded Then ScanMacs.Add(Known.MacNum)
                    Next
                End If

                SyncLock m_CommLock
                    m_ScanComm = New VoipComm.clsUDPComm(EncryptKeys)
                End SyncLock
                AddHandler m_ScanComm.ScanStatusChanged, AddressOf UpdateScanStatus
                m_ScanComm.ScanForDevices(USE_SECURE_COMM, (m_Mode <> ScanModes.Selected), ScanMacs, FoundBoxes)
                RemoveHandler m_ScanComm.ScanStatusChanged, AddressOf UpdateScanStatus
                SyncLock m_CommLock
                    m_ScanComm.Dispose()
                    m_ScanComm = Nothing
                End SyncLock
            End If

            If m_Token.IsCancellationRequested Then
                ErrorMsg = "The scan was stopped."
                Exit Function
            End If
            If FoundBoxes Is Nothing Then FoundBoxes = New Dictionary(Of String, dbBox)

            '--- Store the devices found ---
            dbAccess.Boxes_ResetAllJustScanned()
            Dim LoadList As List(Of dbBox) = PickBoxesToLoad(m_Mode, FoundBoxes, KnownBoxes, m_SelectedMacs)
            If LoadList.Count > 0 Then
                If Not dbAccess.Boxes_AddEdit(LoadList, False) Then
                    ErrorMsg = "The devices found could not be stored."
                    Exit Function
                End If
                m_ChangesMade = True
            End If

            '--- Mark the devices that did not answer ---
            For Each LostMac As String In PickLostMacs(m_Mode, FoundBoxes, KnownBoxes, m_SelectedMacs)
                If dbAccess.Boxes_SetScanState(LostMac, ScanStates.StateUnknown) Then m_ChangesMade = True
                SetItemStatus(KnownBoxes(LostMac), "No response.", FAIL_COLOR)
            Next

            '--- Load the files of the devices found ---
            For Each BoxRec As dbBox In LoadList
                SetItemStatus(BoxRec, "Found.", WORK_COLOR)
            Next
            For Each BoxRec As dbBox In LoadList
                If m_Token.IsCancellationRequested Then
                    SetItemStatus(BoxRec, "Stopped.", FAIL_COLOR)
                    Continue For
                End If

                If DeviceInfo.StateAllowsGettingFiles(BoxRec.ScanState) Then
                    UpdateMsgText("Loading " & BoxRec.IPAddr & "...", WORK_COLOR)
                    SetItemStatus(BoxRec, "Loading...", WORK_COLOR)
                    If LoadDeviceFiles(BoxRec, m_SecureTracker, m_Token.Token, Me, StatusMsg) = ScanStates.StateLoaded Then
                        LoadedMacs.Add(BoxRec.MacNum)
                        NumLoaded += 1
                        SetItemStatus(BoxRec, StatusMsg, GOOD_COLOR)
                    Else
                        SetItemStatus(BoxRec, StatusMsg, FAIL_COLOR)
                    End If
                Else
                    SetItemStatus(BoxRec, GetStateText(BoxRec.ScanState), FAIL_COLOR)
                End If
            Next
            PASS_TRACK.RemoveExtraPasswdNotUsed()

            '--- Checks that follow a scan ---
            If LoadedMacs.Count > 0 Then
                UpdateMsgText("Checking for conflicts...", WORK_COLOR)
                CheckForFailoverMatches(LoadedMacs, RemovedMacs)
                PerformFlagIPConflicts()
            End If

            If FoundBoxes.Count = 0 And m_Mode <> ScanModes.Prescanned Then
                ErrorMsg = "No devices were found."
            ElseIf LoadList.Count = 0 Then
                ErrorMsg = "No devices were found that need to be loaded."
            Else
                ErrorMsg = String.Format("{0} of {1} devices found were loaded.", NumLoaded, LoadList.Count)
                PerformScan = (NumLoaded = LoadList.Count)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' The list text for a device the scan cannot load in its state.
    ''' </summary>
    Private Shared Function GetStateText(ByVal ScanState As Integer) As String
        Select Case ScanState
            Case ScanStates.StateToolOld : Return "A newer version of this tool is required."
            Case ScanStates.StateFirmOld, ScanStates.StateNeedsFirmware : Return "A firmware update is required."
            Case ScanStates.StateShowOnly : Return "Found (display only)."
            Case ScanStates.StateIPConflict : Return "IP address conflict."
            Case ScanStates.StateBadPasswd, ScanStates.StateBadPasswdLocked : Return "Invalid password."
            Case Else : Return "The device cannot be loaded."
        End Select
    End Function

    Private Sub UpdateScanStatus(ByVal sender As Object, ByVal e As VoipComm.ScanEventArgs)
        Try
            UpdateMsgText(e.ScanStatus, WORK_COLOR)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub ScanComplete(ByVal ar As IAsyncResult)
        Dim Result As Boolean
        Dim ErrorMsg As String = ""

        Try
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformScanDelegate = CType(ar2.AsyncDelegate, PerformScanDelegate)
            Result = RetDelegate.EndInvoke(ErrorMsg, ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            SetEnvironmentDone(Result, ErrorMsg)
        End Try
    End Sub

    Private Sub SetEnvironmentDone(ByVal Result As Boolean, ByVal ErrorMsg As String)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), Result, ErrorMsg)
                Exit Sub
            End If

            Try
                If String.IsNullOrWhiteSpace(ErrorMsg) Then
                    ErrorMsg = If(Result, "The scan is complete.", "The scan could not be completed.")
                End If
                UpdateMsgText(ErrorMsg, If(Result, GOOD_COLOR, FAIL_COLOR))

                If m_ChangesMade Then
                    Dim AnyFound As Boolean
                    CheckForAllConflicts(Me, m_SkipShowConflicts, False, AnyFound)
                    CheckForSecurityWarning(Me, True, Nothing)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.Cursor = Cursors.Default
                cmdStop.Visible = False
                cmdClose.Enabled = True
                m_AreWorking = False
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
        Try
            If lblMsg.InvokeRequired Then
                lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), MsgText, MsgColor)
                Exit Sub
            End If
            lblMsg.ForeColor = MsgColor
            lblMsg.Text = MsgText
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Adds the device to the list, or sets its status when it is listed.
    ''' </summary>
    Private Sub SetItemStatus(ByVal BoxRec As dbBox, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)
        Try
            If lv1.InvokeRequired Then
                lv1.BeginInvoke(New SetItemStatusDelegate(AddressOf SetItemStatus), BoxRec, StatusText, StatusColor)
                Exit Sub
            End If

            Dim LvItem As ListViewItem
            If lv1.Items.ContainsKey(BoxRec.MacNum) Then
                LvItem = lv1.Items(BoxRec.MacNum)
            Else
                LvItem = New ListViewItem(If(Len(BoxRec.BoxName) = 0, BoxRec.MacNum, BoxRec.BoxName))
                LvItem.Name = BoxRec.MacNum
                LvItem.UseItemStyleForSubItems = False
                LvItem.SubItems.Add(BoxRec.MacNum)
                LvItem.SubItems.Add(If(DeviceSupport.IsDefinedAddress(BoxRec.IPAddr), BoxRec.IPAddr, ""))
                LvItem.SubItems.Add("")
                lv1.Items.Add(LvItem)
            End If
            LvItem.SubItems(chStatus.Index).Text = StatusText
            LvItem.SubItems(chStatus.Index).ForeColor = StatusColor
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

#End Region

End Class
