' Pushes new basic IP settings from IPData to one device and resets it, keeping the slow work off
' the GUI thread. Load prepares a cancellation token and a secure-comm tracker, then starts
' SynchNetwork through a delegate's BeginInvoke with SynchComplete as the callback. SynchNetwork
' first tries to reach the device by FTP, unless its current IP is a default one, to settle
' security and passwords, then sends the IP data over UDP and resets the device. SynchComplete
' reports the outcome, may wait for the reset, and calls SetEnvironmentDone, whose clearing of
' m_Deleg is what lets the form close. Every label or button change made from the worker is
' marshaled to the GUI thread through Invoke.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms

Friend Class frmNetworkSynch

    ''' <summary>
    ''' Must be set before the form loads, since the worker reads MacNum, DevType, CurrentIP, DHCP
    ''' and IPAddr from it.
    ''' </summary>
    Private m_IPData As VoipComm.IPDataItem
    ''' <summary>
    ''' Stays non-Nothing for as long as the worker runs, which is what FormClosing tests;
    ''' SynchComplete also needs it to call EndInvoke.
    ''' </summary>
    Private m_Deleg As SynchNetworkDelegate = Nothing
    ''' <summary>
    ''' Shared by Load and the worker thread, and disposed in FormClosed.
    ''' </summary>
    Private m_SecureTracker As clsSecureTracker = Nothing
    ''' <summary>
    ''' Cancelled by the Stop button; the worker polls IsCancellationRequested and also hands the
    ''' token to the FTP object.
    ''' </summary>
    Private m_Token As Threading.CancellationTokenSource = Nothing

    'This form is running within the GUI thread
    Private Sub frmNetworkSynch_Load(ByVal sender As Object, ByVal e As EventArgs) _
    Handles MyBase.Load
        ' Only fills the ByRef ErrorMsg slot of BeginInvoke; the real message is copied back
        ' through EndInvoke in SynchComplete.
        Dim Dummy As String = ""
        ' Stays Nothing if anything throws before BeginInvoke returns, and the Finally block
        ' relies on that.
        Dim ar As IAsyncResult = Nothing

        Try

            ' Stop shows while work runs and Close is hidden; SetEnvironmentDone swaps them back.
            cmdClose.Visible = False
            cmdStop.Visible = True
            ' The token has to exist before the worker starts, because cmdStop_Click and
            ' SynchNetwork both use it.
            Call InitCancelToken(m_Token)

            Me.Cursor = Cursors.WaitCursor
            Me.Icon = My.Resources.BoxGray
            Call UpdateMsgText("Preparing to synchronize network settings...",
                               WORK_COLOR)

            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True
            ' AskToUnsecure is set only when AutoSecureDown read False; if it already read True,
            ' AskToUnsecure keeps whatever value the tracker gave it.
            If (Not (m_SecureTracker.AutoSecureDown)) Then
                m_SecureTracker.AutoSecureDown = True
                m_SecureTracker.AskToUnsecure = True
            End If

            m_Deleg = New SynchNetworkDelegate(AddressOf SynchNetwork)
            ' SynchNetwork runs on a thread-pool thread and SynchComplete runs on that same thread
            ' when it ends, so Load returns at once and the form stays responsive.
            ar = m_Deleg.BeginInvoke(Dummy, AddressOf SynchComplete, Nothing)


        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        Finally
            ' With no async result the worker never started and SynchComplete will never run, so
            ' the UI has to be put back here or the form could not be closed.
            If (ar Is Nothing) Then
                'synch couldn't be horse-whipped at this time! ...or ever.
                Call UpdateMsgText("Synchronization could not be started at this " & _
                    "time.", FAIL_COLOR)
                Call SetEnvironmentDone()
            End If
        End Try

    End Sub

    Private Sub frmNetworkSynch_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) _
    Handles MyBase.FormClosing

        Try
            If (m_Deleg IsNot Nothing) Then
                ' Closing is refused while the worker runs, whatever the cause; only after
                ' SetEnvironmentDone clears m_Deleg can the form close.
                e.Cancel = True
            End If
        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        End Try
        
    End Sub

    Private Sub frmNetworkSynch_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) _
    Handles MyBase.FormClosed

        Try

            ' Safe to release here because closing was blocked until the worker had finished with
            ' the token and the tracker.
            If (m_Token IsNot Nothing) Then
                m_Token.Dispose()
                m_Token = Nothing
            End If

            If (m_SecureTracker IsNot Nothing) Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Public Property IPData() As VoipComm.IPDataItem
        Get
            Return m_IPData
        End Get
        Set(ByVal value As VoipComm.IPDataItem)
            m_IPData = value
        End Set
    End Property

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmdClose.Click

        Try

            Me.Close()

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles cmdStop.Click

        Try
            ' Cancel only signals; the worker notices at its next check or through the token
            ' inside the FTP call, so the button is disabled to block repeats.
            m_Token.Cancel()
            cmdStop.Enabled = False

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    'This method is called across threads, make it thread-safe
    Private Delegate Sub SetEnvironmentDoneDelegate()
    Private Sub SetEnvironmentDone()

        Try

            ' A call from the worker re-enters itself on the GUI thread through a blocking Invoke,
            ' so m_Deleg and the controls change only on the GUI thread.
            If (Me.InvokeRequired) Then
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone))
            Else
                'done with our thread
                m_Deleg = Nothing

                cmdClose.Visible = True
                cmdStop.Visible = False
                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    'This sub is running in the worker thread at this point, *NOT* the GUI thread
    Private Sub SynchComplete(ByVal ar As IAsyncResult)

        Dim ResStr As String
        Dim Success As Boolean
        Dim ErrorMsg As String = ""

        Try

            Try
                ' EndInvoke returns SynchNetwork's result and copies back its ByRef ErrorMsg. If
                ' it throws, Success stays False and ErrorMsg stays empty, so the generic failure
                ' text is shown.
                Success = m_Deleg.EndInvoke(ErrorMsg, ar)
            Catch ex As Exception
                'absorb exceptions to main thread
                Trace.WriteLine(ex.ToString)
            End Try

            If (Success) Then
                ResStr = "The basic network settings were sent and the " & _
                    "device is resetting."
                Call UpdateMsgText(ResStr, GOOD_COLOR)

                If (GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET)) Then
                    ' WaitForReset shows a modal dialog on the GUI thread, and this worker thread
                    ' blocks until it closes, so the Close button appears only after the wait.
                    Call WaitForReset()
                End If
            Else
                ' The worker's own message wins, for example the additional-password text when the
                ' password form was declined. A cancel leaves ErrorMsg empty, because it is
                ' cleared at the top of each contact pass, so the generic text is shown.
                If (Len(ErrorMsg) > 0) Then
                    ResStr = ErrorMsg
                Else
                    ResStr = "The basic network settings could not be " & _
                        "synchronized at this time."
                    ' The DHCP hint is added only with the generic text, never to a message from
                    ' the worker.
                    If (m_IPData.DHCP) Then
                        ResStr = ResStr & "  This method of synching to " & _
                            "DHCP might be unavailable on this device."
                    End If
                End If
                Call UpdateMsgText(ResStr, FAIL_COLOR)

            End If

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs on every path, exceptions included, so the buttons are restored and the form
            ' can close.
            Call SetEnvironmentDone()
        End Try

    End Sub

    'We want to run this part in cross-thread-land, since it can take quite a while.
    Private Delegate Function SynchNetworkDelegate(ByRef ErrorMsg As String) As Boolean
    ''' <summary>
    ''' Returns True only when SetDeviceIPData and ResetDevice both succeed. First it decides
    ''' through HaveReset whether sending is worthwhile, then it sends; ErrorMsg carries a message
    ''' back to SynchComplete.
    ''' </summary>
    Private Function SynchNetwork(ByRef ErrorMsg As String) As Boolean

        Dim ResStr As String
        Dim Success As Boolean

        Dim dbBox As VoipDataAccess.DataItems.dbBox = Nothing
        Dim netopts As VoipDataAccess.DataItems.dbNetOption = Nothing
        Dim opts As VoipShell.ShellOptions = Nothing
        Dim NewPasswds As List(Of clsPasswdItem) = Nothing
        Dim DoneMacs As HashSet(Of String) = Nothing

        Try

            Success = False
            ErrorMsg = ""

            Dim ReadyToSynch As Boolean = False
            Dim HaveReset As Boolean = False

            ResStr = "Getting current settings for the device..."
            Call UpdateMsgText(ResStr, WORK_COLOR)

            Dim BoxMac As String = m_IPData.MacNum
            Dim DevType As Integer = m_IPData.DevType
            Dim IPAddr As String = m_IPData.CurrentIP

            ' Password prompting and tracker items start fresh on each run.
            PASS_TRACK.StartPasswordPrompts()
            m_SecureTracker.ClearItems()

            opts = GetVoipShellOptions()

            'if we think the device is using the default values, don't bother pulling
            'everything down.  We'll optimize that later on if we can't contact
            'the device or save time.
            If (VoipDeviceInfo.DeviceInfo.HasDefaultIPAddr(IPAddr)) Then
                ' A device still on a default address skips the FTP contact phase and goes
                ' straight to the send.
                HaveReset = True
            Else

                'get settings we need
                If (Not dbAccess.NetOptions_GetOptions(netopts)) Then
                    ' With no stored network options, defaults are filled in so FTP setup still
                    ' has values.
                    netopts = New VoipDataAccess.DataItems.dbNetOption
                    Call InitDefaults(netopts)
                End If

                ' When the box record is missing, ErrorMsg is set and HaveReset stays False, so
                ' nothing is sent and the function returns False with that message.
                If (Not dbAccess.Boxes_GetItem(dbBox, BoxMac)) Then
                    'we have to synch with online box
                    ErrorMsg = "Unable to retrieve current settings.  " & _
                        "Synchronization cannot continue."
                Else

                    Dim PlatformTag As String = dbBox.PlatformTag
                    ' The box is registered with the tracker before GetSecureParams and
                    ' SetItemResult are asked about its MAC.
                    m_SecureTracker.AddItem(dbBox, True)
                    Dim DevVerObj As System.Version
                    ' A replaced box is contacted using its replacement version, not its own.
                    If (dbBox.WasReplaced) Then
                        DevVerObj = dbBox.GetReplaceVersion()
                    Else
                        DevVerObj = dbBox.GetVersion()
                    End If

                    'get the latest local files
                    Dim DevPath As String = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, BoxMac)
                    ' An empty path means the cache folder could not be made, which ends the run
                    ' with an error.
                    If (Len(DevPath) = 0) Then
                        'something went seriously wrong
                        ErrorMsg = "Unable to initialize local cache.  " & _
                            "Synchronization cannot continue."
                    Else

                        NewPasswds = New List(Of clsPasswdItem)
                        DoneMacs = New HashSet(Of String)

                        ' Contact is retried only after the user allows unsecure comm for this MAC
                        ' or supplies a password. Every other outcome ends the loop: cancel,
                        ' success, unsecure declined, a non-password failure, or the password form
                        ' declined.
                        Do Until (ReadyToSynch)

                            ' Clearing these each pass keeps a password message from an earlier
                            ' pass from outliving a later outcome.
                            ErrorMsg = ""
                            DoneMacs.Clear()

                            'try to contact device to get current IP settings
                            If (m_Token.IsCancellationRequested) Then
                                ReadyToSynch = True
                            Else
                                ResStr = "Attempting to contact device at IP Address " & _
                                    IPAddr
                                Call UpdateMsgText(ResStr, WORK_COLOR)

                                Dim bf As New clsBoxFTP(opts)

                                'get local ip
                                Dim LocalIP As Net.IPAddress = _
                                    clsNetInterface.GetLocalIPAddress()

                                ' Whether secure comm is required depends on the device type and
                                ' the box's platform tag.
                                Dim UseSecure As Boolean = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)
                                Dim sp As VoipShell.SecureParams = _
                                    m_SecureTracker.GetSecureParams(BoxMac, UseSecure)
                                Dim dp As New DeviceParams(BoxMac, IPAddr, DevType, DevVerObj)
                                ' The password list is rebuilt on each pass so passwords entered
                                ' in the form are tried on the retry.
                                NewPasswds = PASS_TRACK.GetPasswdsAsItems(DEVINFO(DevType).CommSettings.Passwd)

                                Call bf.Initialize(dp, sp, netopts, NewPasswds,
                                                    m_Token.Token, LocalIP)
                                Dim FtpRes As FTPResult = _
                                    bf.GetFilesForVerify(DevPath, True)

                                bf.Dispose()

                                If (FtpRes.Success) Then
                                    'good enough....
                                    ReadyToSynch = True
                                    HaveReset = True
                                    ' Records which password worked, default or not, for the
                                    ' password tracker.
                                    Call PASS_TRACK.SetPasswdUsed(FtpRes.PasswdWasDefault,
                                                                  FtpRes.PasswdUsed)
                                ElseIf (m_Token.IsCancellationRequested) Then
                                    ReadyToSynch = True
                                ElseIf (FtpRes.RequestUnsecure) Then
                                    ' The tracker receives the result before prompting; the loop
                                    ' repeats only if the returned set holds this MAC.
                                    Call m_SecureTracker.SetItemResult(BoxMac, FtpRes)
                                    DoneMacs = m_SecureTracker.PromptForUnsecure(True)
                                    If (Not (DoneMacs.Contains(BoxMac))) Then
                                        ReadyToSynch = True
                                    End If
                                Else

                                    ' Any failure other than a bad password still sets HaveReset,
                                    ' so the UDP send below is tried even though the device could
                                    ' not be verified.
                                    If (Not (FtpRes.BadPasswd)) Then
                                        'done
                                        ReadyToSynch = True
                                        HaveReset = True

                                    Else

                                        'need a passwd
                                        Call PASS_TRACK.RemoveExtraPasswdNotUsed()
                                        ResStr = "An additional password is required " &
                                            "to synchronize this device."
                                        Call UpdateMsgText(ResStr, FAIL_COLOR)
                                        ErrorMsg = ResStr

                                        ' False from the form ends the loop and keeps the password
                                        ' message as ErrorMsg; True runs another pass with the new
                                        ' passwords.
                                        If (Not (PASS_TRACK.ShowPasswordForm(
                                            False, True, 1, True, Me))) Then
                                            ReadyToSynch = True
                                        End If

                                    End If 'bad passwd

                                End If 'ftp success

                            End If 'token not cancelled

                        Loop 'ready to synch

                        ' Extra passwords that went unused are dropped once contact attempts are
                        ' over.
                        Call PASS_TRACK.RemoveExtraPasswdNotUsed()

                    End If 'dev path

                End If 'box lookup

            End If 'has default IP address

            ' HaveReset is True for a default address, an FTP success or a non-password failure; a
            ' cancel before this point skips the send.
            If (HaveReset) Then
                'try to send it
                If (Not m_Token.IsCancellationRequested) Then

                    ResStr = "Attempting to synchronize network settings..."
                    Call UpdateMsgText(ResStr, WORK_COLOR)

                    ' The same active key is used to build the UDP comm object and is passed to
                    ' each call on it.
                    Dim Passwd As String = dbAccess.EncryptComms_GetActiveKey(BoxMac)

                    Using comm As New VoipComm.clsUDPComm(Passwd)

                        'send it
                        If (comm.SetDeviceIPData(m_IPData, Passwd)) Then

                            ResStr = "Resetting the device..."
                            Call UpdateMsgText(ResStr, WORK_COLOR)

                            ' IPAddr still holds the address read from CurrentIP, not the newly
                            ' sent one.
                            If (comm.ResetDevice(BoxMac, DevType, IPAddr, Passwd, False)) Then

                                ' Success is fixed once the reset is accepted; the database
                                ' refresh that follows does not change the return value.
                                Success = True

                                'all reset, on to the closing
                                ResStr = "Finalizing changes..."
                                Call UpdateMsgText(ResStr, WORK_COLOR)

                                'Set default vol state
                                VOL_STATES.SetDoneCancel(BoxMac)

                                Dim UseDHCP As Boolean = m_IPData.DHCP
                                Dim UseIP As String = m_IPData.IPAddr

                                Dim HaveNewIP As Boolean = False
                                ' When the refresh records a new IP, this box's reset-required
                                ' flag is cleared, and the global flag too once no box needs a
                                ' reset.
                                If (dbAccess.Boxes_RefreshAfterIPSynch(
                                    BoxMac, UseDHCP, UseIP, HaveNewIP)) Then
                                    If (HaveNewIP) Then
                                        Call frmMaine.DefInstance.SetResetRequired(False, BoxMac)
                                        If (Not (dbAccess.Boxes_AnyRequireReset(False))) Then
                                            Call frmMaine.DefInstance.SetResetRequired(False, "")
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End Using
                End If
            End If

            Return Success

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
            ' An exception returns whatever Success held at that moment, so a failure after
            ' ResetDevice succeeded still returns True.
            Return Success
        End Try

    End Function

    'This is called cross thread
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, _
                                               ByVal MsgColor As Color)
    ''' <summary>
    ''' From the worker, Invoke runs this method again on lblMsg's thread and blocks until it
    ''' finishes; that second call takes the Else branch.
    ''' </summary>
    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As Drawing.Color)

        Try

            If (lblMsg.InvokeRequired) Then
                Me.lblMsg.Invoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), _
                                 New Object() {MsgText, MsgColor})
            Else
                lblMsg.ForeColor = MsgColor
                lblMsg.Text = MsgText
            End If

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    'Called cross thread
    Private Delegate Sub WaitForResetDelegate()
    Private Sub WaitForReset()

        Dim ResStr As String

        Try

            If (Me.InvokeRequired) Then
                ' The worker thread waits here until the modal reset dialog below has closed.
                Invoke(New WaitForResetDelegate(AddressOf WaitForReset))
            ElseIf (m_IPData IsNot Nothing) Then
                Dim bm As String = m_IPData.MacNum
                ' An empty MAC skips the wait, and the earlier status text stays.
                If (bm.Length > 0) Then
                    Dim MacColl As New HashSet(Of String)
                    MacColl.Add(bm)

                    Dim rw As New frmResetWait
                    rw.WaitMacs = MacColl
                    Call rw.ShowDialog(Me)

                    ' If the dialog did not report every wait complete, the "device is resetting"
                    ' message from SynchComplete is left in place.
                    If (rw.AllComplete) Then
                        ResStr = "Synchronization is complete and the device " & _
                                "was reset."
                        Call UpdateMsgText(ResStr, GOOD_COLOR)
                    End If

                    rw.Dispose()
                End If
            End If

        Catch ex As Exception
            'absorb exceptions to main thread
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

End Class
