Imports System.IO
Imports System.Net
Imports System.Runtime.Remoting.Messaging
Imports System.Threading

Imports VoipDataAccess.DataItems
Imports VoipShell

''' <summary>
''' Dialog that reads the device's time zone and zone list on a worker thread, then sets a chosen
''' zone the same way; completion callbacks run off the UI thread and marshal their GUI work back.
''' </summary>
Friend Class frmTimeZone


#Region "Local Constants"

    ' Size used to limit manual time zone entry length. 
    ' NOTE: This should be kept short to prevent any sort of buffer overrun.
    Const MANUAL_MAX_LENGTH As Integer = 50

    ' Value returned for time zone list item when manual time zone is selected.
    Const MANUAL_ZONE_VALUE As String = "MANUAL_TIME_ZONE"

#End Region


#Region "Local Data"

    ' Data used as parameters for this form.
    Private m_MacNum As String = ""

    ' Flag used in subsequent calls to the command shell log writer to keep adding to the current log file.
    Private m_LogAppend As Boolean = False

    ' Flag that keeps track of when this form is working (used to prevent closing of this form). 
    Private m_AreWorking As Boolean = False

    ' Scaler object to adjust graphics based on GUI screen scale factor. 
    Private m_Scaler As New GuiScaler

    ' Object used to track shell objects that are encrypted.
    Private m_SecureTracker As clsSecureTracker = Nothing

    ' Token used to cancel out of running processes.
    Private m_Token As CancellationTokenSource = Nothing

#End Region


#Region "Delegate Declarations"

    ' Delegate declarations to load list data on main UI thread.
    Private Delegate Function LoadTimeZonesDelegate(ByVal zParams As ZoneParams) As Boolean

    ' Delegate declarations for invoking via main UI thread.
    Private Delegate Function PerformCommandDelegate(ByVal CmdType As ZoneCommands,
                                                     ByRef zParams As ZoneParams) As Boolean
    Private Delegate Sub SetEnvironmentNormalDelegate()
    ' Delegate declarations to update GUI information on main UI thread.
    Private Delegate Sub UpdateStatusBarMsgDelegate(ByVal MsgText As String,
                                                    ByVal MsgColor As Drawing.Color)

#End Region


#Region "Local Enumerated Types"

    ' Enumerated types used to define the command to be implemented by the PerformCommand method.
    Private Enum ZoneCommands
        ''' <summary>
        ''' SetZone takes the next value, 2.
        ''' </summary>
        GetZone = 1
        SetZone
    End Enum

#End Region


#Region "Local Data Classes"

    ' Class used to as parameter for asynchronous Time Zone calls.
    Private Class ZoneParams

        ''' <summary>
        ''' Holds the zone read from the device for GetZone, or the zone to send for SetZone.
        ''' </summary>
        Public Property ZoneString As String
        ''' <summary>
        ''' Left Nothing when the device list could not be read; LoadTimeZones then uses the default
        ''' file.
        ''' </summary>
        Public Property ZoneList As List(Of String)

    End Class

#End Region


#Region " Scaling Method "

    ''' <summary>
    ''' Base scaling runs first so the scaler sees the new factor before SetupButtonImages picks the
    ''' small or large cancel image.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)

        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region


#Region "Form Methods"

    ''' <summary>
    ''' The token and secure tracker must exist before StartInitTimeZones, because PerformCommand
    ''' uses both right away on the worker thread.
    ''' </summary>
    Private Sub frmTimeZone_Load(sender As Object,
                                 e As EventArgs) _
                                 Handles MyBase.Load

        Try
            ' Initialize the cancellation token used to cancel out of running processes.
            InitCancelToken(m_Token)

            ' Create and initialize the secure tracker (which monitors active secure objects, and once completed, 
            ' ensures that they go through security pathways designed to gather data they need (passwords, etc.).
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)

            ' Set form icon.
            Icon = My.Resources.BoxGray

            ' Attempt to set up the current time zone and start other GUI initialization.
            StartInitTimeZones()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Blocks every close path while a shell operation runs, including Esc and the Close button,
    ''' which is the form's CancelButton with DialogResult Cancel.
    ''' </summary>
    Private Sub frmTimeZone_FormClosing(sender As Object,
                                        e As FormClosingEventArgs) _
                                        Handles MyBase.FormClosing

        Try
            ' If shell work is actively processing, don't try to close form.
            If m_AreWorking Then e.Cancel = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub frmTimeZone_FormClosed(sender As Object,
                                       e As FormClosedEventArgs) _
                                       Handles MyBase.FormClosed

        Try
            ' Dispose of used items.
            If (m_Token IsNot Nothing) Then
                m_Token.Dispose()
                m_Token = Nothing
            End If

            If (m_SecureTracker IsNot Nothing) Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Read by PerformCommand when Load starts the device query, so it has to be set before the
    ''' form is shown.
    ''' </summary>
    Public Property MacNum As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    Private Sub cmdCancel_Click(sender As Object,
                                e As EventArgs) _
                                Handles cmdCancel.Click

        Try
            ' Cancel all running processes.
            m_Token.Cancel()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(sender As Object, 
                               e As EventArgs) _
                               Handles cmdClose.Click

        Try
            If (Not m_AreWorking) Then Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Order matters: validate, then confirm, then start the async set; m_AreWorking blocks a
    ''' second start while one is running.
    ''' </summary>
    Private Sub cmdSetZone_Click(sender As Object,
                                 e As EventArgs) _
                                 Handles cmdSetZone.Click

        Dim ErrDisplay As String
        Dim IsManual As Boolean
        Dim outParams As ZoneParams
        Dim SetZoneDelegate As PerformCommandDelegate
        Dim OpAR As IAsyncResult = Nothing
        Dim TimeZoneString As String = String.Empty

        Try
            ' If already working, exit.
            If (m_AreWorking) Then Return

            ' Initialize state.
            ErrDisplay = String.Empty
            UpdateStatusBarMsg(String.Empty, WORK_COLOR)
            ' The manual item's value is only a marker, so it is swapped for the trimmed text box
            ' contents; list items are sent as they are.
            If (cboTimeZone.SelectedItem IsNot Nothing) Then
                TimeZoneString = DirectCast(cboTimeZone.SelectedItem, clsItemForStrList).ItemVal
                If (TimeZoneString = MANUAL_ZONE_VALUE) Then
                    IsManual = True
                    TimeZoneString = Trim(txtManual.Text)
                End If
            End If

            ' Validate entered data.
            If (String.IsNullOrWhiteSpace(TimeZoneString)) Then
                ErrDisplay = "A valid time zone is required."
                MsgBox(ErrDisplay, MsgBoxStyle.Exclamation, "Invalid Time Zone")
            ElseIf ((IsManual) AndAlso (Not AllTimeZoneChars(TimeZoneString))) Then
                ErrDisplay = "A valid time zone is required."
                MsgBox(ErrDisplay, MsgBoxStyle.Exclamation, "Invalid Time Zone")
            End If

            ' Send time zone set command (after warning user).
            If (String.IsNullOrWhiteSpace(ErrDisplay)) Then
                ErrDisplay = "The time zone on this device will be set to:" & vbNewLine & vbNewLine
                ErrDisplay &= TimeZoneString & vbNewLine & vbNewLine
                ErrDisplay &= "Do you want to continue?"
                ' Any answer but Yes returns before the GUI is locked, so nothing needs restoring.
                If (MsgBox(ErrDisplay, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo,
                           "Confirm Time Zone") <> MsgBoxResult.Yes) Then Return

                Try
                    ' Try to execute the time zone set command asynchronously.
                    SetEnvironmentActive()
                    UpdateStatusBarMsg("Attempting to set time zone...", WORK_COLOR)
                    SetZoneDelegate = AddressOf PerformCommand
                    outParams = New ZoneParams
                    outParams.ZoneString = TimeZoneString
                    ' PerformCommand runs on a thread pool thread, and SetTimeZoneComplete is
                    ' called on that thread when it ends.
                    OpAR = SetZoneDelegate.BeginInvoke(ZoneCommands.SetZone,
                                                       outParams,
                                                       AddressOf SetTimeZoneComplete,
                                                       Nothing)
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' The Async result will only be Nothing if the call was unsuccessful.
                    If (OpAR Is Nothing) Then
                        UpdateStatusBarMsg("The time zone could not be set.", FAIL_COLOR)
                        SetEnvironmentNormal()
                    End If
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cboTimeZone_SelectedIndexChanged(sender As Object, 
                                                 e As EventArgs) _
                                                 Handles cboTimeZone.SelectedIndexChanged

        Dim TimeZoneString As String = String.Empty

        Try
            ' Manual time zone indication needed...
            If (cboTimeZone.SelectedItem IsNot Nothing) Then
                TimeZoneString = DirectCast(cboTimeZone.SelectedItem, clsItemForStrList).ItemVal
            End If

            If (TimeZoneString = MANUAL_ZONE_VALUE) Then
                ' Show manual items.
                lblManual.Visible = True
                txtManual.Visible = True
            Else
                lblManual.Visible = False
                txtManual.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' A key is swallowed when the helper leaves CharHit at 0, and also on any exception. Paste
    ''' does not raise KeyPress, so the set handler checks again.
    ''' </summary>
    Private Sub txtManual_KeyPress(sender As Object,
                                   e As KeyPressEventArgs) _
                                   Handles txtManual.KeyPress

        Try
            ' Only allow valid characters for manual time zone entry.
            Dim CharHit As Integer = AscW(e.KeyChar)
            Allow_TimeZoneChars_Only(CharHit)
            If (CharHit = 0) Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. The read's result comes back through EndInvoke's ByRef argument,
    ''' so outParams can hold a zone even when the call returned False.
    ''' </summary>
    Private Sub GetTimeZoneSettingsComplete(ByVal ar As IAsyncResult)

        Dim NoErrYet As Boolean
        Dim outParams As ZoneParams = Nothing

        Try
            ' Initialize state.
            NoErrYet = True

            ' Return value from thread, then get result data.
            If Not DirectCast(DirectCast(ar, AsyncResult).AsyncDelegate,
                              PerformCommandDelegate).EndInvoke(outParams, ar) Then
                NoErrYet = False
            ElseIf (outParams Is Nothing) Then
                ' No result data; failure!
                NoErrYet = False
            ElseIf (String.IsNullOrWhiteSpace(outParams.ZoneString)) Then
                ' Invalid timezones...
                NoErrYet = False
            End If

        Catch ex As Exception
            NoErrYet = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Load data.
            If (Not LoadTimeZones(outParams)) Then NoErrYet = False

            ' Return to normal GUI functionality.
            If (NoErrYet) Then
                UpdateStatusBarMsg(String.Empty, WORK_COLOR)
            Else
                UpdateStatusBarMsg("Failed to obtain all time zone settings.", FAIL_COLOR)
            End If

            ' Return to normal GUI functionality.
            SetEnvironmentNormal()
        End Try

    End Sub

    ''' <summary>
    ''' Calls itself again through Invoke when on a worker thread; Invoke waits, so its Boolean
    ''' return reaches the caller.
    ''' </summary>
    Private Function LoadTimeZones(ByVal zParams As ZoneParams) As Boolean

        Dim ListIndex As Integer
        Dim NoErrYet As Boolean
        Dim TZ_Default As String
        Dim TZ_CurrentDev As String
        Dim TZ_Curr As String
        Dim DevDefaultIndex As Integer
        Dim TimeZoneListItems As List(Of String) = Nothing

        Try
            ' Initialize state.
            NoErrYet = True

            ' Set data on main UI thread, if needed.
            If (InvokeRequired) Then
                If Not Invoke(New LoadTimeZonesDelegate(AddressOf LoadTimeZones),
                              New Object() {zParams}) Then NoErrYet = False
            Else
                Try
                    ' Initialize state.
                    DevDefaultIndex = -1
                    TZ_CurrentDev = String.Empty

                    ' Initialize GUI items.
                    txtManual.Text = String.Empty
                    ' Limits both typed and pasted manual text to 50 characters.
                    txtManual.MaxLength = MANUAL_MAX_LENGTH
                    cboTimeZone.BeginUpdate()
                    cboTimeZone.Items.Clear()

                    If (zParams IsNot Nothing) Then
                        TZ_CurrentDev = zParams.ZoneString
                        ' An empty device list is treated like a missing one and falls back to the
                        ' default file.
                        If ((zParams.ZoneList IsNot Nothing) AndAlso (zParams.ZoneList.Count > 0)) Then _
                            TimeZoneListItems = zParams.ZoneList
                    End If

                    If (TimeZoneListItems Is Nothing) Then
                        ' Retrieve possible time zone configurations.
                        Dim TZ_Reader As New clsFileReader
                        TZ_Default = Path.Combine(VoipShared.PATH_APP, "Defaults", "TZ_List.ini")
                        If Not TZ_Reader.ReadTimeZoneList(TZ_Default, TimeZoneListItems) Then NoErrYet = False
                    End If

                    ' Load time zone choices (ensuring the default shows in the default section).
                    If (TimeZoneListItems IsNot Nothing) Then
                        For Each TZ_Curr In TimeZoneListItems
                            ListIndex = cboTimeZone.Items.Add(New clsItemForStrList(TZ_Curr, TZ_Curr))
                            ' The device zone is matched case sensitively; with duplicates in the
                            ' list, the last match is selected.
                            If ((Not String.IsNullOrWhiteSpace(TZ_CurrentDev)) AndAlso
                                (StrComp(TZ_CurrentDev, TZ_Curr, vbBinaryCompare) = 0)) Then
                                DevDefaultIndex = ListIndex
                            End If
                        Next
                    End If

                    ' Add the unique entry here.
                    ListIndex = cboTimeZone.Items.Add(New clsItemForStrList(MANUAL_ZONE_VALUE,
                                                                            "----- Manual Time Zone Entry -----"))

                    ' Check for manual entry.
                    If (DevDefaultIndex < 0 And Not String.IsNullOrWhiteSpace(TZ_CurrentDev)) Then
                        DevDefaultIndex = ListIndex
                        txtManual.Text = TZ_CurrentDev
                    End If

                Catch ex As Exception
                    NoErrYet = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    cboTimeZone.EndUpdate()
                    ' Set after EndUpdate and in Finally; this raises SelectedIndexChanged, which
                    ' shows the manual controls when the manual item is chosen.
                    cboTimeZone.SelectedIndex = DevDefaultIndex
                End Try
            End If

        Catch ex As Exception
            NoErrYet = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return NoErrYet

    End Function

    ''' <summary>
    ''' Runs on a worker thread. Returns True only when the command worked; for GetZone the list
    ''' read must work too. If the box is not found, it returns False without contacting the device.
    ''' </summary>
    Private Function PerformCommand(ByVal CmdType As ZoneCommands,
                                    ByRef zParams As ZoneParams) As Boolean

        Dim BoxType As Integer
        Dim CommLogName As String
        Dim CurrDataDir As String
        Dim CurrPasswd As String
        Dim CurrZone As String
        Dim GoodLogin As Boolean
        Dim IsSecure As Boolean
        Dim GotReply As Boolean
        Dim IPaddr As String
        Dim LocalIP As System.Net.IPAddress
        Dim PlatformTag As String
        Dim Reply As ShellResult
        Dim SecParams As SecureParams
        Dim ShellOps As ShellSettings
        Dim ZoneList As List(Of String)
        Dim oBox As dbBox = Nothing
        Dim oNetOps As dbNetOption = Nothing
        Dim SOption As ShellOptions = Nothing

        Try
            ' Initialize state.
            PerformCommand = False
            GotReply = False

            ' Initialize secure list.
            m_SecureTracker.ClearItems()

            ' Prepare to track passwords.
            PASS_TRACK.StartPasswordPrompts()

            ' Get shell options data from database.
            SOption = GetVoipShellOptions()

            ' Obtain data about the current VIP to be used.
            If (dbAccess.Boxes_GetItem(oBox, m_MacNum)) Then
                ' Add this instance to the Secure Object tracker (sets up for passwords).
                m_SecureTracker.AddItem(oBox, True)

                ' Using data from the box object for this particular VIP (IP address, device type, and tag)...
                IPaddr = oBox.IPAddr
                BoxType = oBox.DevType
                PlatformTag = oBox.PlatformTag

                ' Determine if secure comm is needed.
                IsSecure = DEVINFO(BoxType).AlwaysSecureComm(PlatformTag)
                CurrPasswd = DEVINFO(BoxType).CommSettings.Passwd

                ' Get Network options.
                If Not dbAccess.NetOptions_GetOptions(oNetOps) Then
                    oNetOps = New dbNetOption
                    InitDefaults(oNetOps)
                End If

                ' Get the log file path.
                CommLogName = String.Empty
                CurrDataDir = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, m_MacNum)
                If Not (String.IsNullOrWhiteSpace(CurrDataDir)) Then
                    CommLogName = Path.Combine(CurrDataDir, "timezone.log")
                End If

                ' Each pass opens a new shell. The loop ends on success, on cancel, on a failure
                ' that needs no new password, or when the user cancels the password prompt.
                Do While (Not GotReply) And (Not PerformCommand)
                    ' Initialize state.
                    Reply = Nothing
                    GoodLogin = False

                    If m_Token.IsCancellationRequested Then
                        ' Canceling.
                        GotReply = True
                    Else
                        ' Get access to the shell and file system.
                        LocalIP = clsNetInterface.GetLocalIPAddress()

                        SecParams = m_SecureTracker.GetSecureParams(MacNum, IsSecure)
                        ShellOps = New ShellSettings(SOption)
                        InitFromComm(ShellOps, DEVINFO(BoxType).CommSettings)
                        ShellOps.KeepOpen = True
                        ShellOps.IPAddr = IPaddr
                        ShellOps.Token = m_Token.Token
                        ShellOps.SecurityParams = SecParams
                        ShellOps.LocalIP = LocalIP
                        ShellOps.SetSecureTimeoutFromSecs(oNetOps.SSHConnectSeconds)
                        ShellOps.PasswdList = PASS_TRACK.GetPasswdsAsStrings(CurrPasswd)
                        ShellOps.AutoProcessing = (CmdType = ZoneCommands.GetZone)
                        ShellOps.BufferSize = 65536

                        ' Create the shell.
                        Using vShell As New CommandShell
                            ' Assign a log file.
                            vShell.SetLogFile(CommLogName, m_LogAppend)
                            ' Only the first shell in this form's life starts a new log; retries
                            ' and a later set append to it.
                            m_LogAppend = True

                            ' Execute the needed action.
                            Select Case CmdType
                                Case ZoneCommands.GetZone
                                    ' Try to retrieve the time zone settings.
                                    zParams = New ZoneParams
                                    ZoneList = Nothing
                                    CurrZone = String.Empty
                                    Reply = vShell.GetActiveTimeZone(ShellOps, CurrZone)
                                    If (Reply.Success) Then
                                        PerformCommand = True
                                        zParams.ZoneString = CurrZone
                                    End If
                                    ' Even when the zone read fails, the list is still fetched if
                                    ' the shell is ready, so the user can choose. A failed list
                                    ' read makes the result False even after a good zone read.
                                    If (Reply.Success Or vShell.ShellReady) Then
                                        ' Even if the zone fails, go ahead and get the time zone list.
                                        GotReply = True
                                        GoodLogin = True
                                        If (vShell.GetTimeZoneList(ShellOps, ZoneList).Success) Then
                                            zParams.ZoneList = ZoneList
                                        Else
                                            PerformCommand = False
                                        End If
                                    End If
                                Case ZoneCommands.SetZone
                                    ' Try to set the time zone.
                                    CurrZone = If(zParams Is Nothing, String.Empty, zParams.ZoneString)
                                    ' On failure GotReply stays False, so the password and secure
                                    ' handling below decides whether to try again.
                                    Reply = vShell.SetTimeZone(ShellOps, CurrZone)
                                    If (Reply.Success) Then
                                        PerformCommand = True
                                        GotReply = True
                                        GoodLogin = True
                                    End If
                                Case Else
                                    GotReply = True
                                    Reply = New ShellResult
                            End Select
                        End Using

                        ' Record this reply (keeping track of who needs to be unsecured).
                        m_SecureTracker.SetItemResult(m_MacNum, Reply)

                        ' Get a password if needed.
                        If (Not GotReply) Then
                            If m_Token.IsCancellationRequested Then
                                ' Canceling.
                                GotReply = True
                            ElseIf (m_SecureTracker.PromptForUnsecure.Count = 0) Then
                                ' Secure comm prompting done; check for password prompts.
                                If (Not Reply.BadPasswd) Then
                                    ' We can skip user prompts.
                                    GotReply = True
                                    GoodLogin = True
                                Else
                                    ' Remove the extra passwords.
                                    PASS_TRACK.RemoveExtraPasswdNotUsed()
                                    ' Get a password from the user.
                                    If Not PASS_TRACK.ShowPasswordForm(False, True, 1, True, Me) Then
                                        ' User canceled...
                                        GotReply = True
                                    End If
                                End If
                            End If
                        End If

                        If Reply.SecurityChanged Then frmMaine.DefInstance.RefreshSecureComm()
                        ' Records the password that worked. True means it matched the stored
                        ' device password.
                        If (GoodLogin) AndAlso (Reply.Connected And Not Reply.BadPasswd) AndAlso
                           (Not String.IsNullOrWhiteSpace(Reply.PasswdUsed)) Then
                            ' Good login, and user-passwd used is not empty.  
                            If (StrComp(Reply.PasswdUsed, CurrPasswd, vbBinaryCompare) = 0) Then
                                ' Used the current stored one.
                                PASS_TRACK.SetPasswdUsed(True, Reply.PasswdUsed)
                            Else
                                ' Used something else.
                                PASS_TRACK.SetPasswdUsed(False, Reply.PasswdUsed)
                            End If
                        End If
                    End If
                Loop

                ' Remove the extra passwords.
                PASS_TRACK.RemoveExtraPasswdNotUsed()

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Call this on the UI thread. m_AreWorking is set first so the close and re-entry guards work
    ''' while controls are locked.
    ''' </summary>
    Private Sub SetEnvironmentActive()

        Try
            m_AreWorking = True
            InitCancelToken(m_Token)
            GroupBox1.Enabled = False
            cmdCancel.Visible = True
            cmdClose.Enabled = False
            cmdSetZone.Enabled = False
            Me.Cursor = Cursors.WaitCursor
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called from worker callbacks; the synchronous Invoke brings the work back to the UI thread.
    ''' </summary>
    Private Sub SetEnvironmentNormal()

        Try
            ' Need to re-enable controls on main GUI thread.
            If (InvokeRequired) Then
                Invoke(New SetEnvironmentNormalDelegate(AddressOf SetEnvironmentNormal))
            Else
                Try
                    GroupBox1.Enabled = True
                    cmdClose.Enabled = True
                    cmdSetZone.Enabled = True
                    cmdCancel.Visible = False
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    Me.Cursor = Cursors.Default
                    ' Cleared in Finally so the form can still close if re-enabling a control
                    ' throws.
                    m_AreWorking = False
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. NoErrYet stays False if EndInvoke throws, so an exception shows
    ''' as a failed set.
    ''' </summary>
    Private Sub SetTimeZoneComplete(ByVal ar As IAsyncResult)

        Dim NoErrYet As Boolean
        Dim outParams As ZoneParams = Nothing

        Try
            ' Return value from thread.
            NoErrYet = DirectCast(DirectCast(ar, AsyncResult).AsyncDelegate, PerformCommandDelegate).EndInvoke(outParams, ar)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If NoErrYet Then
                UpdateStatusBarMsg("The time zone has been set.", GOOD_COLOR)
            Else
                UpdateStatusBarMsg("The time zone could not be set.", FAIL_COLOR)
            End If

            ' Return to normal GUI functionality.
            SetEnvironmentNormal()
        End Try

    End Sub

    Private Sub SetupButtonImages()
        Try
            If (m_Scaler.UseLargeImages) Then
                StatusStrip1.ImageScalingSize = New Size(32, 32)
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                StatusStrip1.ImageScalingSize = New Size(16, 16)
                cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the read has started, not when it is done; the result arrives in
    ''' GetTimeZoneSettingsComplete.
    ''' </summary>
    Private Function StartInitTimeZones() As Boolean

        Dim OpAR As IAsyncResult = Nothing
        Dim SetBeepDelegate As PerformCommandDelegate
        Dim TimeZoneData As ZoneParams

        Try
            ' Assign settings to the GUI.
            SetEnvironmentActive()
            UpdateStatusBarMsg("Checking device time zone settings...", WORK_COLOR)

            ' Try to retrieve data from the unit to see if we have a live connection.
            SetBeepDelegate = AddressOf PerformCommand
            ' Passed as Nothing; PerformCommand creates the params and hands them back through
            ' EndInvoke.
            TimeZoneData = Nothing
            OpAR = SetBeepDelegate.BeginInvoke(ZoneCommands.GetZone, TimeZoneData,
                                               AddressOf GetTimeZoneSettingsComplete, Nothing)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' If the read could not start, the combo is filled from the default file on this
            ' thread and the GUI is unlocked.
            If (OpAR Is Nothing) Then
                ' The asynchronous call could not be started.
                LoadTimeZones(Nothing)
                UpdateStatusBarMsg("Failed to obtain all time zone settings.", FAIL_COLOR)
                SetEnvironmentNormal()
            End If
        End Try
    End Function

    Private Sub UpdateStatusBarMsg(ByVal MsgText As String,
                                   ByVal MsgColor As Color)

        Try
            ' Make sure this invoke is done from the main GUI thread.
            If (Me.InvokeRequired) Then
                ' BeginInvoke does not block, so worker threads do not wait for the UI to update
                ' the status text.
                BeginInvoke(New UpdateStatusBarMsgDelegate(AddressOf UpdateStatusBarMsg),
                            New Object() {MsgText, MsgColor})
            Else
                StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(MsgText), " ", MsgText)
                StatusLabelMsg.ForeColor = MsgColor
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

End Class
