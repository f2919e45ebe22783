Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Clears the DNS server settings from the ticked devices. The device's network file is changed
''' and the device resets; the tool's records lose the DNS servers as well. SingleMac limits the
''' list to one device. ChangedMacs returns the devices cleared.
''' </summary>
Friend Class frmClearDNS

    ''' <summary>
    ''' Empty means every verified device is listed; a MAC restricts the list to that one device and
    ''' drops the verified-only condition in LoadDevices.
    ''' </summary>
    Private m_SingleMac As String = ""
    ''' <summary>
    ''' PerformClear adds to this set on the worker thread. It is read on the UI thread only after
    ''' the run finishes, in SetEnvironmentDone and FormClosed. Because it is a set, a MAC is
    ''' counted once.
    ''' </summary>
    Private m_ChangedMacs As New HashSet(Of String)
    ''' <summary>
    ''' Set from a confirmed Clear until SetEnvironmentDone finishes. While it is set, closing the
    ''' form and starting a second run are blocked, and SetButtons swaps the Clear and Stop buttons.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    ''' <summary>
    ''' Holds the number of ticked devices when the run starts. It is the "of N" figure in the final
    ''' message.
    ''' </summary>
    Private m_NumTried As Integer = 0
    Private m_SecureTracker As clsSecureTracker = Nothing
    Private m_Token As Threading.CancellationTokenSource = Nothing

    ''' <summary>
    ''' PerformClear runs on a pool thread through BeginInvoke on this delegate. ClearComplete
    ''' collects its Integer result with EndInvoke.
    ''' </summary>
    Private Delegate Function PerformClearDelegate(ByVal ClearRecs As List(Of dbBox)) As Integer
    ''' <summary>
    ''' The next three delegates let worker-thread calls re-enter their methods on the UI thread.
    ''' </summary>
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal NumCleared As Integer, ByVal NumTried As Integer)
    Private Delegate Sub SetItemStatusDelegate(ByVal MacNum As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)

#Region " Public Members "

    ''' <summary>
    ''' Clear the DNS settings of this device only.
    ''' </summary>
    Public Property SingleMac As String
        Get
            Return m_SingleMac
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string, so the getter never returns Nothing.
            m_SingleMac = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The devices whose DNS settings were cleared; never Nothing.
    ''' </summary>
    Public ReadOnly Property ChangedMacs As HashSet(Of String)
        Get
            Return m_ChangedMacs
        End Get
    End Property

#End Region

#Region " Form Events "

    Private Sub frmClearDNS_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True
            LoadDevices()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmClearDNS_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' This also stops the title-bar close button during a run, not only cmdClose.
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmClearDNS_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If m_Token IsNot Nothing Then
                m_Token.Dispose()
                m_Token = Nothing
            End If
            If m_SecureTracker IsNot Nothing Then
                m_SecureTracker.Dispose()
                m_SecureTracker = Nothing
            End If
            ' The main display is refreshed only when at least one device was cleared.
            If m_ChangedMacs.Count > 0 Then
                frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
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
            ' This only requests a stop. PerformClear checks the token before each device and
            ' after a failed command, so the device in progress can still finish. The button is
            ' disabled so the request is made once.
            m_Token.Cancel()
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdClear_Click(sender As Object, e As System.EventArgs) Handles cmdClear.Click
        Dim ClearRecs As New List(Of dbBox)
        Dim ar As IAsyncResult = Nothing

        Try
            If m_AreWorking Then Exit Sub

            For Each LvItem As ListViewItem In lv1.Items
                ' Tag holds the dbBox that LoadDevices stored for the row.
                If LvItem.Checked Then ClearRecs.Add(CType(LvItem.Tag, dbBox))
            Next
            If ClearRecs.Count = 0 Then
                MsgBox("No devices have been selected.", MsgBoxStyle.Exclamation, "Devices Required")
                Exit Sub
            End If
            If MsgBox("The DNS settings will be cleared and the selected devices will reset.  Do you want to continue?",
                      MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Clear DNS Settings") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            m_AreWorking = True
            ' This is set before the worker starts, because ClearComplete reads it for the final
            ' message.
            m_NumTried = ClearRecs.Count
            InitCancelToken(m_Token)
            SetButtons()
            Me.Cursor = Cursors.WaitCursor
            UpdateMsgText("Clearing DNS settings...", WORK_COLOR)

            Dim ClearDelegate As New PerformClearDelegate(AddressOf PerformClear)
            ' ClearComplete is the callback and runs on the worker thread after PerformClear
            ' returns. A non-Nothing ar marks that the worker was started.
            ar = ClearDelegate.BeginInvoke(ClearRecs, AddressOf ClearComplete, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' If an exception hits after m_AreWorking was set but before BeginInvoke returned, no
            ' callback will come. This call resets the form with 0 cleared. The early Exit Sub
            ' paths leave m_AreWorking False and skip it.
            If m_AreWorking And ar Is Nothing Then SetEnvironmentDone(0, m_NumTried)
        End Try
    End Sub

#End Region

#Region " Clear DNS "

    ''' <summary>
    ''' The devices listed: those in a state that allows clearing DNS, whose type uses DNS, never
    ''' samples, and (unless one device was given) verified.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim BoxRecs As List(Of dbBox) = Nothing

        Try
            lv1.BeginUpdate()
            lv1.Items.Clear()

            Dim Conds As New BoxConditions
            Conds.StateCondition = StateConditionTypes.StateForClearDNS
            Conds.ExcludeSample = True
            ' In single-device mode only SelectedMacs limits the query, so an unverified device
            ' can still be listed.
            If Len(m_SingleMac) > 0 Then
                Conds.SelectedMacs = New HashSet(Of String) From {m_SingleMac}
            Else
                Conds.VerifiedOnly = True
            End If

            If dbAccess.Boxes_GetAll(BoxRecs, Conds) Then
                For Each BoxRec As dbBox In BoxRecs
                    ' Devices whose type has IgnoresDNS set are never listed.
                    If DEVINFO(BoxRec.DevType).IgnoresDNS Then Continue For
                    Dim NetRec As dbNetwork = Nothing
                    Dim DnsText As String = ""
                    If dbAccess.Network_GetItem(NetRec, BoxRec.MacNum) Then
                        DnsText = Trim(NetRec.DNS1 & " " & NetRec.DNS2)
                    End If

                    ' The first column falls back to the MAC when the box has no name.
                    Dim LvItem As New ListViewItem(If(Len(BoxRec.BoxName) = 0, BoxRec.MacNum, BoxRec.BoxName))
                    ' The MAC is the item key that SetItemStatus looks up.
                    LvItem.Name = BoxRec.MacNum
                    LvItem.Tag = BoxRec
                    ' Turning this off lets SetItemStatus colour the status sub-item alone.
                    LvItem.UseItemStyleForSubItems = False
                    LvItem.SubItems.Add(BoxRec.MacNum)
                    LvItem.SubItems.Add(If(DeviceSupport.IsDefinedAddress(BoxRec.IPAddr), BoxRec.IPAddr, ""))
                    LvItem.SubItems.Add(If(Len(DnsText) > 0, "DNS: " & DnsText, ""))
                    ' Every listed device starts ticked.
                    LvItem.Checked = True
                    lv1.Items.Add(LvItem)
                Next
            End If

            If lv1.Items.Count = 0 Then
                UpdateMsgText("No devices are available for clearing DNS settings.", FAIL_COLOR)
            Else
                UpdateMsgText("Clear the DNS server settings from the devices selected.", WORK_COLOR)
            End If
            ' True is returned even when no device is listed; False comes only from an exception.
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            lv1.EndUpdate()
            ' SetButtons runs after the list is filled, so the Clear button is enabled only when
            ' rows exist.
            SetButtons()
        End Try
    End Function

    ''' <summary>
    ''' The thread method. Returns the number of devices cleared.
    ''' </summary>
    Private Function PerformClear(ByVal ClearRecs As List(Of dbBox)) As Integer
        Dim NumCleared As Integer = 0
        ' Read once and passed to every ClearDNSFromNetwork call in the loop.
        Dim UpdateSecs As Integer = frmScan.GetUpdateSecs()

        Try
            PASS_TRACK.StartPasswordPrompts()
            ' The tracker's items are cleared at the start of each run.
            m_SecureTracker.ClearItems()

            For Each BoxRec As dbBox In ClearRecs
                Dim MacNum As String = BoxRec.MacNum

                ' After a stop, the remaining devices are not contacted, but each still gets
                ' "Stopped." so every row shows an outcome.
                If m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                    Continue For
                End If

                SetItemStatus(MacNum, "Clearing...", WORK_COLOR)
                ' The lambda performs the clear through the connection that RunBoxCommand
                ' supplies. The token is passed in so a stop can reach the command.
                Dim Result As FTPResult = frmScan.RunBoxCommand(BoxRec, m_SecureTracker, m_Token.Token, Me,
                                                                Function(bf As clsBoxFTP, DevPath As String) bf.ClearDNSFromNetwork(DevPath, UpdateSecs))
                If Result.Success Then
                    ' The tool's record follows the device.
                    Dim NetRec As dbNetwork = Nothing
                    If dbAccess.Network_GetItem(NetRec, MacNum) Then
                        ' Only the two DNS fields are blanked; the other fields are written back
                        ' from the stored record. If the record cannot be read, it is left
                        ' unchanged.
                        dbAccess.Network_UpdateBasicFull(MacNum, NetRec.EditDHCP, NetRec.EditIP, NetRec.NetMask, NetRec.Gateway, "", "")
                    End If
                    VOL_STATES.SetDoneCancel(MacNum)
                    m_ChangedMacs.Add(MacNum)
                    NumCleared += 1
                    SetItemStatus(MacNum, "DNS settings cleared.  The device is resetting.", GOOD_COLOR)
                ElseIf m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                ElseIf Result.BadPasswd Then
                    SetItemStatus(MacNum, "Invalid password.", FAIL_COLOR)
                ElseIf Not String.IsNullOrWhiteSpace(Result.ErrorMsg) Then
                    SetItemStatus(MacNum, Result.ErrorMsg, FAIL_COLOR)
                Else
                    SetItemStatus(MacNum, "The DNS settings could not be cleared.", FAIL_COLOR)
                End If
            Next
            PASS_TRACK.RemoveExtraPasswdNotUsed()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        ' After an exception, this is the count of devices cleared before it.
        Return NumCleared
    End Function

    Private Sub ClearComplete(ByVal ar As IAsyncResult)
        Dim NumCleared As Integer = 0

        Try
            ' For a delegate BeginInvoke, the IAsyncResult is an AsyncResult whose AsyncDelegate
            ' is the PerformClearDelegate. EndInvoke returns its value and rethrows any exception
            ' from the worker.
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformClearDelegate = CType(ar2.AsyncDelegate, PerformClearDelegate)
            NumCleared = RetDelegate.EndInvoke(ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' The form is reset even when EndInvoke throws; the count stays 0 in that case.
            SetEnvironmentDone(NumCleared, m_NumTried)
        End Try
    End Sub

    Private Sub SetEnvironmentDone(ByVal NumCleared As Integer, ByVal NumTried As Integer)
        Try
            ' Invoke, not BeginInvoke, so the worker thread waits while the UI finishes, including
            ' the modal wait form.
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), NumCleared, NumTried)
                Exit Sub
            End If

            Try
                ' Success needs every tried device cleared. For example, 3 of 3 gives the success
                ' text, while 2 of 3 gives "2 of 3" in the fail colour.
                If NumCleared = NumTried And NumTried > 0 Then
                    UpdateMsgText("The DNS settings were cleared.", GOOD_COLOR)
                Else
                    UpdateMsgText(String.Format("The DNS settings of {0} of {1} devices were cleared.", NumCleared, NumTried), FAIL_COLOR)
                End If

                ' Waits until the devices report back after their restart.
                If (m_ChangedMacs.Count > 0) AndAlso GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET) Then
                    Dim WaitForm As New frmResetWait
                    ' The wait form gets its own copy of the set.
                    WaitForm.WaitMacs = New HashSet(Of String)(m_ChangedMacs)
                    ' While this modal form is open, m_AreWorking stays True, so this form cannot
                    ' be closed.
                    WaitForm.ShowDialog(Me)
                    WaitForm.Dispose()
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                ' These resets run even if the wait form throws.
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
            cmdClear.Visible = Not m_AreWorking
            ' The Clear button is hidden during a run and enabled only when the list has rows.
            cmdClear.Enabled = lv1.Items.Count > 0
            cmdStop.Visible = m_AreWorking
            cmdStop.Enabled = m_AreWorking
            cmdClose.Enabled = Not m_AreWorking
            lv1.Enabled = Not m_AreWorking
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
        Try
            If lblMsg.InvokeRequired Then
                ' BeginInvoke queues the update without making the worker wait for the UI.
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
            ' A status for a MAC with no row is ignored.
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
