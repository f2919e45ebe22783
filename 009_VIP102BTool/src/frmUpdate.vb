Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Sends the tool's stored settings to the devices of the update type set by SetUpdateType: the
''' device files are built from the database, uploaded to the device (one tar extracted on the
''' device, or file by file), and the device is marked updated and as requiring a reset. Only
''' verified devices in a state that allows an update are listed; the update starts when the form
''' loads.
''' </summary>
Friend Class frmUpdate

    ''' <summary>
    ''' Name of the tar built in the device's local cache folder for a tar update. UpdateDevice
    ''' deletes it once the send has run, whether or not the send succeeded.
    ''' </summary>
    Private Const UPDATE_TAR_FILE As String = "dataupdate.tar"

    ''' <summary>
    ''' SetUpdateType sets this before the form is shown, and frmUpdate_Load reads it to choose the
    ''' devices and the caption. A form whose type is never set updates the changed devices.
    ''' </summary>
    Private m_VerifyType As VerifyTypes = VerifyTypes.UpdateChanged
    ''' <summary>
    ''' Read only when m_VerifyType is UpdateSelected.
    ''' </summary>
    Private m_SelectedMacs As HashSet(Of String) = Nothing
    Private m_ShowReplace As Boolean = False
    Private m_Canceled As Boolean = False
    Private m_UpdateResult As Boolean = False
    ''' <summary>
    ''' True from StartUpdate until SetEnvironmentDone. While it is set, the form refuses to close
    ''' and Retry, Cancel and Close do nothing. This keeps the worker from running after FormClosed
    ''' has disposed m_Token and m_SecureTracker.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    ''' <summary>
    ''' Filled on load and read by the worker thread. It holds one record per list item, so its
    ''' count equals lv1.Items.Count.
    ''' </summary>
    Private m_BoxRecs As New List(Of dbBox)
    ''' <summary>
    ''' Never cleared, so it spans every pass the user starts with Retry. PerformUpdate counts the
    ''' devices it already holds and skips sending to them.
    ''' </summary>
    Private m_UpdatedMacs As New HashSet(Of String)
    ''' <summary>
    ''' Shared by every device in a pass; PerformUpdate clears its items at the start of each pass.
    ''' </summary>
    Private m_SecureTracker As clsSecureTracker = Nothing
    Private m_Token As Threading.CancellationTokenSource = Nothing

    ''' <summary>
    ''' NumUpdated is ByRef so that UpdateComplete can read the count back through EndInvoke along
    ''' with the Boolean result.
    ''' </summary>
    Private Delegate Function PerformUpdateDelegate(ByRef NumUpdated As Integer) As Boolean
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal Result As Boolean, ByVal NumUpdated As Integer)
    Private Delegate Sub SetItemStatusDelegate(ByVal MacNum As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)

#Region " Public Members "

    ''' <summary>
    ''' The devices to update: UpdateChanged those whose update is required, UpdateSelected the
    ''' SelectedMacs, UpdateAll every device.
    ''' </summary>
    Public Sub SetUpdateType(ByVal VerifyType As VerifyTypes, ByVal SelectedMacs As HashSet(Of String))
        ' Must be called before the form loads, because frmUpdate_Load starts the update at once
        ' with these values.
        m_VerifyType = VerifyType
        m_SelectedMacs = SelectedMacs
    End Sub

    ''' <summary>
    ''' Shown as a step of a device replacement: Close reads Continue.
    ''' </summary>
    Public Property ShowReplace As Boolean
        Get
            Return m_ShowReplace
        End Get
        Set(ByVal value As Boolean)
            m_ShowReplace = value
        End Set
    End Property

    ''' <summary>
    ''' True when the user left with Cancel.
    ''' </summary>
    Public ReadOnly Property Canceled As Boolean
        Get
            Return m_Canceled
        End Get
    End Property

    ''' <summary>
    ''' True when every device listed was updated (also when none needed it).
    ''' </summary>
    Public ReadOnly Property UpdateResult As Boolean
        Get
            Return m_UpdateResult
        End Get
    End Property

#End Region

#Region " Update Rules "

    ''' <summary>
    ''' The devices an update of VerifyType sends to: verified devices, not samples, in a state
    ''' that allows an update; for UpdateChanged those whose update is required, for UpdateSelected
    ''' the SelectedMacs (none when the selection is empty).
    ''' </summary>
    Friend Shared Function GetUpdateDevices(ByVal VerifyType As VerifyTypes, ByVal SelectedMacs As HashSet(Of String),
                                            ByRef BoxRecs As List(Of dbBox)) As Boolean
        ' A fresh list is assigned first, so the caller gets an empty list rather than Nothing
        ' when this returns early or the read fails.
        BoxRecs = New List(Of dbBox)

        Dim Conds As New BoxConditions
        Conds.StateCondition = StateConditionTypes.StateForUpdate
        Conds.VerifiedOnly = True
        Conds.ExcludeSample = True
        Select Case VerifyType
            ' No further filter applies: every verified, non-sample device in an update state is
            ' returned.
            Case VerifyTypes.UpdateAll
            Case VerifyTypes.UpdateSelected
                ' Boxes_GetAll keeps every device for an empty selection.
                If SelectedMacs Is Nothing OrElse SelectedMacs.Count = 0 Then Return True
                Conds.SelectedMacs = SelectedMacs
            ' Any other type, UpdateChanged included, narrows the list to devices flagged as
            ' requiring an update.
            Case Else
                Conds.UseUpdateRequired = True
                Conds.UpdateRequired = True
        End Select

        ' Returns the database call's result. For UpdateSelected with an empty selection, the
        ' function has already returned True with an empty list, which the form reports as nothing
        ' to update.
        Return dbAccess.Boxes_GetAll(BoxRecs, Conds)
    End Function

#End Region

#Region " Form Events "

    Private Sub frmUpdate_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            m_Canceled = False
            m_UpdateResult = False
            ' The token and the secure tracker are created here because StartUpdate, called
            ' further down, hands both to the worker thread.
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True

            Select Case m_VerifyType
                Case VerifyTypes.UpdateAll : Me.Text = "Update All Devices"
                Case VerifyTypes.UpdateSelected : Me.Text = "Update Selected Devices"
                Case Else : Me.Text = "Update Changed Devices"
            End Select
            ' With ShowReplace set, the form runs as one step of a replacement, so Close reads
            ' Continue.
            If m_ShowReplace Then cmdClose.Text = "C&ontinue"

            lv1.BeginUpdate()
            lv1.Items.Clear()
            ' A failed read leaves the list empty, and the branch below then reports that no
            ' device requires an update.
            If Not GetUpdateDevices(m_VerifyType, m_SelectedMacs, m_BoxRecs) Then m_BoxRecs = New List(Of dbBox)
            For Each BoxRec As dbBox In m_BoxRecs
                ' The item is keyed by MAC number through Name so that SetItemStatus can find the
                ' row. The shown text falls back to the MAC when the device has no name.
                Dim LvItem As New ListViewItem(If(Len(BoxRec.BoxName) = 0, BoxRec.MacNum, BoxRec.BoxName))
                LvItem.Name = BoxRec.MacNum
                LvItem.UseItemStyleForSubItems = False
                LvItem.SubItems.Add(BoxRec.MacNum)
                ' Addresses that DeviceSupport does not count as defined are shown blank.
                LvItem.SubItems.Add(If(DeviceSupport.IsDefinedAddress(BoxRec.IPAddr), BoxRec.IPAddr, ""))
                ' Empty status cell that SetItemStatus fills in during the update.
                LvItem.SubItems.Add("")
                lv1.Items.Add(LvItem)
            Next
            lv1.EndUpdate()

            ' Having nothing to send counts as success, so UpdateResult is True and Retry stays
            ' hidden.
            If lv1.Items.Count = 0 Then
                m_UpdateResult = True
                UpdateMsgText("No devices require an update.", GOOD_COLOR)
                SetButtons()
            Else
                ' The update starts without any user action; Stop is the only live control until
                ' it ends.
                StartUpdate()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmUpdate_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Cancelling the close while the worker runs keeps m_Token and m_SecureTracker alive,
            ' since FormClosed disposes both.
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmUpdate_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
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

    Private Sub cmdStop_Click(sender As Object, e As System.EventArgs) Handles cmdStop.Click
        Try
            ' This only signals the token. The worker marks each device it has not started as
            ' Stopped, and a send in progress sees the same token through RunBoxCommand. The
            ' button is disabled so the request is not sent twice.
            m_Token.Cancel()
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdRetry_Click(sender As Object, e As System.EventArgs) Handles cmdRetry.Click
        Try
            ' Retry reruns the whole list. Devices already in m_UpdatedMacs are counted without
            ' being sent again.
            If Not m_AreWorking Then StartUpdate()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            If Not m_AreWorking Then
                ' Canceled tells the caller the user left with Cancel; leaving with Close keeps it
                ' False.
                m_Canceled = True
                Me.Close()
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

#End Region

#Region " Update "

    Private Function StartUpdate() As Boolean
        Dim NumUpdated As Integer = 0
        Dim ar As IAsyncResult = Nothing

        Try
            ' Set before the worker starts so the close and button handlers see the form as busy.
            m_AreWorking = True
            ' Each pass re-runs InitCancelToken on m_Token before the worker starts.
            InitCancelToken(m_Token)
            SetButtons()
            Me.Cursor = Cursors.WaitCursor
            UpdateMsgText("Updating devices...", WORK_COLOR)

            Dim UpdateDelegate As New PerformUpdateDelegate(AddressOf PerformUpdate)
            ' PerformUpdate runs on a thread pool thread through the delegate's BeginInvoke, and
            ' UpdateComplete is called when it ends. The count is read back through EndInvoke, not
            ' through the NumUpdated local passed here.
            ar = UpdateDelegate.BeginInvoke(NumUpdated, AddressOf UpdateComplete, Nothing)
            StartUpdate = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            StartUpdate = False
        Finally
            ' If BeginInvoke never ran, no callback will reset the form. SetEnvironmentDone is
            ' called here instead, clearing the busy state and showing Retry.
            If ar Is Nothing Then SetEnvironmentDone(False, 0)
        End Try
    End Function

    ''' <summary>
    ''' The thread method. Returns True when every device listed was updated; NumUpdated counts
    ''' them.
    ''' </summary>
    Private Function PerformUpdate(ByRef NumUpdated As Integer) As Boolean
        ' A tar update needs both this registry setting and support from the device type;
        ' UpdateDevice combines the two per device.
        Dim UseTar As Boolean = GetBoolFromReg(REG_KEY_TAR_DATA_UPDATES, REG_DEF_TAR_DATA_UPDATES)
        ' Read once per pass and passed to every device.
        Dim UpdateSecs As Integer = frmScan.GetUpdateSecs()

        Try
            NumUpdated = 0
            ' Password prompting is started here and RemoveExtraPasswdNotUsed is called after the
            ' loop, so the pair brackets every device send in the pass.
            PASS_TRACK.StartPasswordPrompts()
            m_SecureTracker.ClearItems()

            For Each ListRec As dbBox In m_BoxRecs
                Dim MacNum As String = ListRec.MacNum

                ' A device updated on an earlier pass (before Retry) keeps its result.
                If m_UpdatedMacs.Contains(MacNum) Then
                    NumUpdated += 1
                    Continue For
                End If

                ' After Stop, each remaining device is only marked Stopped and not counted, so the
                ' pass returns False.
                If m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                    Continue For
                End If

                UpdateMsgText("Updating " & ListRec.IPAddr & "...", WORK_COLOR)
                If UpdateDevice(MacNum, UseTar, UpdateSecs) Then NumUpdated += 1
            Next

            PASS_TRACK.RemoveExtraPasswdNotUsed()
            ' Tells the main form there is something to save whenever any device has been updated,
            ' in this pass or an earlier one.
            If m_UpdatedMacs.Count > 0 Then frmMaine.DefInstance.SetSaveRequired(True)
            ' True only when every listed device is counted. For example, with 5 devices, 3 done
            ' on the first pass and 2 on a Retry, the second pass counts 3 + 2 = 5 and returns
            ' True.
            Return NumUpdated = m_BoxRecs.Count

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' An exception ends the pass as a failure, and NumUpdated keeps the count reached so
            ' far.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the device's files from the database, sends them, and on success records the update
    ''' (last update name and time, secure stamp, default group), clears the update-required flag
    ''' and sets reset-required, as the tool data file sent tells the device.
    ''' </summary>
    Private Function UpdateDevice(ByVal MacNum As String, ByVal UseTar As Boolean, ByVal UpdateSecs As Integer) As Boolean
        Dim BoxRec As dbBox = Nothing
        Dim FeatSet As FeatureSet = Nothing
        Dim FileStoreSet As HashSet(Of FileStoreTypes) = Nothing
        Dim WriteRes As WriteFilesResult
        Dim TarFileName As String = ""
        Dim WroteNetwork As Boolean

        Try
            ' The record is read again from the database rather than taken from m_BoxRecs, so the
            ' send uses the settings stored at this point.
            If Not dbAccess.Boxes_GetItem(BoxRec, MacNum) Then
                SetItemStatus(MacNum, "Unable to retrieve device settings.", FAIL_COLOR)
                Return False
            End If

            ' The local cache folder where the files are written before sending; without it
            ' nothing can be built.
            Dim DevPath As String = frmScan.GetDevicePath(MacNum)
            If String.IsNullOrEmpty(DevPath) Then
                SetItemStatus(MacNum, "Unable to initialize local cache.", FAIL_COLOR)
                Return False
            End If

            '--- Build the device files
            SetItemStatus(MacNum, "Creating the device files...", WORK_COLOR)
            Dim DevComm As COMM_SETTINGS = DEVINFO(BoxRec.DevType).CommSettings
            ' Per-device check: a device type that does not allow tar updates is sent file by file
            ' even when the registry asks for a tar.
            UseTar = UseTar AndAlso DEVINFO(BoxRec.DevType).AllowTarUpdates
            If UseTar Then
                TarFileName = IO.Path.Combine(DevPath, UPDATE_TAR_FILE)
                ' The tar is built with the storage folder and user name from the device type's
                ' communication settings.
                WriteRes = New clsFileWriter().WriteDataTarFile(MacNum, DevPath, True, DevComm.StorageDir, TarFileName, DevComm.UserName, Nothing)
            Else
                WriteRes = New clsFileWriter().WriteAllFiles(MacNum, DevPath, True, Nothing)
                ' The file-by-file send also needs the device's feature set, which is read only on
                ' this path.
                If WriteRes.Result AndAlso Not dbAccess.Features_GetDeviceSet(FeatSet, MacNum) Then WriteRes.Result = False
            End If
            ' Both paths read the file-store files marked to send, and a failed read fails the
            ' build.
            If WriteRes.Result AndAlso Not dbAccess.FileStore_GetSendFiles(MacNum, FileStoreSet) Then WriteRes.Result = False
            ' ToolData supplies the values recorded after the send, so a build result without it
            ' is treated as a failure.
            If Not WriteRes.Result OrElse WriteRes.ToolData Is Nothing Then
                SetItemStatus(MacNum, "The device files could not be created.", FAIL_COLOR)
                Return False
            End If

            '--- Send them
            SetItemStatus(MacNum, "Updating...", WORK_COLOR)
            ' RunBoxCommand is given the record, tracker and token and calls the lambda with the
            ' connection and a local folder. The lambda sends the tar or the separate files
            ' according to UseTar.
            Dim Result As FTPResult = frmScan.RunBoxCommand(BoxRec, m_SecureTracker, m_Token.Token, Me,
                                                            Function(bf As clsBoxFTP, LocalDir As String)
                                                                If UseTar Then Return bf.WriteDataTarToBox(LocalDir, BoxRec, TarFileName, UpdateSecs)
                                                                Return bf.WriteDataFilesToBox(LocalDir, BoxRec, FeatSet, UpdateSecs, FileStoreSet, WroteNetwork)
                                                            End Function)
            ' The tar is removed whatever the result, so a later pass builds it afresh.
            If UseTar Then FileControl.RemoveFile(TarFileName)

            If Not Result.Success Then
                ' Cancellation is checked first, so a Stop shows as Stopped even when the send
                ' also reports an error.
                If m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                ElseIf Result.BadPasswd Then
                    SetItemStatus(MacNum, "Invalid password.", FAIL_COLOR)
                ElseIf Not String.IsNullOrWhiteSpace(Result.ErrorMsg) Then
                    SetItemStatus(MacNum, Result.ErrorMsg, FAIL_COLOR)
                Else
                    SetItemStatus(MacNum, "The device could not be updated.", FAIL_COLOR)
                End If
                Return False
            End If

            '--- Record the update
            Dim ToolData As dbToolData = WriteRes.ToolData
            ' Each recording step runs even after an earlier one fails; a failure only sets Stored
            ' to False, so as much of the update as possible is recorded.
            Dim Stored As Boolean = dbAccess.Boxes_SetLastUpdate(MacNum, ToolData.LastUpdateName, ToolData.LastUpdateTime)
            If Not dbAccess.Boxes_SetSecureMainActiveStamp(MacNum, ToolData.SecureStamp) Then Stored = False
            If Not dbAccess.Boxes_SetHasDefaultGroup(MacNum, WriteRes.HasDefaultGroup) Then Stored = False
            If Not dbAccess.Boxes_SetUpdateRequired(False, MacNum) Then Stored = False
            ' Here reset-required is only ever set, never cleared, and it follows
            ' ToolData.ResetRequired from the files just built.
            If ToolData.ResetRequired AndAlso Not dbAccess.Boxes_SetResetRequired(True, MacNum) Then Stored = False
            ' Files sent from the file store are then marked as no longer to send.
            If FileStoreSet IsNot Nothing AndAlso FileStoreSet.Count > 0 Then dbAccess.FileStore_SetSendFile(MacNum, False)
            ' Brings the main form's view in line with the database flags just written.
            frmMaine.DefInstance.SetUpdateRequired(False, MacNum)
            If ToolData.ResetRequired Then frmMaine.DefInstance.SetResetRequired(True, MacNum)

            ' Added even when recording failed, because the files reached the device, so a Retry
            ' will not send to it again.
            m_UpdatedMacs.Add(MacNum)
            If Not Stored Then
                SetItemStatus(MacNum, "Updated.  The update could not be recorded.", FAIL_COLOR)
            ElseIf ToolData.ResetRequired Then
                SetItemStatus(MacNum, "Updated.  A reset is required.", GOOD_COLOR)
            Else
                SetItemStatus(MacNum, "Updated.", GOOD_COLOR)
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' Any exception shows the generic failure, and the device is not counted.
            SetItemStatus(MacNum, "The device could not be updated.", FAIL_COLOR)
            Return False
        End Try
    End Function

    Private Sub UpdateComplete(ByVal ar As IAsyncResult)
        Dim Result As Boolean
        Dim NumUpdated As Integer = 0

        Try
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformUpdateDelegate = CType(ar2.AsyncDelegate, PerformUpdateDelegate)
            ' EndInvoke returns PerformUpdate's result and fills NumUpdated through the ByRef
            ' parameter. If it throws, Result stays False and NumUpdated stays 0.
            Result = RetDelegate.EndInvoke(NumUpdated, ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs in Finally so the form always leaves the busy state, even when EndInvoke
            ' throws.
            SetEnvironmentDone(Result, NumUpdated)
        End Try
    End Sub

    Private Sub SetEnvironmentDone(ByVal Result As Boolean, ByVal NumUpdated As Integer)
        Try
            If Me.InvokeRequired Then
                ' Called from the worker's callback thread; Invoke runs this same method on the UI
                ' thread and waits for it.
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), Result, NumUpdated)
                Exit Sub
            End If

            Try
                ' UpdateResult reflects only the latest pass.
                m_UpdateResult = Result
                If Result Then
                    UpdateMsgText("All devices were updated.", GOOD_COLOR)
                Else
                    ' Produces, for example, "3 of 5 devices were updated."; the item count equals
                    ' the number of devices listed.
                    UpdateMsgText(String.Format("{0} of {1} devices were updated.", NumUpdated, lv1.Items.Count), FAIL_COLOR)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.Cursor = Cursors.Default
                ' Cleared in Finally so the form can close and the buttons come back even if the
                ' message fails.
                m_AreWorking = False
                SetButtons()
                ' Shown only after a failed pass; the SetButtons call just before it always hides
                ' Retry.
                cmdRetry.Visible = Not Result
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetButtons()
        Try
            ' Stop shows only during a pass, and Cancel and Close work only outside one.
            cmdStop.Visible = m_AreWorking
            cmdStop.Enabled = m_AreWorking
            cmdRetry.Visible = False
            cmdCancel.Enabled = Not m_AreWorking
            cmdClose.Enabled = Not m_AreWorking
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
            ' Items are keyed by MAC number in frmUpdate_Load, and a MAC with no row is ignored.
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
