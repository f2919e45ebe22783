Imports VIP102BTool.modVIPTool
Imports VoipDataAccess
Imports VoipShell
Imports VoipDataAccess.DataItems
Imports Nortavio.LogWriters
Imports System.IO

Friend Class frmShutdown

    'Private vars
    Private m_MacNum As String = ""
    ''' <summary>
    ''' This is True from StartShutdown until SetEnvironmentDone. Both of those write it on the UI
    ''' thread. Close, Retry and FormClosing all check it.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    Private m_SecureTracker As clsSecureTracker = Nothing
    Private m_Token As Threading.CancellationTokenSource = Nothing

    ''' <summary>
    ''' These signatures must match PerformShutdown, UpdateMsgText and SetEnvironmentDone exactly,
    ''' or the BeginInvoke and Invoke calls fail.
    ''' </summary>
    Private Delegate Function PerformShutdownDelegate(ByRef ErrorMsg As String) As Boolean
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal Result As Boolean, ByVal ErrorMsg As String)

    '************************************************************************
    'Purpose:  Handle form loading.
    'Inputs:   sender and e - see Msdn.
    'Outputs:  None.
    Private Sub frmShutdown_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            'set up the secure communication tracker
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            Me.Icon = My.Resources.BoxGray
            StartShutdown()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Handle form close attempts.
    Private Sub frmShutdown_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If (m_AreWorking = True) Then
                ' Closing is refused while the worker runs. This covers the title-bar X and Alt+F4
                ' as well as the Close button.
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Handle form closed.
    Private Sub frmShutdown_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If (m_Token IsNot Nothing) Then
                ' FormClosed disposes objects the worker still uses. This relies on FormClosing
                ' refusing to close while m_AreWorking is True.
                m_Token.Dispose()
                m_Token = Nothing
            End If
            If (m_SecureTracker IsNot Nothing) Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Get/set the mac to download to.
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    '************************************************************************
    'Purpose:  Handle a click of the close button.
    Private Sub cmdClose_Click(sender As Object, e As System.EventArgs) Handles cmdClose.Click
        Try
            If (m_AreWorking = False) Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Handle a click of the retry button.
    Private Sub cmdRetry_Click(sender As Object, e As System.EventArgs) Handles cmdRetry.Click
        Try
            If (m_AreWorking = False) Then
                StartShutdown()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Handle a click of the stop button.
    Private Sub cmdStop_Click(sender As Object, e As System.EventArgs) Handles cmdStop.Click
        Try
            ' This only requests cancellation. The worker sees it at the top of the loop or after
            ' ShutdownDevice returns, and the shell also receives the token. StartShutdown enables
            ' Stop again.
            m_Token.Cancel()
            Me.cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Perform the actual shutdown.  This is the thread method.
    'Inputs:   ErrorMsg - on output, any error text here.
    'Outputs:  Returns True if shutdown successful and False if not.
    Private Function PerformShutdown(ByRef ErrorMsg As String) As Boolean

        Dim WorkStr As String
        Dim IPAddr As String
        Dim DevType As Integer
        Dim PlatformTag As String
        Dim LogDirPath As String
        Dim LogFilePath As String
        Dim ShutdownComplete As Boolean
        Dim AlwaysSecureComm As Boolean
        Dim AttemptSuccess As Boolean
        Dim CommWithPasswd As String
        Dim LocalIP As System.Net.IPAddress
        Dim SecParams As SecureParams
        Dim ShellSettings As ShellSettings
        Dim NetInfo As dbNetOption = Nothing
        Dim ShutBox As dbBox = Nothing
        Dim Options As VoipShell.ShellOptions = Nothing
        Dim ShtResult As ShellResult = Nothing

        Try

            ' This starts False, so an exception caught below returns failure with whatever
            ' ErrorMsg held at that point.
            PerformShutdown = False
            ErrorMsg = String.Empty
            ShutdownComplete = False

            'setup secure comm tracking
            m_SecureTracker.ClearItems()

            'Prepare for password prompts - keeps any previously found values from being used
            PASS_TRACK.StartPasswordPrompts()
            Options = GetVoipShellOptions()

            'Get the shutdown device first
            If (Not dbAccess.Boxes_GetItem(ShutBox, m_MacNum)) Then
                ErrorMsg = "Unable to retrieve device settings.  Shutdown cannot continue."
                Exit Function
            Else
                'Add like this so can compare against other devices
                m_SecureTracker.AddItem(ShutBox, True)
            End If
            IPAddr = ShutBox.IPAddr
            DevType = ShutBox.DevType
            PlatformTag = ShutBox.PlatformTag
            AlwaysSecureComm = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)
            CommWithPasswd = DEVINFO(DevType).CommSettings.Passwd

            'Must have net options
            If (Not dbAccess.NetOptions_GetOptions(NetInfo)) Then
                ' If no net options are stored, defaults are used, because SSHConnectSeconds is
                ' needed for the secure timeout.
                NetInfo = New dbNetOption
                InitDefaults(NetInfo)
            End If

            'The log file
            LogFilePath = String.Empty
            LogDirPath = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, m_MacNum)
            If (Not String.IsNullOrWhiteSpace(LogDirPath)) Then
                LogFilePath = Path.Combine(LogDirPath, "shutdown.log")
            End If

            'Now loop until success or user wants to stop
            Do While ((ShutdownComplete = False) And (PerformShutdown = False))

                ShtResult = Nothing
                AttemptSuccess = False
                ErrorMsg = String.Empty

                'Check for a cancel request
                If (m_Token.IsCancellationRequested = True) Then
                    ' ErrorMsg was cleared at the start of this pass, so a cancelled run reports
                    ' the generic "could not be shut down" text.
                    ShutdownComplete = True
                    Continue Do
                End If

                'Attempt a shutdown in different ways
                WorkStr = "Attempting to shut down the device..."
                UpdateMsgText(WorkStr, WORK_COLOR)

                'Local IP
                LocalIP = clsNetInterface.GetLocalIPAddress()

                'Secure communication parameters
                SecParams = m_SecureTracker.GetSecureParams(MacNum, AlwaysSecureComm)

                'Shell settings
                ShellSettings = New VoipShell.ShellSettings(Options)

                'device communication settings
                InitFromComm(ShellSettings, DEVINFO(DevType).CommSettings)

                'Additional shell settings
                ShellSettings.IPAddr = IPAddr
                ShellSettings.Token = m_Token.Token
                ShellSettings.SecurityParams = SecParams
                ShellSettings.LocalIP = LocalIP
                ShellSettings.SetSecureTimeoutFromSecs(NetInfo.SSHConnectSeconds)
                ' This is rebuilt on every pass, so a password entered at the prompt below is
                ' included in the next attempt.
                ShellSettings.PasswdList = PASS_TRACK.GetPasswdsAsStrings(CommWithPasswd)

                'Our shell writes to a log as well
                Dim ShtShell As New CommandShell()
                ShtShell.SetLogFile(LogFilePath, False)
                ShtResult = ShtShell.ShutdownDevice(ShellSettings)
                ShtShell.Dispose()
                m_SecureTracker.SetItemResult(m_MacNum, ShtResult)
                If (ShtResult.Success = True) Then
                    PerformShutdown = True
                    ShutdownComplete = True
                    AttemptSuccess = True

                ElseIf (m_Token.IsCancellationRequested = True) Then
                    ShutdownComplete = True

                ElseIf (m_SecureTracker.PromptForUnsecure().Count <> 0) Then
                    'Try again

                    'Bad password? If so need another 
                ElseIf (ShtResult.BadPasswd = True) Then
                    WorkStr = "An additional password is required to shut down the device."
                    UpdateMsgText(WorkStr, FAIL_COLOR)
                    ErrorMsg = WorkStr

                    'Get the password from the user
                    PASS_TRACK.RemoveExtraPasswdNotUsed()
                    If (Not PASS_TRACK.ShowPasswordForm(False, True, 1, True, Me)) Then
                        ShutdownComplete = True
                    End If

                Else
                    ' AttemptSuccess is True here but the return value stays False. The password
                    ' used is still recorded below, yet the shutdown is reported as failed.
                    ShutdownComplete = True
                    AttemptSuccess = True

                End If

                'Check if a database settings problem
                If (ShtResult.SecurityChanged = True) Then
                    frmMaine.DefInstance.RefreshSecureComm()
                End If

                If (AttemptSuccess = True) Then

                    'ALWAYS encrypted settings are always using the comm password
                    If (ShtResult.Connected = True And ShtResult.BadPasswd = False) Then
                        If (Not String.IsNullOrWhiteSpace(ShtResult.PasswdUsed)) Then
                            ' The comparison is binary (case-sensitive). The first argument is
                            ' True only when the password used equals the device type's comm
                            ' password.
                            If (StrComp(ShtResult.PasswdUsed, CommWithPasswd, CompareMethod.Binary) = 0) Then
                                PASS_TRACK.SetPasswdUsed(True, ShtResult.PasswdUsed)
                            Else
                                PASS_TRACK.SetPasswdUsed(False, ShtResult.PasswdUsed)
                            End If
                        End If
                    End If
                End If

            Loop

            'Clean up the password tracker
            PASS_TRACK.RemoveExtraPasswdNotUsed()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Function

    '************************************************************************
    'Purpose: Supports calling from another thread if necessary.  Updates the screen
    '         with error returns, etc.
    Private Sub SetEnvironmentDone(ByVal Result As Boolean, ByVal ErrorMsg As String)

        Try

            If (Me.InvokeRequired = True) Then
                ' This is reached from the completion callback on a worker thread. Invoke blocks
                ' until the UI thread has finished the update.
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), Result, ErrorMsg)
                Exit Sub
            End If

            Try

                Dim WorkStr As String
                If (Result = True) Then
                    WorkStr = "Shutdown in progress.  Please wait until the power and all lights are off before disconnecting or unplugging the device."
                    UpdateMsgText(WorkStr, GOOD_COLOR)
                    ' Stop is hidden on success, so Close moves to Stop's position (x = 225
                    ' instead of 270).
                    cmdClose.Left = cmdStop.Left
                    cmdClose.Visible = True
                    cmdRetry.Visible = False
                    cmdStop.Visible = False

                Else
                    If (String.IsNullOrWhiteSpace(ErrorMsg) = True) Then
                        WorkStr = "The device could not be shut down at this time."
                    Else
                        WorkStr = ErrorMsg
                    End If
                    UpdateMsgText(WorkStr, FAIL_COLOR)
                    cmdClose.Visible = True
                    cmdRetry.Visible = True
                    cmdStop.Visible = False

                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.Cursor = Cursors.Default
                ' This is cleared in Finally, so Close and Retry work again even if the UI update
                ' above throws.
                m_AreWorking = False
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Start the shutdown.
    'Inputs:   None.
    'Outputs:  Returns true if started successfully.
    Private Function StartShutdown() As Boolean

        Dim ErrorMsg As String = ""
        Dim ar As IAsyncResult = Nothing

        Try

            m_AreWorking = True
            Me.cmdStop.Enabled = True
            Me.cmdStop.Visible = True
            Me.cmdClose.Visible = False
            Me.cmdRetry.Visible = False
            ' This must run before BeginInvoke. The worker checks m_Token on its first pass, and a
            ' Stop from an earlier attempt cancelled it.
            InitCancelToken(m_Token)
            Me.Cursor = Cursors.WaitCursor

            'Kick off a thread to do the actual shutdown
            UpdateMsgText("Attempting to shut down the device...", WORK_COLOR)
            Dim EnvironmentDelegate As New PerformShutdownDelegate(AddressOf PerformShutdown)
            ' BeginInvoke runs PerformShutdown on a thread-pool thread, and ShutdownComplete runs
            ' there when it finishes. The ByRef ErrorMsg passed here is not updated. The error
            ' text only comes back through EndInvoke.
            ar = EnvironmentDelegate.BeginInvoke(ErrorMsg, AddressOf ShutdownComplete, Nothing)

            StartShutdown = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            StartShutdown = False
        Finally

            ' If ar is Nothing, BeginInvoke never ran and no completion callback will arrive. This
            ' call is then the only thing that resets the cursor, the buttons and m_AreWorking.
            If (ar Is Nothing) Then
                'We hit an error before starting the environment
                ErrorMsg = "Shutdown could not be started at this time."
                SetEnvironmentDone(False, ErrorMsg)
            End If

        End Try

    End Function

    '************************************************************************
    'Purpose: Supports calling from another thread if necessary.
    'Inputs:  MsgText - text to set to msgtext
    '         MsgColor - color to set
    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)

        Try

            If (Me.lblMsg.InvokeRequired = True) Then
                ' BeginInvoke does not block, so the worker never waits on the UI thread to show
                ' progress.
                Me.lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), MsgText, MsgColor)
                Exit Sub
            End If

            lblMsg.ForeColor = MsgColor
            lblMsg.Text = MsgText

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '************************************************************************
    'Purpose:  Completion method for the environment preparation.  Note
    '          that we must call EndInvoke even if we do not handle the Execution
    '          outcome.
    'Inputs:   ar - handle to the async results
    Private Sub ShutdownComplete(ByVal ar As IAsyncResult)

        Dim Result As Boolean
        Dim ErrorMsg As String = ""
        Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult
        Dim RetDelegate As PerformShutdownDelegate

        Try

            'Call End Invoke and return the outcome
            ar2 = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            RetDelegate = CType(ar2.AsyncDelegate, PerformShutdownDelegate)
            ' EndInvoke must be called for every BeginInvoke. It also copies back the ByRef
            ' ErrorMsg. If it throws, Result stays False and ErrorMsg stays empty, so the generic
            ' failure text is shown.
            Result = RetDelegate.EndInvoke(ErrorMsg, ar)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' This runs in Finally so that the buttons are restored and m_AreWorking is cleared
            ' even when EndInvoke fails. Without it the dialog could never be closed.
            SetEnvironmentDone(Result, ErrorMsg)
        End Try
    End Sub

End Class
