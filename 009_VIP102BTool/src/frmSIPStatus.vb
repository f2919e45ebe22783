' Fetches one channel's SIP registration status from a device on a background thread and shows it
' in a rich text box, one comma-separated entry per line. Load sets up the cancellation token and
' secure tracker, labels the form and starts a fetch. StartRefreshStatus puts the form in a busy
' state and runs RefreshStatus asynchronously through a delegate; RefreshComplete collects its
' result and error text, and SetEnvironmentDone restores the idle state. m_AreWorking is shared
' between the threads and blocks Close and Refresh while set. Each UI update from the worker
' checks InvokeRequired first.
Imports System.Threading
Imports VIP102BTool.modVIPTool
Imports VIP102BTool.modDefaultVIP
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipShell

Friend Class frmSIPStatus

    ''' <summary>
    ''' Used for the database lookup, the local data folder and the device parameters; it must be
    ''' set through MacNum before Load runs, because Load reads it.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' Zero-based channel index; the label shows it plus one, so 0 appears as "SIP Identity 1". The
    ''' same index picks the status file to fetch and to read back.
    ''' </summary>
    Private m_ChannelNum As Integer

    ''' <summary>
    ''' True from StartRefreshStatus until the Finally in SetEnvironmentDone; cmdClose, FormClosing
    ''' and cmdRefresh all check it.
    ''' </summary>
    Private m_AreWorking As Boolean = False

    Private m_SecureTracker As clsSecureTracker = Nothing

    ''' <summary>
    ''' StartRefreshStatus replaces this through InitCancelToken before each run, because a
    ''' cancelled token stays cancelled.
    ''' </summary>
    Private m_Token As CancellationTokenSource = Nothing

    Private Sub frmSIPStatus_Load(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles Me.Load
        Try
            Call InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            Me.Icon = My.Resources.BoxGray
            Call InitChannelLabel()
            ' The first fetch starts at once, so the form opens in the busy state.
            Call StartRefreshStatus()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmSIPStatus_FormClosing(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Closing is refused while a fetch runs, so the callbacks never reach a closed form;
            ' the user must press Stop and wait for the run to end.
            If (m_AreWorking = True) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmSIPStatus_FormClosed(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' A close only gets here once m_AreWorking is false, so the worker is no longer using
            ' the token or the tracker when they are disposed.
            If (m_Token IsNot Nothing) Then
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

    Public Property MacNum() As String
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
        Get
            MacNum = m_MacNum
        End Get
    End Property

    Public Property ChannelNum() As Integer
        Set(ByVal Value As Integer)
            m_ChannelNum = Value
        End Set
        Get
            ChannelNum = m_ChannelNum
        End Get
    End Property

    Private Sub cmdClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            If (m_AreWorking = False) Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles cmdRefresh.Click

        Try
            If (m_AreWorking = False) Then
                Call StartRefreshStatus()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles cmdStop.Click
        Try
            ' This only requests cancellation. The worker checks the token at the top of each
            ' retry pass and after a failed fetch, and it also passes the token to the shell. Stop
            ' stays disabled until the next StartRefreshStatus.
            m_Token.Cancel()
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Delegate Function DisplayStatusStringDelgate(ByVal StatusInfo As String) As Boolean
    ''' <summary>
    ''' If called off the UI thread, it re-invokes itself on rtb1's thread. It then writes each
    ''' trimmed comma-separated piece on its own line, so "Reg: OK, Expires 3600" becomes two lines.
    ''' Blank input clears the box. It returns False only when an exception is caught.
    ''' </summary>
    Private Function DisplayStatusString(ByVal StatusInfo As String) As Boolean

        Dim arrString() As String
        Dim scur As String
        Dim sb As System.Text.StringBuilder

        Try
            If Me.rtb1.InvokeRequired = True Then
                ' Invoke blocks the worker until the text is set, so the Boolean it returns is the
                ' real result.
                Return CBool(rtb1.Invoke( _
                    New DisplayStatusStringDelgate(AddressOf DisplayStatusString), _
                    New Object() {StatusInfo}))
            Else

                If String.IsNullOrWhiteSpace(StatusInfo) = True Then
                    rtb1.Text = String.Empty
                    Return True
                End If

                arrString = Split(StatusInfo, ",")
                sb = New System.Text.StringBuilder(1000)

                If arrString IsNot Nothing AndAlso arrString.Length > 0 Then
                    For Each scur In arrString
                        scur = Trim(scur)
                        sb.Append(scur)
                        ' Every piece gets a newline after it, including the last one.
                        sb.Append(ControlChars.NewLine)
                    Next
                End If

                rtb1.Text = sb.ToString()

                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Private Sub InitChannelLabel()
        Try
            Dim sDesc As String = dbAccess.Boxes_GetName(m_MacNum)
            ' If the database has no name for the device, the label shows its MAC string.
            If (String.IsNullOrWhiteSpace(sDesc)) Then
                sDesc = m_MacNum
            End If

            lblChannel.Text = String.Format("{0} : SIP Identity {1}", sDesc, m_ChannelNum + 1)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread through BeginInvoke. It returns True only after the file is
    ''' fetched, read and displayed. After a cancel, an exception or a failed PromptForUnsecure
    ''' pass, ErrorMsg can be left empty, and RefreshComplete then shows a generic message.
    ''' </summary>
    Private Function RefreshStatus(ByRef ErrorMsg As String) As Boolean

        Dim Abort As Boolean = False
        Dim GettingStatus As Boolean = False
        Dim MacStr As String
        Dim IPAddrStr As String
        Dim DevType As Integer
        Dim PlatformTag As String
        Dim dbGood As Boolean
        Dim Errmsg As String
        Dim WorkDir As String
        Dim UseSecureComm As Boolean
        Dim DevVersion As System.Version
        Dim BoxDef As dbBox = Nothing
        Dim dbNetOpt As dbNetOption = Nothing
        Dim ShellOpts As ShellOptions = Nothing
        Dim ProxyAddr As String
        Dim statusStr As String
        Dim DevParms As DeviceParams
        Dim FTPRes As FTPResult
        Dim SecParms As SecureParams
        Dim LocalIP As System.Net.IPAddress
        Dim PasswdList As List(Of clsPasswdItem) = Nothing

        Try
            RefreshStatus = False
            ErrorMsg = ""
            dbGood = False
            Abort = False
            GettingStatus = False

            Call UpdateStatusBar("Preparing to obtain SIP Status...", WORK_COLOR)

            ' Clears the tracker's items and restarts password prompting, so nothing from an
            ' earlier run carries over.
            Call m_SecureTracker.ClearItems()

            PASS_TRACK.StartPasswordPrompts()

            ShellOpts = GetVoipShellOptions()

            'get the database info
            dbGood = dbAccess.Boxes_GetItem(BoxDef, m_MacNum)
            If (dbGood = False) Then
                ErrorMsg = "Unable to retrieve device settings.  Status cannot be obtained."
                Return False
            Else
                Call m_SecureTracker.AddItem(BoxDef, True)
                MacStr = m_MacNum
                IPAddrStr = BoxDef.IPAddr
                DevType = BoxDef.DevType
                PlatformTag = BoxDef.PlatformTag
                If (BoxDef.WasReplaced = True) Then
                    ' For a replaced device, the replacement's version is the one sent to the
                    ' shell.
                    DevVersion = BoxDef.GetReplaceVersion()
                Else
                    DevVersion = BoxDef.GetVersion()
                End If


                'get the network options
                If (dbAccess.NetOptions_GetOptions(dbNetOpt) = False) Then
                    ' Missing network options fall back to defaults instead of ending the run.
                    dbNetOpt = New dbNetOption()
                    Call InitDefaults(dbNetOpt)
                End If

                'we need to make certain the local path exists so we can store results here
                WorkDir = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, m_MacNum)
                If (String.IsNullOrWhiteSpace(WorkDir) = True) Then
                    ErrorMsg = "Unable to initialize local cache.  Status cannot be obtained."
                    Return False
                End If

                ' Each pass builds a new shell and reloads the secure parameters and the password
                ' list, so answers given in the prompts below are used on the next attempt.
                While (GettingStatus = False AndAlso Abort = False)

                    ErrorMsg = ""

                    If (m_Token.IsCancellationRequested) Then
                        Abort = True
                    Else

                        Call UpdateStatusBar("Attempting to obtain SIP Status...", WORK_COLOR)

                        'create the shell class
                        Dim shell As clsBoxFTP
                        shell = New clsBoxFTP(ShellOpts)

                        LocalIP = clsNetInterface.GetLocalIPAddress()
                        ProxyAddr = ""

                        UseSecureComm = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)
                        SecParms = m_SecureTracker.GetSecureParams(m_MacNum, UseSecureComm)

                        DevParms = New DeviceParams(m_MacNum, IPAddrStr, DevType, DevVersion)

                        PasswdList = PASS_TRACK.GetPasswdsAsItems(DEVINFO(DevType).CommSettings.Passwd)

                        Call shell.Initialize(DevParms, SecParms, dbNetOpt, PasswdList, m_Token.Token, LocalIP)
                        ' The result goes to the tracker before the shell is disposed, so the
                        ' tracker sees every attempt.
                        FTPRes = shell.GetSIPRegStatusFile(WorkDir, m_ChannelNum)
                        Call m_SecureTracker.SetItemResult(m_MacNum, FTPRes)
                        Call shell.Dispose()

                        ' Success sets both flags: the loop ends and the read step runs. Setting
                        ' Abort alone ends the loop without reading.
                        If (FTPRes.Success = True) Then
                            Abort = True
                            GettingStatus = True
                            Call PASS_TRACK.SetPasswdUsed(FTPRes.PasswdWasDefault, FTPRes.PasswdUsed)
                        Else
                            If (m_Token.IsCancellationRequested = True) Then
                                Abort = True
                            Else
                                ' If the returned set is not empty, neither flag is set and the
                                ' loop tries again.
                                Dim failedDevs As HashSet(Of String) = m_SecureTracker.PromptForUnsecure()
                                If (failedDevs.Count = 0) Then
                                    ' A failure that is not a bad password ends the run with an
                                    ' error. A bad password asks for one more password and
                                    ' retries, unless the password form returns False.
                                    If (FTPRes.BadPasswd = False) Then
                                        Abort = True
                                        ErrorMsg = "Unable to retrieve the SIP Status from the device."
                                        If (FTPRes.WasVerified = True) Then
                                            Call PASS_TRACK.SetPasswdUsed(FTPRes.PasswdWasDefault, FTPRes.PasswdUsed)
                                        End If
                                    Else
                                        statusStr = "An additional password is required to obtain the SIP Status."
                                        Call UpdateStatusBar(statusStr, FAIL_COLOR)
                                        ErrorMsg = statusStr
                                        Call PASS_TRACK.RemoveExtraPasswdNotUsed()
                                        If (PASS_TRACK.ShowPasswordForm(False, True, 1, True, Me) = False) Then
                                            Abort = True
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' This runs after every attempt, whether it succeeded or failed.
                        If (FTPRes.SecurityChanged = True) Then
                            frmMaine.DefInstance.RefreshSecureComm()
                        End If

                    End If
                End While

                ' Runs however the loop ended: success, cancellation or error.
                Call PASS_TRACK.RemoveExtraPasswdNotUsed()

                If (GettingStatus = True) Then

                    Dim freader As clsFileReader = New clsFileReader()
                    Dim sResults As String = String.Empty

                    Call UpdateStatusBar("Analyzing the status information...", WORK_COLOR)

                    ' Reads the file for the same channel from WorkDir, and the display result
                    ' becomes this method's return value. A read failure leaves the return value
                    ' False.
                    If (freader.ReadSIPRegStatusFile(WorkDir, m_ChannelNum, sResults) = True) Then
                        RefreshStatus = DisplayStatusString(sResults)
                    Else
                        ErrorMsg = "Unable to process the returned status information."
                    End If
                End If

            End If
        Catch ex As Exception
            ' A caught exception leaves the result False, and ErrorMsg keeps its last value, which
            ' may be empty.
            Trace.WriteLine(ex.ToString())
        End Try

    End Function

    Private Delegate Function RefreshStatusDelegate(ByRef ErrorMsg As String) As Boolean

    ''' <summary>
    ''' Runs on a worker thread when RefreshStatus finishes. EndInvoke returns the Boolean and
    ''' copies the ByRef ErrorMsg into ErrStr. If EndInvoke throws, Workres stays False and ErrStr
    ''' stays empty, so the generic message is shown.
    ''' </summary>
    Private Sub RefreshComplete(ByVal ar As IAsyncResult)

        Dim Workres As Boolean
        Dim ErrStr As String = ""
        Dim ErrUser As String

        Try

            Try
                Workres = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                RefreshStatusDelegate).EndInvoke(ErrStr, ar)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try

            If (Workres = True) Then
                Call UpdateStatusBar("", GOOD_COLOR)
            Else
                If (String.IsNullOrWhiteSpace(ErrStr) = True) Then
                    ErrUser = "SIP Status could not be obtained at this time."
                Else
                    ErrUser = ErrStr
                End If
                Call UpdateStatusBar(ErrUser, FAIL_COLOR)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' The Finally ensures the form always leaves the busy state, even if reporting the
            ' result fails.
            Call SetEnvironmentDone()
        End Try
    End Sub

    Private Delegate Sub SetEnvironmentDoneDelegate()
    ''' <summary>
    ''' Runs itself again on the UI thread with a blocking Invoke, so controls are only changed on
    ''' the thread that owns them.
    ''' </summary>
    Private Sub SetEnvironmentDone()
        Try
            If (Me.InvokeRequired = True) Then
                Call Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone))
            Else
                Try
                    cmdStop.Visible = False
                    cmdRefresh.Visible = True
                    rtb1.Cursor = Cursors.Default
                    Me.Cursor = Cursors.Default
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString())
                Finally
                    ' The flag is cleared in Finally, so a failure while restoring the controls
                    ' still unlocks Close and Refresh.
                    m_AreWorking = False
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The busy state is set on the UI thread before the background call starts, so the guards
    ''' apply for the whole run.
    ''' </summary>
    Private Function StartRefreshStatus() As Boolean
        Dim ErrorMsg As String = ""
        Dim art As IAsyncResult = Nothing

        Try
            m_AreWorking = True
            cmdStop.Enabled = True
            cmdStop.Visible = True
            cmdRefresh.Visible = False
            Call InitCancelToken(m_Token)
            Me.Cursor = Cursors.WaitCursor
            rtb1.Cursor = Cursors.WaitCursor
            Call UpdateStatusBar("Preparing to obtain SIP Status...", WORK_COLOR)

            Dim del As RefreshStatusDelegate
            del = AddressOf RefreshStatus
            ' The ErrorMsg passed here is not updated. The worker's message comes back through
            ' EndInvoke in RefreshComplete.
            art = del.BeginInvoke(ErrorMsg, New AsyncCallback(AddressOf RefreshComplete), Nothing)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' If BeginInvoke did not return, RefreshComplete will never run, so the busy state is
            ' undone here.
            If (art Is Nothing) Then
                Call UpdateStatusBar("SIP Status download could not be initialized.", FAIL_COLOR)
                Call SetEnvironmentDone()
            End If
        End Try
    End Function

    Private Delegate Sub UpdateStatusBarDelegate(ByVal msgStr As String, _
                                                 ByVal msgColor As System.Drawing.Color)
    Private Sub UpdateStatusBar(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
        Try
            If StatusStrip1.InvokeRequired Then
                ' BeginInvoke posts the update without making the worker wait for the UI thread.
                Call StatusStrip1.BeginInvoke(New UpdateStatusBarDelegate(AddressOf UpdateStatusBar), _
                                              msgStr, msgColor)
            Else
                StatusLabelMsg.ForeColor = msgColor
                ' An empty or blank message, such as the one sent on success, is shown as a single
                ' space.
                StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr) = True, " ", msgStr)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

End Class
