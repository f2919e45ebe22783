' Runs a background detection of the serial cards in one device (keyed by MacNum) and saves the
' detected card types to the database. StartDetection puts the form into a working state and
' starts DetectCards on a thread-pool thread through an asynchronous delegate call. DetectComplete
' collects the result on that worker thread and passes it to SetEnvironmentDone, which moves back
' to the UI thread to close the form or offer Retry. m_AreWorking is shared across both threads
' and blocks Close and Retry while a run is active. m_Token lets Stop end the FTP retry loop.
Imports System.Threading
Imports System.Runtime.Remoting.Messaging
Imports VoipDataAccess.DataItems
Imports VoipShell

Friend Class frmSerialDetect
    Private Delegate Sub UpdateMsgTextDelegate (ByVal MsgText As String, ByVal MsgColor As Color)
    Private Delegate Sub SetEnvironmentDoneDelegate (ByVal CloseForm As Boolean)

    Private Delegate Function DetectCardsDelegate (ByRef ErrorMsg As String) As Boolean

    ''' <summary>
    ''' Key for the database lookup, the local cache directory and the secure-comm tracker entries;
    ''' must be set before the form loads, because Load starts detection at once.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' True from StartDetection until SetEnvironmentDone runs on the UI thread; FormClosing, Close
    ''' and Retry all test it so the form cannot close or start a second run while DetectCards is
    ''' still working.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    Private m_SecureTracker As clsSecureTracker = Nothing
    ''' <summary>
    ''' Passed to InitCancelToken on load and on each StartDetection, cancelled by Stop, and checked
    ''' between FTP attempts as well as handed to the FTP object.
    ''' </summary>
    Private m_Token As CancellationTokenSource = Nothing

    Private Sub frmSerialDetect_Load (ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            Me.Icon = My.Resources.BoxGray
            StartDetection()

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Refusing the close while working keeps the token and tracker alive for the worker thread;
    ''' they are only disposed in FormClosed.
    ''' </summary>
    Private Sub frmSerialDetect_FormClosing (ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If (m_AreWorking) Then
                e.Cancel = True
            End If

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
        End Try
    End Sub
    Private Sub frmSerialDetect_FormClosed (ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            If (m_Token IsNot Nothing) Then
                m_Token.Dispose()
                m_Token = Nothing
            End If

            If (m_SecureTracker IsNot Nothing) Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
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

    Private Sub cmdClose_Click (ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            If (Not m_AreWorking) Then
                Me.Close()
            End If

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
        End Try
    End Sub
    Private Sub cmdRetry_Click (ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRetry.Click
        Try
            If (Not m_AreWorking) Then
                StartDetection()
            End If

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Only requests cancellation; the form stays in the working state until DetectCards notices
    ''' the token and DetectComplete runs. Disabling the button stops repeated requests.
    ''' </summary>
    Private Sub cmdStop_Click (ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        Try
            m_Token.Cancel()
            cmdStop.Enabled = False

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. Returns True only when card types were read from the device and
    ''' committed. On failure ErrorMsg carries the reason; it is empty after a cancel or when no
    ''' cards were found, and DetectComplete then shows its generic message.
    ''' </summary>
    Private Function DetectCards (ByRef ErrorMsg As String) As Boolean
        Dim recBox As dbBox = Nothing
        Dim recOptions As dbNetOption = Nothing
        Dim ShellOpts As ShellOptions = Nothing
        Dim PasswdList As List(Of clsPasswdItem) = Nothing

        Dim NewSerials As List(Of Integer) = Nothing
        Dim TranNum As String = ""
        Try
            DetectCards = False
            ErrorMsg = ""

            Dim WasSuccess As Boolean = False
            Dim WasDone As Boolean = False

            Dim StatusMsg As String = "Getting current settings for the device..."
            UpdateMsgText(StatusMsg, WORK_COLOR)

            ' Resets tracker and password-prompt state at the start of each run, including runs
            ' started by Retry.
            m_SecureTracker.ClearItems()
            PASS_TRACK.StartPasswordPrompts()
            ShellOpts = GetVoipShellOptions()

            If (Not dbAccess.Boxes_GetItem(recBox, m_MacNum)) Then
                ErrorMsg = "Unable to retrieve current settings.  Detection cannot continue."
                Exit Try

            Else
                m_SecureTracker.AddItem(recBox, True)

                Dim IPAddr As String
                Dim DevType As Integer
                Dim PlatformTag As String
                Dim Channels As Integer
                Dim Version As Version

                IPAddr = recBox.IPAddr
                DevType = recBox.DevType
                PlatformTag = recBox.PlatformTag
                Channels = recBox.Channels

                If (recBox.WasReplaced) Then
                    Version = recBox.GetReplaceVersion()
                Else
                    Version = recBox.GetVersion()
                End If

                ' Missing stored network options fall back to defaults instead of stopping
                ' detection.
                If (Not dbAccess.NetOptions_GetOptions(recOptions)) Then
                    recOptions = New dbNetOption()
                    InitDefaults(recOptions)
                End If

                Dim BoxDirectory As String
                ' The FTP download writes into this directory and the file reader later parses it;
                ' an empty result means it could not be prepared.
                BoxDirectory = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, m_MacNum)
                If (Len(BoxDirectory) = 0) Then
                    ErrorMsg = "Unable to initialize local cache.  Detection cannot continue."
                    Exit Try
                End If

                ' Each pass builds a new FTP session. The loop ends on success, cancellation, a
                ' failure that is not a bad password, or a declined password prompt. It repeats
                ' when PromptForUnsecure returns items or when the user enters another password.
                While (Not WasDone)
                    ErrorMsg = ""

                    ' Checked at the top of each pass, so a Stop pressed during a password prompt
                    ' ends the loop before another attempt.
                    If (m_Token.IsCancellationRequested) Then
                        WasDone = True

                    Else
                        StatusMsg = "Attempting to detect card configuration..."
                        UpdateMsgText(StatusMsg, WORK_COLOR)

                        Dim PerformFTP As New clsBoxFTP(ShellOpts)

                        Dim LocalAddr As Net.IPAddress = clsNetInterface.GetLocalIPAddress()

                        Dim AlwaysSecureComm As Boolean = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)
                        Dim SecureParams As SecureParams = m_SecureTracker.GetSecureParams(m_MacNum, AlwaysSecureComm)

                        Dim BoxParams As DeviceParams = New DeviceParams(m_MacNum, IPAddr, DevType, Version)
                        ' Fetched again on every pass so passwords entered in the password form
                        ' are included in the next attempt.
                        PasswdList = PASS_TRACK.GetPasswdsAsItems(DEVINFO(DevType).CommSettings.Passwd)

                        PerformFTP.Initialize(BoxParams, SecureParams, recOptions, PasswdList, m_Token.Token, LocalAddr)

                        Dim FTPResult As FTPResult = PerformFTP.GetActiveSerialCards(BoxDirectory)
                        m_SecureTracker.SetItemResult(m_MacNum, FTPResult)
                        PerformFTP.Dispose()

                        If (FTPResult.Success) Then
                            WasDone = True
                            WasSuccess = True
                            ' Records which password worked, so PASS_TRACK can tell a default
                            ' password from an entered one.
                            PASS_TRACK.SetPasswdUsed(FTPResult.PasswdWasDefault, FTPResult.PasswdUsed)

                        ElseIf (m_Token.IsCancellationRequested) Then
                            WasDone = True

                        ElseIf (m_SecureTracker.PromptForUnsecure().Count = 0) Then
                            ' Only a bad password leads to asking the user; any other failure ends
                            ' the loop with an error.
                            If (Not FTPResult.BadPasswd) Then
                                WasDone = True
                                ErrorMsg = "Unable to retrieve the card configuration from the device."

                            Else
                                StatusMsg = "An additional password is required to detect cards on this device."
                                UpdateMsgText(StatusMsg, FAIL_COLOR)
                                ErrorMsg = StatusMsg

                                PASS_TRACK.RemoveExtraPasswdNotUsed()
                                ' Declining the password form ends the loop; otherwise the next
                                ' pass tries again with the new password included.
                                If (Not PASS_TRACK.ShowPasswordForm(False, True, 1, True, Me)) Then
                                    WasDone = True
                                End If
                            End If
                        End If

                        ' Runs whether or not the attempt succeeded, so the main form reflects any
                        ' change in secure communication.
                        If (FTPResult.SecurityChanged) Then
                            frmMaine.DefInstance.RefreshSecureComm()
                        End If
                    End If
                End While

                ' Runs after the loop on every path out of it, including success and cancel.
                PASS_TRACK.RemoveExtraPasswdNotUsed()

                If (WasSuccess) Then
                    Dim FileReader As New clsFileReader()

                    StatusMsg = "Analyzing the detected configuration..."
                    UpdateMsgText(StatusMsg, WORK_COLOR)

                    ' Parses the files downloaded into BoxDirectory into NewSerials.
                    If (Not FileReader.ReadActiveSerialCards(m_MacNum, BoxDirectory, DevType, Version, Channels, NewSerials)) Then
                        ErrorMsg = "Unable to process the configuration returned by the device."

                    ElseIf (NewSerials IsNot Nothing AndAlso NewSerials.Count > 0) Then
                        ' The card types are saved inside one transaction. The commit result
                        ' becomes the return value, and the main display refreshes only after a
                        ' successful commit. A failed begin or save ends with the save error.
                        If (dbAccess.Transaction_Begin(TranNum)) Then
                            If (dbAccess.SerialCards_SetTypes(m_MacNum, NewSerials, True)) Then
                                DetectCards = dbAccess.Transaction_Commit()
                                If (DetectCards) Then
                                    frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                                End If

                            Else : dbAccess.Transaction_Rollback()
                            End If
                        End If

                        If (Not DetectCards) Then
                            ErrorMsg = "Unable to save the configuration returned by the device."
                        End If
                    End If
                End If
            End If

            Exit Try

        Catch exc As Exception
            ' Rolls back by TranNum so a transaction left open by an exception is not kept.
            dbAccess.Transaction_Rollback(TranNum)
            Trace.WriteLine(exc.ToString)
            ' Returns whatever DetectCards holds at that point, which is False unless the commit
            ' had already succeeded.
            Return DetectCards
        End Try
    End Function
    ''' <summary>
    ''' Completion callback, run on the worker thread. EndInvoke returns DetectCards' result and the
    ''' ByRef ErrorMsg; if it throws, DetectSuccess stays False.
    ''' </summary>
    Private Sub DetectComplete (ByVal ar As IAsyncResult)
        Dim SuccessMsg As String
        Dim DetectSuccess As Boolean
        Dim ErrorMsg As String = ""
        Try
            Try
                Dim dlgCaller As DetectCardsDelegate = CType(CType(ar, AsyncResult).AsyncDelegate, DetectCardsDelegate)
                DetectSuccess = dlgCaller.EndInvoke(ErrorMsg, ar)

            Catch exc As Exception
                Trace.WriteLine(exc.ToString)
            End Try

            If (DetectSuccess) Then
                SuccessMsg = "Card detection was successful."
                UpdateMsgText(SuccessMsg, GOOD_COLOR)
                ' Sleeping on the worker thread keeps the success message visible for about 1.2
                ' seconds before the form closes, without blocking the UI.
                Thread.Sleep(1200)

            Else
                If (Len(ErrorMsg) > 0) Then
                    SuccessMsg = ErrorMsg
                Else : SuccessMsg = "Card detection could not be completed at this time."
                End If
                UpdateMsgText(SuccessMsg, FAIL_COLOR)
            End If

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)

        Finally
            ' Always clears the working state: success closes the form, failure leaves it open
            ' with Retry and Close.
            SetEnvironmentDone(DetectSuccess)
        End Try
    End Sub
    ''' <summary>
    ''' When called from the worker thread it re-posts itself to the UI thread with BeginInvoke and
    ''' returns at once.
    ''' </summary>
    Private Sub SetEnvironmentDone (ByVal CloseForm As Boolean)
        Try
            If (Me.InvokeRequired) Then
                Me.BeginInvoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), New Object() {CloseForm})

            Else

                If (Not CloseForm) Then
                    cmdStop.Visible = False
                    cmdClose.Visible = True
                    cmdRetry.Visible = True
                End If

                Me.Cursor = Cursors.Default
                ' Cleared before Close so FormClosing does not cancel the close.
                m_AreWorking = False

                If (CloseForm) Then
                    Me.Close()
                End If
            End If

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the background call is queued; the outcome arrives later through
    ''' DetectComplete.
    ''' </summary>
    Private Function StartDetection () As Boolean
        Dim ErrorMsg As String = ""
        Dim ar As IAsyncResult = Nothing
        Try
            m_AreWorking = True
            cmdStop.Enabled = True
            cmdStop.Visible = True
            cmdClose.Visible = False
            cmdRetry.Visible = False

            InitCancelToken(m_Token)
            Me.Cursor = Cursors.WaitCursor

            UpdateMsgText("Preparing to detect cards...", WORK_COLOR)

            Dim dlgDetect As New DetectCardsDelegate(AddressOf DetectCards)
            ' The ErrorMsg given here is not updated by the worker; the real message comes back
            ' through EndInvoke in DetectComplete.
            ar = dlgDetect.BeginInvoke(ErrorMsg, AddressOf DetectComplete, Nothing)

            Return True

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
            Return False

        Finally
            ' ar stays Nothing only when setup or BeginInvoke threw; restoring the idle state lets
            ' the user press Retry.
            If (ar Is Nothing) Then
                UpdateMsgText("Card detection could not be started at this time.", FAIL_COLOR)
                SetEnvironmentDone(False)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uses a synchronous Invoke, so the worker waits for each label update and status messages
    ''' appear in order.
    ''' </summary>
    Private Sub UpdateMsgText (ByVal MsgText As String, ByVal MsgColor As Color)
        Try
            If (lblMsg.InvokeRequired) Then
                lblMsg.Invoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), New Object() {MsgText, MsgColor})

            Else
                lblMsg.ForeColor = MsgColor
                lblMsg.Text = MsgText
            End If

        Catch exc As Exception
            Trace.WriteLine(exc.ToString)
        End Try
    End Sub
End Class
