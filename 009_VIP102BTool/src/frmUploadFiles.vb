Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Uploads an audio file to the ticked devices: the file goes to the device's temporary folder
''' under the name its type calls for and is then copied to the storage folder; types that need
''' it reset the device. LimitMac limits the list to one device and LimitType the file type.
''' </summary>
Friend Class frmUploadFiles

    ''' <summary>
    ''' An empty value means no limit; the setter turns Nothing into an empty string.
    ''' </summary>
    Private m_LimitMac As String = ""
    ''' <summary>
    ''' Undefined means every file type is offered.
    ''' </summary>
    Private m_LimitType As UploadFileTypes = UploadFileTypes.Undefined
    ''' <summary>
    ''' True while an upload runs. It blocks closing, Upload and Close and disables the other
    ''' controls, since FormClosed disposes the token and tracker the worker uses.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    ''' <summary>
    ''' Number of devices ticked for the current upload. It is set before the worker starts and read
    ''' by UploadComplete for the summary.
    ''' </summary>
    Private m_NumTried As Integer = 0
    ''' <summary>
    ''' Devices given a reset-requiring file in this run. PerformUpload clears and fills it, and
    ''' SetEnvironmentDone hands a copy to the reset wait dialog.
    ''' </summary>
    Private m_ResetMacs As New HashSet(Of String)
    Private m_SecureTracker As clsSecureTracker = Nothing
    Private m_Token As Threading.CancellationTokenSource = Nothing

    ''' <summary>
    ''' Takes the device list, file type and path as arguments so the worker never reads the form's
    ''' controls from its own thread.
    ''' </summary>
    Private Delegate Function PerformUploadDelegate(ByVal UploadRecs As List(Of dbBox), ByVal FileType As UploadFileTypes, ByVal LocalFile As String) As Integer
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal NumDone As Integer, ByVal NumTried As Integer)
    Private Delegate Sub SetItemStatusDelegate(ByVal MacNum As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)

#Region " Public Members "

    ''' <summary>
    ''' Upload to this device only.
    ''' </summary>
    Public Property LimitMac As String
        Get
            Return m_LimitMac
        End Get
        Set(ByVal value As String)
            m_LimitMac = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Upload this type of file only (Undefined: any type).
    ''' </summary>
    Public Property LimitType As UploadFileTypes
        Get
            Return m_LimitType
        End Get
        Set(ByVal value As UploadFileTypes)
            m_LimitType = value
        End Set
    End Property

#End Region

#Region " Form Events "

    Private Sub frmUploadFiles_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True

            cboType.Items.Clear()
            ' Offers every type except Undefined, or only LimitType when one is set; with
            ' LimitType set to IncompleteMsg, the box holds just that entry.
            For Each FileType As UploadFileTypes In [Enum].GetValues(GetType(UploadFileTypes))
                If FileType = UploadFileTypes.Undefined Then Continue For
                If m_LimitType <> UploadFileTypes.Undefined AndAlso FileType <> m_LimitType Then Continue For
                cboType.Items.Add(New clsItemForList(CInt(FileType), GetTypeDesc(FileType)))
            Next
            ' The first entry is selected so Upload has a type whenever any exists.
            If cboType.Items.Count > 0 Then cboType.SelectedIndex = 0
            ' A single choice is shown but cannot be changed.
            cboType.Enabled = cboType.Items.Count > 1

            LoadDevices()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmUploadFiles_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Cancelling the close while the worker runs keeps m_Token and m_SecureTracker alive,
            ' since FormClosed disposes both.
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmUploadFiles_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If m_Token IsNot Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If
            If m_SecureTracker IsNot Nothing Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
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
            ' Only signals the token; the worker marks remaining devices Stopped, and
            ' RunBoxCommand and the shell copy share the same token.
            m_Token.Cancel()
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdBrowse_Click(sender As Object, e As System.EventArgs) Handles cmdBrowse.Click
        Try
            OFD1.Title = "Select File to Upload"
            OFD1.Filter = "Audio Files (*.wav;*.raw;*.ulaw)|*.wav;*.raw;*.ulaw|All Files (*.*)|*.*"
            OFD1.CheckFileExists = True
            OFD1.FileName = ""
            ' The path changes only when the user confirms, and SetButtons then enables Upload
            ' once a path is present.
            If OFD1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                txtFile.Text = OFD1.FileName
            End If
            SetButtons()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdUpload_Click(sender As Object, e As System.EventArgs) Handles cmdUpload.Click
        Dim UploadRecs As New List(Of dbBox)
        Dim ar As IAsyncResult = Nothing

        Try
            ' Clicks made while an upload is running are ignored.
            If m_AreWorking Then Exit Sub

            If cboType.SelectedItem Is Nothing Then
                MsgBox("A file type must be selected.", MsgBoxStyle.Exclamation, "File Type Required")
                Exit Sub
            End If
            ' The list item's value is the enum number stored when the box was filled.
            Dim FileType As UploadFileTypes = CType(CType(cboType.SelectedItem, clsItemForList).ItemVal, UploadFileTypes)
            Dim LocalFile As String = Trim(txtFile.Text)
            ' The file is checked here on the UI thread; the worker receives only the path.
            If Not IO.File.Exists(LocalFile) Then
                MsgBox("The file to upload could not be found.", MsgBoxStyle.Exclamation, "File Required")
                Exit Sub
            End If

            For Each LvItem As ListViewItem In lv1.Items
                ' Tag holds the dbBox that LoadDevices stored, so the worker gets the records
                ' without touching the list view.
                If LvItem.Checked Then UploadRecs.Add(CType(LvItem.Tag, dbBox))
            Next
            If UploadRecs.Count = 0 Then
                MsgBox("No devices have been selected for the upload.", MsgBoxStyle.Exclamation, "Devices Required")
                Exit Sub
            End If

            ' Set only after every check passes; the Finally below relies on this to tell a failed
            ' start from an early exit.
            m_AreWorking = True
            m_NumTried = UploadRecs.Count
            ' Each run re-runs InitCancelToken on m_Token before the worker starts.
            InitCancelToken(m_Token)
            SetButtons()
            Me.Cursor = Cursors.WaitCursor
            UpdateMsgText("Uploading the file...", WORK_COLOR)

            Dim UploadDelegate As New PerformUploadDelegate(AddressOf PerformUpload)
            ' PerformUpload runs on a thread pool thread, and UploadComplete is called when it
            ' ends.
            ar = UploadDelegate.BeginInvoke(UploadRecs, FileType, LocalFile, AddressOf UploadComplete, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' After a validation exit m_AreWorking is still False, so nothing is reset. When the
            ' start failed after it was set, no callback will come, so the form is reset here with
            ' 0 devices done.
            If m_AreWorking And ar Is Nothing Then SetEnvironmentDone(0, m_NumTried)
        End Try
    End Sub

#End Region

#Region " Upload "

    ''' <summary>
    ''' Two types get descriptive names; any other shows its enum name.
    ''' </summary>
    Private Shared Function GetTypeDesc(ByVal FileType As UploadFileTypes) As String
        Select Case FileType
            Case UploadFileTypes.IncompleteMsg : Return "Incomplete Call Message"
            Case UploadFileTypes.CustomPageAlert : Return "Custom Page Alert Tone"
            Case Else : Return FileType.ToString
        End Select
    End Function

    ''' <summary>
    ''' The devices listed: LimitMac alone, else the verified devices in a state that allows an
    ''' upload, never samples.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim BoxRecs As List(Of dbBox) = Nothing

        Try
            lv1.BeginUpdate()
            lv1.Items.Clear()

            Dim Conds As New BoxConditions
            Conds.StateCondition = StateConditionTypes.StateForUploadFiles
            Conds.ExcludeSample = True
            Conds.VerifiedOnly = True
            ' A set limit becomes a one-MAC selection, so the list holds that device at most, and
            ' only if it meets the other conditions.
            If Len(m_LimitMac) > 0 Then Conds.SelectedMacs = New HashSet(Of String) From {m_LimitMac}

            If dbAccess.Boxes_GetAll(BoxRecs, Conds) Then
                For Each BoxRec As dbBox In BoxRecs
                    Dim LvItem As New ListViewItem(If(Len(BoxRec.BoxName) = 0, BoxRec.MacNum, BoxRec.BoxName))
                    LvItem.Name = BoxRec.MacNum
                    ' Tag carries the record to cmdUpload_Click.
                    LvItem.Tag = BoxRec
                    LvItem.UseItemStyleForSubItems = False
                    LvItem.SubItems.Add(BoxRec.MacNum)
                    LvItem.SubItems.Add(If(DeviceSupport.IsDefinedAddress(BoxRec.IPAddr), BoxRec.IPAddr, ""))
                    LvItem.SubItems.Add("")
                    ' Every listed device starts ticked.
                    LvItem.Checked = True
                    lv1.Items.Add(LvItem)
                Next
            End If

            If lv1.Items.Count = 0 Then
                UpdateMsgText("No devices are available for file uploads.", FAIL_COLOR)
            Else
                UpdateMsgText("Select the type of file and the file to upload to the devices selected.", WORK_COLOR)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' In Finally so the list view never stays in BeginUpdate and the buttons match the
            ' list, even after an exception.
            lv1.EndUpdate()
            SetButtons()
        End Try
    End Function

    ''' <summary>
    ''' The thread method. Returns the number of devices the file was uploaded to.
    ''' </summary>
    Private Function PerformUpload(ByVal UploadRecs As List(Of dbBox), ByVal FileType As UploadFileTypes, ByVal LocalFile As String) As Integer
        Dim NumDone As Integer = 0
        Dim UpdateSecs As Integer = frmScan.GetUpdateSecs()
        Dim NetOpts As dbNetOption = Nothing

        Try
            ' Password prompting is started for this run and ended with RemoveExtraPasswdNotUsed
            ' after the loop.
            PASS_TRACK.StartPasswordPrompts()
            m_SecureTracker.ClearItems()
            m_ResetMacs.Clear()
            ' Network options supply the SSH connect timeout that CopyUploadedFile uses; defaults
            ' are used when the read fails.
            If Not dbAccess.NetOptions_GetOptions(NetOpts) Then
                NetOpts = New dbNetOption
                InitDefaults(NetOpts)
            End If

            For Each BoxRec As dbBox In UploadRecs
                Dim MacNum As String = BoxRec.MacNum
                Dim DevType As Integer = BoxRec.DevType

                ' After Stop, each remaining device is only marked Stopped.
                If m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                    Continue For
                End If

                ' Destination name, storage folder, reset need and whether to keep the upload
                ' depend on the device type's storage folder, the file type and whether the type
                ' has u-law files.
                Dim UploadSettings As UploadFileSettings = DataFiles.GetFileUploadSettings(DEVINFO(DevType).CommSettings.StorageDir, FileType, DEVINFO(DevType).HasULawFiles)
                ' An empty destination name means the device type has no place for this file type.
                If Len(UploadSettings.DestName) = 0 Then
                    SetItemStatus(MacNum, "The device does not take this type of file.", FAIL_COLOR)
                    Continue For
                End If

                SetItemStatus(MacNum, "Uploading...", WORK_COLOR)
                ' The lambda first puts the file into the connection's temporary folder under
                ' DestName, then has the shell copy it to the storage folder.
                Dim Result As FTPResult = frmScan.RunBoxCommand(BoxRec, m_SecureTracker, m_Token.Token, Me,
                    Function(bf As clsBoxFTP, DevPath As String)
                        Dim PutResult As FTPResult = bf.WriteBinaryFileToBox(LocalFile, UploadSettings.DestName, DevPath)
                        If PutResult.Success Then
                            ' PasswdUsed is the password the upload was sent with, passed on so
                            ' the shell session can use it.
                            Dim ShellResult As VoipShell.ShellResult = CopyUploadedFile(BoxRec, bf.TempDir, UploadSettings, PutResult.PasswdUsed, NetOpts, UpdateSecs, DevPath)
                            If Not ShellResult.Success Then
                                ' A failed copy turns the whole device into a failure, carrying
                                ' the shell's message or a generic one.
                                PutResult.Success = False
                                PutResult.ErrorMsg = If(String.IsNullOrWhiteSpace(ShellResult.ErrorMsg), "The file could not be stored on the device.", ShellResult.ErrorMsg)
                            End If
                        End If
                        Return PutResult
                    End Function)

                If Result.Success Then
                    NumDone += 1
                    ' ResetRequired was passed to the shell copy, and the status reports the
                    ' device as resetting. The MAC is kept so the wait dialog can watch for it.
                    If UploadSettings.ResetRequired Then
                        m_ResetMacs.Add(MacNum)
                        VOL_STATES.SetDoneCancel(MacNum)
                        SetItemStatus(MacNum, "Uploaded.  The device is resetting.", GOOD_COLOR)
                    Else
                        SetItemStatus(MacNum, "Uploaded.", GOOD_COLOR)
                    End If
                ElseIf m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                ElseIf Result.BadPasswd Then
                    SetItemStatus(MacNum, "Invalid password.", FAIL_COLOR)
                ElseIf Not String.IsNullOrWhiteSpace(Result.ErrorMsg) Then
                    SetItemStatus(MacNum, Result.ErrorMsg, FAIL_COLOR)
                Else
                    SetItemStatus(MacNum, "The file could not be uploaded.", FAIL_COLOR)
                End If
            Next
            PASS_TRACK.RemoveExtraPasswdNotUsed()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        ' Also returned after an exception, so the count covers the devices finished before it.
        Return NumDone
    End Function

    ''' <summary>
    ''' Copies the uploaded file from the device's temporary folder to its storage folder through
    ''' the device shell, resetting the device when the file type needs it. The upload is removed
    ''' from the temporary folder unless the type keeps it.
    ''' </summary>
    Private Function CopyUploadedFile(ByVal BoxRec As dbBox, ByVal TempDir As String, ByVal UploadSettings As UploadFileSettings,
                                      ByVal PasswdUsed As String, ByVal NetOpts As dbNetOption, ByVal UpdateSecs As Integer,
                                      ByVal DevPath As String) As VoipShell.ShellResult
        Dim ShellResult As VoipShell.ShellResult = Nothing

        Try
            Dim DevType As Integer = BoxRec.DevType
            ' Settings start from the shell options and the device type's communication settings,
            ' then take this device's address and the run's token, so Stop reaches the shell
            ' session too.
            Dim Settings As New VoipShell.ShellSettings(GetVoipShellOptions())
            InitFromComm(Settings, DEVINFO(DevType).CommSettings)
            Settings.IPAddr = BoxRec.IPAddr
            Settings.Token = m_Token.Token
            ' Secure parameters come from the shared tracker, looked up by MAC, together with
            ' whether the type always uses secure communication for this platform tag.
            Settings.SecurityParams = m_SecureTracker.GetSecureParams(BoxRec.MacNum, DEVINFO(DevType).AlwaysSecureComm(BoxRec.PlatformTag))
            Settings.LocalIP = clsNetInterface.GetLocalIPAddress()
            ' The connect timeout comes from the network options and the update timeout from the
            ' scan setting.
            Settings.SetSecureTimeoutFromSecs(NetOpts.SSHConnectSeconds)
            Settings.SetUpdateTimeoutFromSecs(UpdateSecs)
            ' The password the upload used is tried first.
            Settings.PasswdList = PASS_TRACK.GetPasswdsAsStrings(DEVINFO(DevType).CommSettings.Passwd, PasswdUsed, True)
            ' With ForceCleanup set, the upload is cleaned from the temporary folder; it is left
            ' unset for types that keep the upload.
            Settings.ForceCleanup = Not UploadSettings.KeepUpload

            Dim Shell As New VoipShell.CommandShell()
            ' The shell log goes in the device's local folder.
            Shell.SetLogFile(IO.Path.Combine(DevPath, "upload.log"), True)
            ShellResult = Shell.CopyUploadedDataFiles(Settings, TempDir, UploadSettings.StorageDir, New List(Of String) From {UploadSettings.DestName}, UploadSettings.ResetRequired)
            Shell.Dispose()
            ' The tracker records this shell result against the MAC.
            m_SecureTracker.SetItemResult(BoxRec.MacNum, ShellResult)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        ' Callers always get a result object, even after an exception.
        If ShellResult Is Nothing Then ShellResult = New VoipShell.ShellResult
        Return ShellResult
    End Function

    Private Sub UploadComplete(ByVal ar As IAsyncResult)
        Dim NumDone As Integer = 0

        Try
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformUploadDelegate = CType(ar2.AsyncDelegate, PerformUploadDelegate)
            ' If EndInvoke throws, NumDone stays 0 and the summary shows no devices done.
            NumDone = RetDelegate.EndInvoke(ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs in Finally so the busy state is always cleared.
            SetEnvironmentDone(NumDone, m_NumTried)
        End Try
    End Sub

    Private Sub SetEnvironmentDone(ByVal NumDone As Integer, ByVal NumTried As Integer)
        Try
            If Me.InvokeRequired Then
                ' Invoke runs this method on the UI thread and waits for it.
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), NumDone, NumTried)
                Exit Sub
            End If

            Try
                ' Reports full success only when every ticked device succeeded; with 3 tried and 2
                ' done, the text reads "The file was uploaded to 2 of 3 devices."
                If NumDone = NumTried And NumTried > 0 Then
                    UpdateMsgText("The file was uploaded.", GOOD_COLOR)
                Else
                    UpdateMsgText(String.Format("The file was uploaded to {0} of {1} devices.", NumDone, NumTried), FAIL_COLOR)
                End If

                ' Waits until the devices report back after their restart.
                If (m_ResetMacs.Count > 0) AndAlso GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET) Then
                    Dim WaitForm As New frmResetWait
                    ' The dialog gets its own copy of the set, so a later run clearing m_ResetMacs
                    ' does not change it.
                    WaitForm.WaitMacs = New HashSet(Of String)(m_ResetMacs)
                    ' The dialog is modal and shown while m_AreWorking is still True, so the form
                    ' stays busy until it closes.
                    WaitForm.ShowDialog(Me)
                    WaitForm.Dispose()
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.Cursor = Cursors.Default
                ' In Finally so the controls come back even if the message or the dialog fails.
                m_AreWorking = False
                SetButtons()
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetButtons()
        Try
            cmdUpload.Visible = Not m_AreWorking
            ' Upload needs listed devices and a path; ticks and whether the file exists are
            ' checked only on click.
            cmdUpload.Enabled = (lv1.Items.Count > 0) And (Len(Trim(txtFile.Text)) > 0)
            cmdStop.Visible = m_AreWorking
            cmdStop.Enabled = m_AreWorking
            cmdClose.Enabled = Not m_AreWorking
            cmdBrowse.Enabled = Not m_AreWorking
            ' The type box stays fixed when it offers one type, and throughout an upload.
            cboType.Enabled = (Not m_AreWorking) And (cboType.Items.Count > 1)
            ' The list is disabled while working so the ticks cannot change.
            lv1.Enabled = Not m_AreWorking
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
        Try
            If lblMsg.InvokeRequired Then
                ' BeginInvoke queues the change on the UI thread without waiting, so the worker
                ' does not block on the form.
                lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), MsgText, MsgColor)
                Exit Sub
            End If
            lblMsg.ForeColor = MsgColor
            lblMsg.Text = MsgText
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetItemStatus(ByVal MacNum As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)
        Try
            If lv1.InvokeRequired Then
                lv1.BeginInvoke(New SetItemStatusDelegate(AddressOf SetItemStatus), MacNum, StatusText, StatusColor)
                Exit Sub
            End If
            ' Items are keyed by MAC number in LoadDevices, and a MAC with no row is ignored.
            If lv1.Items.ContainsKey(MacNum) Then
                lv1.Items(MacNum).SubItems(chStatus.Index).Text = StatusText
                lv1.Items(MacNum).SubItems(chStatus.Index).ForeColor = StatusColor
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

#End Region

End Class
