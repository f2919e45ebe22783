Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Recovers devices that no longer answer scans: each ticked device is contacted at the address
''' last recorded for it, its identity is checked, the scan record the tool stored on it is read
''' back, and the device is stored as recovered and its files loaded. SingleMac limits the list
''' to one device.
''' </summary>
Friend Class frmRecovery

    ''' <summary>
    ''' Empty means every device that qualifies. The setter turns Nothing into "" so that Len checks
    ''' stay simple.
    ''' </summary>
    Private m_SingleMac As String = ""
    ''' <summary>
    ''' Set on the worker thread once any device record is stored, even when loading its files fails
    ''' afterwards. For that reason it can be True while the recovered count is 0.
    ''' </summary>
    Private m_ChangesMade As Boolean = False
    ''' <summary>
    ''' True from the Recover click until SetEnvironmentDone. While it is True, closing and a second
    ''' run are refused.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    ''' <summary>
    ''' One tracker is shared by every device in a run and cleared at the start of each run. It is
    ''' disposed when the form closes.
    ''' </summary>
    Private m_SecureTracker As clsSecureTracker = Nothing
    ''' <summary>
    ''' InitCancelToken renews the token for each run. Stop cancels it, and the worker checks it
    ''' between devices and after a failed contact.
    ''' </summary>
    Private m_Token As Threading.CancellationTokenSource = Nothing

    ''' <summary>
    ''' The delegates are used to run the recovery with BeginInvoke and to marshal UI updates back
    ''' from the worker thread.
    ''' </summary>
    Private Delegate Function PerformRecoveryDelegate(ByVal RecoverRecs As List(Of dbBox)) As Integer
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal NumRecovered As Integer, ByVal NumTried As Integer)
    Private Delegate Sub SetItemStatusDelegate(ByVal MacNum As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)

    ''' <summary>
    ''' Number of ticked devices in the current run. RecoveryComplete reads it to report "recovered
    ''' of tried".
    ''' </summary>
    Private m_NumTried As Integer = 0

#Region " Public Members "

    ''' <summary>
    ''' Recover this device only.
    ''' </summary>
    Public Property SingleMac As String
        Get
            Return m_SingleMac
        End Get
        Set(ByVal value As String)
            m_SingleMac = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' True once a device was stored as recovered.
    ''' </summary>
    Public ReadOnly Property ChangesMade As Boolean
        Get
            Return m_ChangesMade
        End Get
    End Property

#End Region

#Region " Recovery Rules "

    ''' <summary>
    ''' The devices offered for recovery: those whose state allows it (not found, or needing a
    ''' rescan, or recovered before), never samples; with SingleMac only that device.
    ''' </summary>
    Friend Shared Function PickRecoveryBoxes(ByVal BoxRecs As List(Of dbBox), ByVal SingleMac As String) As List(Of dbBox)
        ' A sample device is skipped first. SingleMac then filters by a case-insensitive MAC
        ' match, and the device's scan state decides the rest. A Nothing list gives an empty
        ' result.
        Dim Picked As New List(Of dbBox)
        If BoxRecs IsNot Nothing Then
            For Each BoxRec As dbBox In BoxRecs
                If DeviceInfo.IsSampleDevice(BoxRec.MacNum) Then Continue For
                If Len(SingleMac) > 0 AndAlso StrComp(BoxRec.MacNum, SingleMac, CompareMethod.Text) <> 0 Then Continue For
                If DeviceInfo.StateAllowsRecovery(BoxRec.ScanState, BoxRec.WasRecovered) Then Picked.Add(BoxRec)
            Next
        End If
        Return Picked
    End Function

#End Region

#Region " Form Events "

    Private Sub frmRecovery_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            ' The token exists from the start so that Stop and the worker never see Nothing.
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True
            LoadDevices()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmRecovery_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Closing is refused while a run is active, including through the window's close box,
            ' since the worker still uses the tracker and the list.
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmRecovery_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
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
            ' Cancelling does not stop at once. The token reaches the device commands in progress,
            ' and each device not yet started is marked Stopped.
            m_Token.Cancel()
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdRecover_Click(sender As Object, e As System.EventArgs) Handles cmdRecover.Click
        Dim RecoverRecs As New List(Of dbBox)
        Dim ar As IAsyncResult = Nothing

        Try
            If m_AreWorking Then Exit Sub

            For Each LvItem As ListViewItem In lv1.Items
                ' Each item's Tag holds the dbBox that LoadDevices attached, so the worker gets
                ' the stored records and not text from the list.
                If LvItem.Checked Then RecoverRecs.Add(CType(LvItem.Tag, dbBox))
            Next
            If RecoverRecs.Count = 0 Then
                MsgBox("No devices have been selected for recovery.", MsgBoxStyle.Exclamation, "Devices Required")
                Exit Sub
            End If

            ' The working state is set before the worker starts, so the buttons lock and closing
            ' is refused from the first moment.
            m_AreWorking = True
            m_NumTried = RecoverRecs.Count
            InitCancelToken(m_Token)
            SetButtons()
            Me.Cursor = Cursors.WaitCursor
            UpdateMsgText("Recovering devices...", WORK_COLOR)

            Dim RecoveryDelegate As New PerformRecoveryDelegate(AddressOf PerformRecovery)
            ' PerformRecovery runs on a thread-pool thread, and RecoveryComplete is called on that
            ' thread when it ends.
            ar = RecoveryDelegate.BeginInvoke(RecoverRecs, AddressOf RecoveryComplete, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' When an exception comes before the worker starts, ar is still Nothing, so the UI is
            ' restored here. For example, 2 tried gives "0 of 2 devices were recovered."
            If m_AreWorking And ar Is Nothing Then SetEnvironmentDone(0, m_NumTried)
        End Try
    End Sub

#End Region

#Region " Recovery "

    Private Function LoadDevices() As Boolean
        Dim BoxRecs As List(Of dbBox) = Nothing

        Try
            lv1.BeginUpdate()
            lv1.Items.Clear()

            ' Sample devices are excluded both by the query and by PickRecoveryBoxes.
            If dbAccess.Boxes_GetAll(BoxRecs, New BoxConditions With {.ExcludeSample = True}) Then
                For Each BoxRec As dbBox In PickRecoveryBoxes(BoxRecs, m_SingleMac)
                    Dim LvItem As New ListViewItem(If(Len(BoxRec.BoxName) = 0, BoxRec.MacNum, BoxRec.BoxName))
                    ' The MAC is the item key, and SetItemStatus finds the row by it.
                    LvItem.Name = BoxRec.MacNum
                    LvItem.Tag = BoxRec
                    ' Without this setting, the status sub-item could not have its own color.
                    LvItem.UseItemStyleForSubItems = False
                    LvItem.SubItems.Add(BoxRec.MacNum)
                    LvItem.SubItems.Add(If(DeviceSupport.IsDefinedAddress(BoxRec.IPAddr), BoxRec.IPAddr, ""))
                    ' Empty status column, filled in by SetItemStatus during a run.
                    LvItem.SubItems.Add("")
                    LvItem.Checked = True
                    lv1.Items.Add(LvItem)
                Next
            End If

            If lv1.Items.Count = 0 Then
                UpdateMsgText("No devices require recovery.", GOOD_COLOR)
            Else
                UpdateMsgText("The devices listed did not answer the last scan.  Recovery contacts each one at its last known IP address.", WORK_COLOR)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            lv1.EndUpdate()
            ' In the Finally block, the Recover button is enabled even when loading fails, but
            ' only when the list has items.
            SetButtons()
        End Try
    End Function

    ''' <summary>
    ''' The thread method. Returns the number of devices recovered and loaded.
    ''' </summary>
    Private Function PerformRecovery(ByVal RecoverRecs As List(Of dbBox)) As Integer
        Dim NumRecovered As Integer = 0
        Dim StatusMsg As String = ""

        Try
            ' The password prompts are started for the run and, after the loop,
            ' RemoveExtraPasswdNotUsed is called.
            PASS_TRACK.StartPasswordPrompts()
            m_SecureTracker.ClearItems()

            For Each BoxRec As dbBox In RecoverRecs
                Dim MacNum As String = BoxRec.MacNum
                Dim RecData As dbRecoveryData = Nothing
                Dim DiscInfo As VoipComm.DiscoveryInfo = Nothing

                If m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                    Continue For
                End If
                If Not DeviceSupport.IsDefinedAddress(BoxRec.IPAddr) Then
                    SetItemStatus(MacNum, "No IP address is known for this device.", FAIL_COLOR)
                    Continue For
                End If

                SetItemStatus(MacNum, "Contacting the device...", WORK_COLOR)
                ' The lambda captures RecData, so the recovery data read by GetRecoveryData is
                ' available here even when the command reports failure.
                Dim Result As FTPResult = frmScan.RunBoxCommand(BoxRec, m_SecureTracker, m_Token.Token, Me,
                                                                Function(bf As clsBoxFTP, DevPath As String) bf.GetRecoveryData(DevPath, RecData))
                If Not Result.Success Then
                    ' The identity check comes first, so a different device answering at the
                    ' address is reported ahead of a password or contact failure.
                    If RecData IsNot Nothing AndAlso Len(RecData.MacNum) > 0 AndAlso StrComp(RecData.MacNum, MacNum, CompareMethod.Text) <> 0 Then
                        SetItemStatus(MacNum, "Another device (" & RecData.MacNum & ") answers at this address.", FAIL_COLOR)
                    ElseIf Result.BadPasswd Then
                        SetItemStatus(MacNum, "Invalid password.", FAIL_COLOR)
                    ElseIf m_Token.IsCancellationRequested Then
                        SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                    Else
                        SetItemStatus(MacNum, "The device could not be contacted.", FAIL_COLOR)
                    End If
                    Continue For
                End If

                ' The scan record the tool left on the device describes it as a scan would; without
                ' it the device is described from its stored record.
                If Len(RecData.RecoveryFile) = 0 OrElse
                   Not New clsFileReader().ReadScanDataFile(RecData.RecoveryFile, DiscInfo) OrElse
                   StrComp(DiscInfo.MacNum, MacNum, CompareMethod.Text) <> 0 Then
                    ' The fallback describes the device from its stored record. It is used when
                    ' the file is missing, unreadable or names another MAC.
                    DiscInfo = VoipComm.DiscoveryHelper.BuildScanReplyFromBox(BoxRec)
                End If
                ' The address is always forced to the one the device was reached at, whatever the
                ' scan record holds.
                DiscInfo.IPAddr = BoxRec.IPAddr

                Dim NewBox As dbBox = VoipComm.DiscoveryHelper.BuildBoxFromInfo(DiscInfo, False, True, False, USE_SECURE_COMM)
                ' A device that cannot be stored is skipped. It does not count as a change, and no
                ' files are loaded for it.
                If NewBox Is Nothing OrElse Not dbAccess.Boxes_AddEdit(New List(Of dbBox) From {NewBox}, False) Then
                    SetItemStatus(MacNum, "The device could not be stored.", FAIL_COLOR)
                    Continue For
                End If
                m_ChangesMade = True

                If DeviceInfo.StateAllowsGettingFiles(NewBox.ScanState) Then
                    SetItemStatus(MacNum, "Loading...", WORK_COLOR)
                    ' The rows of the device's earlier load are cleared, so that its files are read in anew.
                    dbAccess.Devices_RemoveBoxData(MacNum, False)
                    ' Only a result of StateLoaded marks the device as recovered and counts it. A
                    ' device that is stored but not loaded is reported as a failure.
                    If frmScan.LoadDeviceFiles(NewBox, m_SecureTracker, m_Token.Token, Me, StatusMsg) = ScanStates.StateLoaded Then
                        dbAccess.Boxes_SetWasRecovered(MacNum, True)
                        NumRecovered += 1
                        SetItemStatus(MacNum, "Recovered.  " & StatusMsg, GOOD_COLOR)
                    Else
                        SetItemStatus(MacNum, "Recovered, but not loaded.  " & StatusMsg, FAIL_COLOR)
                    End If
                Else
                    SetItemStatus(MacNum, "Recovered, but the device cannot be loaded in its state.", FAIL_COLOR)
                End If
            Next
            PASS_TRACK.RemoveExtraPasswdNotUsed()

            ' IP conflicts are flagged again only when at least one record was stored.
            If m_ChangesMade Then
                PerformFlagIPConflicts()
            End If
        Catch ex As Exception
            ' An exception ends the loop early, and the count so far is still returned.
            Trace.WriteLine(ex.ToString())
        End Try

        Return NumRecovered
    End Function

    Private Sub RecoveryComplete(ByVal ar As IAsyncResult)
        Dim NumRecovered As Integer = 0

        Try
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformRecoveryDelegate = CType(ar2.AsyncDelegate, PerformRecoveryDelegate)
            ' EndInvoke collects the worker's result and ends the asynchronous call. The Finally
            ' block restores the UI even if this throws.
            NumRecovered = RetDelegate.EndInvoke(ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            SetEnvironmentDone(NumRecovered, m_NumTried)
        End Try
    End Sub

    ''' <summary>
    ''' Invoke waits for the UI thread, so the working state is cleared before the worker thread
    ''' finishes its callback.
    ''' </summary>
    Private Sub SetEnvironmentDone(ByVal NumRecovered As Integer, ByVal NumTried As Integer)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), NumRecovered, NumTried)
                Exit Sub
            End If

            Try
                ' Success needs every tried device loaded. For example, 3 tried with 2 loaded
                ' shows "2 of 3 devices were recovered." in the failure color.
                If NumRecovered = NumTried And NumTried > 0 Then
                    UpdateMsgText("Recovery is complete.", GOOD_COLOR)
                Else
                    UpdateMsgText(String.Format("{0} of {1} devices were recovered.", NumRecovered, NumTried), FAIL_COLOR)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.Cursor = Cursors.Default
                ' The flag is cleared in the inner Finally block so that a failed message update
                ' cannot leave the form unclosable.
                m_AreWorking = False
                SetButtons()
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetButtons()
        Try
            ' Recover and Stop take each other's place. The list is locked while working so that
            ' ticks cannot change mid-run.
            cmdRecover.Visible = Not m_AreWorking
            cmdRecover.Enabled = lv1.Items.Count > 0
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
                ' BeginInvoke queues the update without blocking the worker. Queued updates run in
                ' the order they were posted.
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
            ' A MAC that is no longer in the list is ignored, not treated as an error.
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
