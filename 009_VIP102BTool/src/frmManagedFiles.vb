Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Lists the managed files (certificates) a device holds, of the types added with
''' AddAllowedType, and uploads new ones through the device's managed-file script. The list is
''' read from the device when the form opens and after each upload, and kept in the database.
''' MainFullRefresh and MainCurrRefresh tell the caller how the main window must be refreshed when
''' SkipMainRefresh is set; otherwise the form refreshes it itself.
''' </summary>
Friend Class frmManagedFiles

    Private m_MacNum As String = ""
    Private m_SkipMainRefresh As Boolean = False
    Private m_SkipResetPrompt As Boolean = False
    Private m_DevCertType As DevCertTypes = DevCertTypes.None
    Private m_DisplayIcon As Icon = Nothing
    Private m_AllowedTypes As New List(Of ManagedFileTypes)
    Private m_MainFullRefresh As Boolean = False
    Private m_MainCurrRefresh As Boolean = False
    Private m_AreWorking As Boolean = False
    Private m_BoxRec As dbBox = Nothing
    Private m_FeatSet As FeatureSet = Nothing
    Private m_SecureTracker As clsSecureTracker = Nothing
    Private m_Token As Threading.CancellationTokenSource = Nothing

    Private Delegate Function PerformCommandDelegate(ByVal mfParams As VoipShell.ManagedFileParams, ByRef ErrorMsg As String) As Boolean
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal Result As Boolean, ByVal ErrorMsg As String, ByVal WasUpload As Boolean)

#Region " Public Members "

    Public Property MacNum As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Leave refreshing the main window to the caller (see MainFullRefresh, MainCurrRefresh).
    ''' </summary>
    Public Property SkipMainRefresh As Boolean
        Get
            Return m_SkipMainRefresh
        End Get
        Set(ByVal value As Boolean)
            m_SkipMainRefresh = value
        End Set
    End Property

    ''' <summary>
    ''' Do not offer to reset the device after an upload; the device is marked as requiring one.
    ''' </summary>
    Public Property SkipResetPrompt As Boolean
        Get
            Return m_SkipResetPrompt
        End Get
        Set(ByVal value As Boolean)
            m_SkipResetPrompt = value
        End Set
    End Property

    ''' <summary>
    ''' The service the device certificates are managed for (shown in the message).
    ''' </summary>
    Public Property DevCertType As DevCertTypes
        Get
            Return m_DevCertType
        End Get
        Set(ByVal value As DevCertTypes)
            m_DevCertType = value
        End Set
    End Property

    Public Property DisplayIcon As Icon
        Get
            Return m_DisplayIcon
        End Get
        Set(ByVal value As Icon)
            m_DisplayIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Adds a type of managed file the form lists and uploads.
    ''' </summary>
    Public Sub AddAllowedType(ByVal FileType As ManagedFileTypes)
        If Not m_AllowedTypes.Contains(FileType) Then m_AllowedTypes.Add(FileType)
    End Sub

    ''' <summary>
    ''' The device tree must be rebuilt (the device now requires a reset).
    ''' </summary>
    Public ReadOnly Property MainFullRefresh As Boolean
        Get
            Return m_MainFullRefresh
        End Get
    End Property

    ''' <summary>
    ''' The device's files changed; the current view must be reloaded.
    ''' </summary>
    Public ReadOnly Property MainCurrRefresh As Boolean
        Get
            Return m_MainCurrRefresh
        End Get
    End Property

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Runs once when the form opens. The list is filled from the database first, then a device
    ''' read starts so that the stored list is refreshed.
    ''' </summary>
    Private Sub frmManagedFiles_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            ' Falls back to the gray box resource when the caller set no icon.
            Me.Icon = If(m_DisplayIcon, My.Resources.BoxGray)
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True

            ' The combo follows the order of the AddAllowedType calls. Each entry holds the enum
            ' value as an Integer, which cmdUpload_Click casts back.
            cboType.Items.Clear()
            For Each FileType As ManagedFileTypes In m_AllowedTypes
                cboType.Items.Add(New clsItemForList(CInt(FileType), GetTypeDesc(FileType)))
            Next
            ' With no allowed types, the combo stays empty and SetButtons keeps Upload disabled.
            If cboType.Items.Count > 0 Then cboType.SelectedIndex = 0

            ' OrElse reads the feature set only when the box record was found. Either failure
            ' clears m_BoxRec, so Upload stays disabled and no device command is started.
            If Not dbAccess.Boxes_GetItem(m_BoxRec, m_MacNum) OrElse Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum) Then
                m_BoxRec = Nothing
                UpdateMsgText("Unable to retrieve device settings.", FAIL_COLOR)
                SetButtons()
            Else
                LoadList()
                ' Nothing selects a read of the device's file lists rather than an upload.
                StartCommand(Nothing)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmManagedFiles_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Closing is refused while a command is running. This keeps the token and tracker
            ' alive until the worker finishes with them.
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmManagedFiles_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If m_Token IsNot Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If
            If m_SecureTracker IsNot Nothing Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If
            ' A full refresh takes precedence over a current-view refresh. Neither runs when the
            ' caller asked to handle refreshing itself.
            If Not m_SkipMainRefresh Then
                If m_MainFullRefresh Then
                    frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                ElseIf m_MainCurrRefresh Then
                    frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                End If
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

    Private Sub cmdUpload_Click(sender As Object, e As System.EventArgs) Handles cmdUpload.Click
        Try
            ' A click is ignored while a command runs, when device settings failed to load, or
            ' when no type is selected.
            If m_AreWorking Or m_BoxRec Is Nothing Or cboType.SelectedItem Is Nothing Then Exit Sub

            Dim FileType As ManagedFileTypes = CType(CType(cboType.SelectedItem, clsItemForList).ItemVal, ManagedFileTypes)
            Dim Script As String = GetFeatString(FileType, True)
            ' A type without a script in the device's feature set cannot be uploaded.
            ' GetFeatString also returns an empty string when the feature set is missing.
            If String.IsNullOrWhiteSpace(Script) Then
                MsgBox("This device does not support uploading this type of file.", MsgBoxStyle.Exclamation, "Upload Not Available")
                Exit Sub
            End If

            ' The device names the extension its files take.
            Dim FileExt As String = Trim(GetFeatString(FileType, False)).TrimStart("."c)
            If Len(FileExt) > 0 Then
                ' For example, a CA certificate with extension ".pem" has its dot trimmed. The
                ' filter then becomes "CA Certificate Files (*.pem)|*.pem|All Files (*.*)|*.*". An
                ' empty extension offers only All Files.
                OFD1.Filter = String.Format("{0} Files (*.{1})|*.{1}|All Files (*.*)|*.*", GetTypeDesc(FileType), FileExt)
            Else
                OFD1.Filter = "All Files (*.*)|*.*"
            End If
            OFD1.Title = "Select " & GetTypeDesc(FileType)
            OFD1.CheckFileExists = True
            OFD1.FileName = ""
            If OFD1.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

            Dim mfParams As New VoipShell.ManagedFileParams
            mfParams.ManagedFileType = CInt(FileType)
            mfParams.CmdType = VoipShell.ManagedFileCmds.UPLOAD
            mfParams.Script = Script
            ' The device receives only the file name; the full local path is kept separately for
            ' reading the file.
            mfParams.DestFile = IO.Path.GetFileName(OFD1.FileName)
            mfParams.LocalFile = OFD1.FileName
            StartCommand(mfParams)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

#End Region

#Region " Managed Files "

    Private Shared Function GetTypeDesc(ByVal FileType As ManagedFileTypes) As String
        Select Case FileType
            Case ManagedFileTypes.CACert : Return "CA Certificate"
            Case ManagedFileTypes.DevCert : Return "Device Certificate"
            ' Types without a friendly name are shown by their enum name.
            Case Else : Return FileType.ToString
        End Select
    End Function

    ''' <summary>
    ''' The device's script (Script True) or file extension for a type of managed file, from its
    ''' feature set.
    ''' </summary>
    Private Function GetFeatString(ByVal FileType As ManagedFileTypes, ByVal Script As Boolean) As String
        Dim FeatType As FeatureTypes
        Select Case FileType
            Case ManagedFileTypes.CACert : FeatType = If(Script, FeatureTypes.CACert_Script, FeatureTypes.CACert_Extension)
            Case ManagedFileTypes.DevCert : FeatType = If(Script, FeatureTypes.DevCert_Script, FeatureTypes.DevCert_Extension)
            ' Only CA and device certificates map to features. Any other type yields an empty
            ' string, which the upload treats as unsupported.
            Case Else : Return ""
        End Select
        If m_FeatSet Is Nothing OrElse Not m_FeatSet.Contains(FeatType) Then Return ""
        Return m_FeatSet(FeatType).FeatString
    End Function

    ''' <summary>
    ''' Shows the files stored for the device.
    ''' </summary>
    Private Sub LoadList()
        Try
            ' Rows are grouped by allowed type, in the order they were added. A type whose
            ' database lookup fails is skipped without a message.
            lv1.BeginUpdate()
            lv1.Items.Clear()
            For Each FileType As ManagedFileTypes In m_AllowedTypes
                Dim Recs As List(Of dbManagedFile) = Nothing
                If dbAccess.ManagedFiles_GetAll(m_MacNum, CInt(FileType), Recs) Then
                    For Each Rec As dbManagedFile In Recs
                        Dim LvItem As New ListViewItem(CStr(Rec.SlotNum))
                        LvItem.SubItems.Add(Rec.FileName)
                        LvItem.SubItems.Add(Rec.Description)
                        LvItem.SubItems.Add(GetTypeDesc(FileType))
                        lv1.Items.Add(LvItem)
                    Next
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' EndUpdate is in Finally so the list view is never left suspended after an exception.
            lv1.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Starts reading the device's file lists (mfParams Nothing) or an upload.
    ''' </summary>
    Private Sub StartCommand(ByVal mfParams As VoipShell.ManagedFileParams)
        Dim ErrorMsg As String = ""
        Dim ar As IAsyncResult = Nothing

        Try
            ' The working flag is set before SetButtons so the controls are disabled. It also
            ' blocks closing until SetEnvironmentDone clears it.
            m_AreWorking = True
            InitCancelToken(m_Token)
            SetButtons()
            Me.Cursor = Cursors.WaitCursor
            If mfParams Is Nothing Then
                UpdateMsgText("Reading the files on the device...", WORK_COLOR)
            Else
                UpdateMsgText("Uploading " & mfParams.DestFile & "...", WORK_COLOR)
            End If

            Dim CmdDelegate As New PerformCommandDelegate(AddressOf PerformCommand)
            ' The delegate runs PerformCommand on a thread pool thread. The state object records
            ' whether this is an upload; CommandComplete reads it back. The ByRef ErrorMsg is
            ' returned through EndInvoke, not through this local.
            ar = CmdDelegate.BeginInvoke(mfParams, ErrorMsg, AddressOf CommandComplete, mfParams IsNot Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' If BeginInvoke never returned, no completion callback will come. The form is
            ' finished here so it does not stay in the working state.
            If ar Is Nothing Then SetEnvironmentDone(False, "The device could not be contacted at this time.", mfParams IsNot Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The thread method: runs the upload when mfParams is given, then reads the lists the device
    ''' sent into the database.
    ''' </summary>
    Private Function PerformCommand(ByVal mfParams As VoipShell.ManagedFileParams, ByRef ErrorMsg As String) As Boolean
        Dim Result As FTPResult
        Dim ReadTypes As New List(Of ManagedFileTypes)

        Try
            ErrorMsg = ""
            PASS_TRACK.StartPasswordPrompts()
            ' Tracker items are cleared so each command starts without entries from the previous
            ' one.
            m_SecureTracker.ClearItems()

            If mfParams Is Nothing Then
                Dim ValidTypes As List(Of ManagedFileTypes) = Nothing
                ' RunBoxCommand supplies the device connection and path to the lambda.
                ' GetManagedFilesTOC fills ValidTypes with the types whose lists were fetched, and
                ' only those are read back below.
                Result = frmScan.RunBoxCommand(m_BoxRec, m_SecureTracker, m_Token.Token, Me,
                                               Function(bf As clsBoxFTP, DevPath As String) bf.GetManagedFilesTOC(DevPath, m_AllowedTypes, ValidTypes))
                If ValidTypes IsNot Nothing Then ReadTypes.AddRange(ValidTypes)
            Else
                Dim UpdateSecs As Integer = frmScan.GetUpdateSecs()
                Dim GotNewTOC As Boolean = False
                Result = frmScan.RunBoxCommand(m_BoxRec, m_SecureTracker, m_Token.Token, Me,
                                               Function(bf As clsBoxFTP, DevPath As String) bf.PerformMangedFileCommand(DevPath, UpdateSecs, mfParams, GotNewTOC))
                ' After an upload, only the uploaded type's list is re-read, and only when the
                ' device sent a new one.
                If GotNewTOC Then ReadTypes.Add(CType(mfParams.ManagedFileType, ManagedFileTypes))
            End If
            PASS_TRACK.RemoveExtraPasswdNotUsed()

            ' The lists received are stored even when the command failed partway.
            Dim DevPathRead As String = frmScan.GetDevicePath(m_MacNum)
            ' Each list is parsed from the device path and replaces that type's stored rows. Any
            ' successful store sets m_MainCurrRefresh, which FormClosed reads later on the UI
            ' thread.
            For Each FileType As ManagedFileTypes In ReadTypes
                Dim FileData As List(Of dbManagedFile) = Nothing
                If New clsFileReader().ReadManagedFilesTOC(m_MacNum, DevPathRead, FileType, FileData) Then
                    If dbAccess.ManagedFiles_StoreByType(m_MacNum, CInt(FileType), FileData) Then m_MainCurrRefresh = True
                End If
            Next

            ' The message is chosen in order: bad password, then the device's own message, then
            ' the upload result code. A failed read with no message leaves ErrorMsg empty, and
            ' SetEnvironmentDone substitutes a generic text.
            If Not Result.Success Then
                If Result.BadPasswd Then
                    ErrorMsg = "Invalid password."
                ElseIf Not String.IsNullOrWhiteSpace(Result.ErrorMsg) Then
                    ErrorMsg = Result.ErrorMsg
                ElseIf mfParams IsNot Nothing Then
                    ErrorMsg = String.Format("The file could not be uploaded (result code {0}).", CInt(mfParams.ResultCode))
                End If
            End If
            Return Result.Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' An exception reports failure with whatever ErrorMsg held, often empty.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread when PerformCommand ends, whether it succeeded or threw.
    ''' </summary>
    Private Sub CommandComplete(ByVal ar As IAsyncResult)
        Dim Result As Boolean
        Dim ErrorMsg As String = ""

        Try
            ' The framework's AsyncResult carries the delegate instance, which is needed to call
            ' EndInvoke and get the result and ErrorMsg.
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformCommandDelegate = CType(ar2.AsyncDelegate, PerformCommandDelegate)
            ' EndInvoke rethrows any exception from the worker. Result then stays False and the
            ' Finally still finishes the form.
            Result = RetDelegate.EndInvoke(ErrorMsg, ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' AsyncState is the Boolean passed to BeginInvoke, telling SetEnvironmentDone which
            ' success message to show.
            SetEnvironmentDone(Result, ErrorMsg, CBool(ar.AsyncState))
        End Try
    End Sub

    Private Sub SetEnvironmentDone(ByVal Result As Boolean, ByVal ErrorMsg As String, ByVal WasUpload As Boolean)
        Try
            ' Calls from the worker thread are marshalled to the UI thread with a blocking Invoke,
            ' so all control updates below run there.
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), Result, ErrorMsg, WasUpload)
                Exit Sub
            End If

            Try
                ' The list is reloaded on every outcome, because lists received before a failure
                ' were already stored.
                LoadList()
                If Not Result Then
                    UpdateMsgText(If(String.IsNullOrWhiteSpace(ErrorMsg), "The device could not be contacted.", ErrorMsg), FAIL_COLOR)
                ElseIf Not WasUpload Then
                    UpdateMsgText(GetListMessage(), WORK_COLOR)
                Else
                    UpdateMsgText("The file was uploaded.  The device uses it after a reset.", GOOD_COLOR)
                    ' The reset prompt is offered only after a successful upload, never after a
                    ' read.
                    AfterUpload()
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.Cursor = Cursors.Default
                ' Clearing the flag in Finally re-enables the controls and allows closing, even if
                ' message or reset handling throws.
                m_AreWorking = False
                SetButtons()
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function GetListMessage() As String
        ' Only the message text depends on DevCertType; the files listed do not.
        Select Case m_DevCertType
            Case DevCertTypes.HTTPS : Return "The certificates on the device for its web interface (HTTPS) are listed."
            Case DevCertTypes.SIP : Return "The certificates on the device for SIP are listed."
            Case Else : Return "The files on the device are listed."
        End Select
    End Function

    ''' <summary>
    ''' An uploaded file takes effect after a reset: the device is reset now when the user agrees,
    ''' otherwise it is marked as requiring a reset.
    ''' </summary>
    Private Sub AfterUpload()
        Dim WasReset As Boolean = False
        Try
            ' With SkipResetPrompt set, no reset is tried, so the code below marks the device as
            ' requiring a reset.
            If Not m_SkipResetPrompt Then
                If MsgBox("The device must be reset to use the new file.  Reset the device now?",
                          MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Reset Required") = MsgBoxResult.Yes Then
                    ' The same active key builds the UDP channel and is passed to ResetDevice.
                    Dim EncryptKey As String = dbAccess.EncryptComms_GetActiveKey(m_MacNum)
                    Using UDPComm As New VoipComm.clsUDPComm(EncryptKey)
                        WasReset = UDPComm.ResetDevice(m_MacNum, m_BoxRec.DevType, m_BoxRec.IPAddr, EncryptKey, False)
                    End Using
                    If WasReset Then
                        VOL_STATES.SetDoneCancel(m_MacNum)
                        UpdateMsgText("The file was uploaded and the device is resetting.", GOOD_COLOR)
                    Else
                        UpdateMsgText("The file was uploaded, but the device did not accept the reset.", FAIL_COLOR)
                    End If
                End If
            End If

            ' A declined prompt, a refused reset or a skipped prompt all mark the reset as
            ' required in the database and the main window. MainFullRefresh is set so the device
            ' tree is rebuilt.
            If Not WasReset Then
                dbAccess.Boxes_SetResetRequired(True, m_MacNum)
                frmMaine.DefInstance.SetResetRequired(True, m_MacNum)
                m_MainFullRefresh = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetButtons()
        Try
            ' Upload needs loaded device settings and at least one type. The combo is enabled only
            ' when there is more than one type to choose from.
            cmdUpload.Enabled = (Not m_AreWorking) And (m_BoxRec IsNot Nothing) And (cboType.Items.Count > 0)
            cboType.Enabled = (Not m_AreWorking) And (cboType.Items.Count > 1)
            cmdClose.Enabled = Not m_AreWorking
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
        Try
            ' UpdateMsgText is called from both the UI and worker threads. BeginInvoke posts the
            ' update without blocking the worker; the label changes later, in posting order.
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

#End Region

End Class
