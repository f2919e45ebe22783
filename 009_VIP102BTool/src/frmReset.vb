Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Lists the devices to reset and sends the reset command to the ticked ones. Without a Set call
''' all devices that can be reset are listed; SetResetUpdated lists those whose reset is required
''' and SetResetSelected the given ones. Only verified devices are listed.
''' </summary>
Friend Class frmReset

    ''' <summary>
    ''' ResetModes picks the database conditions in BuildResetConditions and the window title in
    ''' Load. All is the default when no Set call is made.
    ''' </summary>
    Friend Enum ResetModes
        All
        Updated
        Selected
    End Enum

    Private m_Mode As ResetModes = ResetModes.All
    ''' <summary>
    ''' Read only in Selected mode. The set is kept by reference, so changes the caller makes to it
    ''' before the form loads still affect the listing.
    ''' </summary>
    Private m_SelectedMacs As HashSet(Of String) = Nothing
    Private m_ShowReplace As Boolean = False
    Private m_Canceled As Boolean = False
    Private m_ResetResult As Boolean = False
    ''' <summary>
    ''' True from the moment a reset batch starts until SetEnvironmentDone finishes on the UI
    ''' thread. While it is set, Reset, Cancel, Close and closing the window do nothing.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    ''' <summary>
    ''' Filled on the worker thread with the MACs of devices that accepted the reset, and cleared at
    ''' the start of each batch. SetEnvironmentDone reads it only after PerformReset has returned.
    ''' </summary>
    Private m_ResetMacs As New HashSet(Of String)
    ''' <summary>
    ''' Stop cancels this source. PerformReset checks it only between devices, so a device already
    ''' being reset is allowed to finish. FormClosed disposes it.
    ''' </summary>
    Private m_Token As Threading.CancellationTokenSource = Nothing

    ''' <summary>
    ''' Used with BeginInvoke to run PerformReset off the UI thread. The other three delegates send
    ''' calls back to the UI thread.
    ''' </summary>
    Private Delegate Function PerformResetDelegate(ByVal ResetRecs As List(Of dbBox)) As Boolean
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal Result As Boolean)
    Private Delegate Sub SetItemStatusDelegate(ByVal MacNum As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)

#Region " Public Members "

    ''' <summary>
    ''' Load reads the mode only once, to set the title and the list, so every Set call has to be
    ''' made before the form is shown.
    ''' </summary>
    Public Sub SetResetAll()
        m_Mode = ResetModes.All
    End Sub

    ''' <summary>
    ''' List the devices whose settings were updated and that now require a reset.
    ''' </summary>
    Public Sub SetResetUpdated()
        m_Mode = ResetModes.Updated
    End Sub

    Public Sub SetResetSelected(ByVal SelectedMacs As HashSet(Of String))
        m_Mode = ResetModes.Selected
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
    ''' True when a reset was sent and every device sent to accepted it.
    ''' </summary>
    Public ReadOnly Property ResetResult As Boolean
        Get
            Return m_ResetResult
        End Get
    End Property

#End Region

#Region " Reset Rules "

    ''' <summary>
    ''' The database conditions of the devices listed: devices in a state that allows a reset,
    ''' verified and not samples; for Updated those whose reset is required; for Selected the
    ''' given devices.
    ''' </summary>
    Friend Shared Function BuildResetConditions(ByVal Mode As ResetModes, ByVal SelectedMacs As HashSet(Of String)) As BoxConditions
        Dim Conds As New BoxConditions
        ' These three conditions apply in every mode; All adds nothing to them.
        Conds.StateCondition = StateConditionTypes.StateForReset
        Conds.VerifiedOnly = True
        Conds.ExcludeSample = True
        Select Case Mode
            Case ResetModes.Updated
                Conds.UseResetRequired = True
                Conds.ResetRequired = True
            Case ResetModes.Selected
                ' An empty selection selects nothing rather than every device: Boxes_GetAll keeps
                ' every device for an empty set, so a blank MAC, which no device has, stands in.
                Conds.SelectedMacs = If(SelectedMacs IsNot Nothing AndAlso SelectedMacs.Count > 0, SelectedMacs, New HashSet(Of String) From {""})
        End Select
        Return Conds
    End Function

#End Region

#Region " Form Events "

    Private Sub frmReset_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            ' Both results are cleared, so a form instance shown again starts with no outcome.
            m_Canceled = False
            m_ResetResult = False
            InitCancelToken(m_Token)

            Select Case m_Mode
                Case ResetModes.Updated : Me.Text = "Reset Updated Devices"
                Case ResetModes.Selected : Me.Text = "Reset Selected Devices"
                Case Else : Me.Text = "Reset All Devices"
            End Select
            ' The ampersand makes Alt+O the access key of the renamed button.
            If m_ShowReplace Then cmdClose.Text = "C&ontinue"

            LoadDevices()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmReset_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Blocks every way of closing, including the title bar, while the worker thread still
            ' updates the list and the label.
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmReset_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If m_Token IsNot Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            If Not m_AreWorking Then
                ' Canceled is set only when no reset is running, so a click during a batch leaves
                ' the outcome untouched.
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

    Private Sub cmdStop_Click(sender As Object, e As System.EventArgs) Handles cmdStop.Click
        Try
            ' The Stop button is visible only during a batch. Disabling it after the click makes
            ' the cancel a single request; devices not yet reached get "Stopped.".
            m_Token.Cancel()
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdReset_Click(sender As Object, e As System.EventArgs) Handles cmdReset.Click
        Dim ResetRecs As New List(Of dbBox)
        Dim ar As IAsyncResult = Nothing

        Try
            If m_AreWorking Then Exit Sub

            For Each LvItem As ListViewItem In lv1.Items
                ' Tag holds the dbBox record that LoadDevices attached to each row.
                If LvItem.Checked Then ResetRecs.Add(CType(LvItem.Tag, dbBox))
            Next
            If ResetRecs.Count = 0 Then
                MsgBox("No devices have been selected to reset.", MsgBoxStyle.Exclamation, "Devices Required")
                Exit Sub
            End If

            ' The flag is set before SetButtons, so Reset, Cancel, Close and the list are disabled
            ' before the worker starts.
            m_AreWorking = True
            SetButtons()
            InitCancelToken(m_Token)
            Me.Cursor = Cursors.WaitCursor
            UpdateMsgText("Resetting devices...", WORK_COLOR)

            Dim ResetDelegate As New PerformResetDelegate(AddressOf PerformReset)
            ' PerformReset runs on a thread-pool thread, and ResetComplete is called there when it
            ' returns.
            ar = ResetDelegate.BeginInvoke(ResetRecs, AddressOf ResetComplete, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Unlocks the form with a False result when the batch had begun but no async call was
            ' started, for example when setting up the token throws. An early Exit Sub leaves
            ' m_AreWorking False, so that path skips this.
            If m_AreWorking And ar Is Nothing Then SetEnvironmentDone(False)
        End Try
    End Sub

#End Region

#Region " Reset "

    ''' <summary>
    ''' Returns False only on an exception. An empty query result still returns True and shows the
    ''' "no devices" message.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim BoxRecs As List(Of dbBox) = Nothing

        Try
            lv1.BeginUpdate()
            lv1.Items.Clear()

            If dbAccess.Boxes_GetAll(BoxRecs, BuildResetConditions(m_Mode, m_SelectedMacs)) Then
                For Each BoxRec As dbBox In BoxRecs
                    Dim LvItem As New ListViewItem(If(Len(BoxRec.BoxName) = 0, BoxRec.MacNum, BoxRec.BoxName))
                    ' The MAC is the item key, which lets SetItemStatus find the row with
                    ' ContainsKey.
                    LvItem.Name = BoxRec.MacNum
                    LvItem.Tag = BoxRec
                    ' Without this the list would ignore the ForeColor that SetItemStatus gives to
                    ' a single subitem.
                    LvItem.UseItemStyleForSubItems = False
                    LvItem.SubItems.Add(BoxRec.MacNum)
                    LvItem.SubItems.Add(If(DeviceSupport.IsDefinedAddress(BoxRec.IPAddr), BoxRec.IPAddr, ""))
                    LvItem.SubItems.Add(If(BoxRec.ResetRequired, "Reset required.", ""))
                    ' Every listed device starts ticked, so pressing Reset right away sends to all
                    ' of them.
                    LvItem.Checked = True
                    lv1.Items.Add(LvItem)
                Next
            End If

            If lv1.Items.Count = 0 Then
                UpdateMsgText("No devices require a reset.", GOOD_COLOR)
            ElseIf m_ShowReplace Then
                UpdateMsgText("The devices listed must be reset before continuing.", WORK_COLOR)
            Else
                UpdateMsgText("Reset the devices listed.", WORK_COLOR)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' Runs in Finally, so the list repaints and Reset is enabled to match the item count
            ' even after an error.
            lv1.EndUpdate()
            SetButtons()
        End Try
    End Function

    ''' <summary>
    ''' The thread method: sends the reset to each device and clears its reset-required flag once
    ''' the device accepted it. Returns True when every device accepted the reset.
    ''' </summary>
    Private Function PerformReset(ByVal ResetRecs As List(Of dbBox)) As Boolean
        ' Runs on the worker thread. It touches the list only through SetItemStatus, which posts
        ' each change to the UI thread.
        Dim AllReset As Boolean = True

        Try
            m_ResetMacs.Clear()
            For Each BoxRec As dbBox In ResetRecs
                ' Once Stop is pressed, every remaining device is marked "Stopped." and counts as
                ' not reset, so the batch result is False.
                If m_Token.IsCancellationRequested Then
                    SetItemStatus(BoxRec.MacNum, "Stopped.", FAIL_COLOR)
                    AllReset = False
                    Continue For
                End If

                SetItemStatus(BoxRec.MacNum, "Resetting...", WORK_COLOR)
                ' The device's active key is read for each device, and used both to build the UDP
                ' object and in the reset call.
                Dim EncryptKey As String = dbAccess.EncryptComms_GetActiveKey(BoxRec.MacNum)
                Dim WasReset As Boolean
                Using UDPComm As New VoipComm.clsUDPComm(EncryptKey)
                    WasReset = UDPComm.ResetDevice(BoxRec.MacNum, BoxRec.DevType, BoxRec.IPAddr, EncryptKey, False)
                End Using

                If WasReset Then
                    ' The MAC is recorded before the flags are cleared, so the wait form watches
                    ' this device even if a later step throws.
                    m_ResetMacs.Add(BoxRec.MacNum)
                    VOL_STATES.SetDoneCancel(BoxRec.MacNum)
                    dbAccess.Boxes_SetResetRequired(False, BoxRec.MacNum)
                    frmMaine.DefInstance.SetResetRequired(False, BoxRec.MacNum)
                    SetItemStatus(BoxRec.MacNum, "Reset sent.", GOOD_COLOR)
                Else
                    AllReset = False
                    SetItemStatus(BoxRec.MacNum, "The device did not accept the reset.", FAIL_COLOR)
                End If
            Next

            ' Only when the database reports that no device still needs a reset is
            ' SetResetRequired called with a blank MAC.
            If Not dbAccess.Boxes_AnyRequireReset(False) Then
                frmMaine.DefInstance.SetResetRequired(False, "")
            End If

            ' For example, 3 devices with 3 accepted gives True, while 2 accepted and 1 refused
            ' gives False. The count test makes a batch in which no device accepted give False.
            Return AllReset And (m_ResetMacs.Count > 0)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' Devices that accepted before the exception stay in m_ResetMacs, so the wait form can
            ' still watch them.
            Return False
        End Try
    End Function

    Private Sub ResetComplete(ByVal ar As IAsyncResult)
        Dim Result As Boolean

        Try
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformResetDelegate = CType(ar2.AsyncDelegate, PerformResetDelegate)
            ' EndInvoke returns PerformReset's value and completes the BeginInvoke. If it throws,
            ' Result stays False.
            Result = RetDelegate.EndInvoke(ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Called in Finally so the form is always unlocked, whatever EndInvoke did.
            SetEnvironmentDone(Result)
        End Try
    End Sub

    Private Sub SetEnvironmentDone(ByVal Result As Boolean)
        Try
            If Me.InvokeRequired Then
                ' Invoke waits, so the thread-pool callback stays blocked until the UI thread,
                ' including any wait dialog, is done.
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), Result)
                Exit Sub
            End If

            Try
                ' A True result disables Reset through SetButtons, so a successful batch cannot be
                ' sent twice. After a partial failure Reset stays enabled for a retry.
                m_ResetResult = Result
                If Result Then
                    UpdateMsgText("The devices were reset.", GOOD_COLOR)
                Else
                    UpdateMsgText("Not all devices could be reset.", FAIL_COLOR)
                End If

                ' Waits until the devices report back after their restart.
                If (m_ResetMacs.Count > 0) AndAlso GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET) Then
                    Dim WaitForm As New frmResetWait
                    ' Passes a copy, so the dialog keeps its own set while the next PerformReset
                    ' clears m_ResetMacs.
                    WaitForm.WaitMacs = New HashSet(Of String)(m_ResetMacs)
                    WaitForm.ShowDialog(Me)
                    ' Without AllComplete the earlier result message stays.
                    If WaitForm.AllComplete Then UpdateMsgText("The devices were reset and are running again.", GOOD_COLOR)
                    WaitForm.Dispose()
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                ' Runs in Finally, so the cursor, the flag and the buttons are restored even if
                ' the wait dialog throws.
                Me.Cursor = Cursors.Default
                m_AreWorking = False
                SetButtons()
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetButtons()
        Try
            ' Reset and Stop swap places: only one of them is visible at a time, depending on the
            ' working state.
            cmdReset.Visible = Not m_AreWorking
            cmdStop.Visible = m_AreWorking
            cmdStop.Enabled = m_AreWorking
            ' Reset needs at least one listed device and no successful batch yet.
            cmdReset.Enabled = (lv1.Items.Count > 0) And Not m_ResetResult
            cmdCancel.Enabled = Not m_AreWorking
            cmdClose.Enabled = Not m_AreWorking
            lv1.Enabled = Not m_AreWorking
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
        Try
            If lblMsg.InvokeRequired Then
                ' BeginInvoke posts the change and returns, so the worker never waits on the UI
                ' thread.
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
            ' A MAC that has no row is ignored. Posted updates run in order, so "Resetting..."
            ' always comes before the final status of the same device.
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
