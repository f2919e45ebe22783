Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Verifies the devices of BoxRecs before an operation of VerifyType: each device is contacted,
''' its identity checked against its factory file and, for operations that apply the tool's
''' settings, its settings compared with the database. Devices whose settings differ are listed
''' in frmVerifyData, where the user picks whose settings to keep. A device that passes is marked
''' verified. Verification starts when the form loads.
''' </summary>
Friend Class frmVerify

    Private m_ShowReplace As Boolean = False
    Private m_VerifyType As VerifyTypes = VerifyTypes.AllTypes
    Private m_BoxRecs As Dictionary(Of String, dbBoxBasic) = Nothing
    ''' <summary>
    ''' Set only by cmdCancel_Click; Close and Continue leave it False.
    ''' </summary>
    Private m_Canceled As Boolean = False
    ''' <summary>
    ''' True from StartVerify until SetEnvironmentDone runs on the form's thread. While it is set,
    ''' closing, Retry, Cancel and Close do nothing.
    ''' </summary>
    Private m_AreWorking As Boolean = False
    ''' <summary>
    ''' Holds the MACs whose verification was stored during this form's life. A Retry pass skips
    ''' them and counts them as verified.
    ''' </summary>
    Private m_VerifiedMacs As New HashSet(Of String)
    ''' <summary>
    ''' Handed to every device command and load. Created at Load and disposed at FormClosed.
    ''' </summary>
    Private m_SecureTracker As clsSecureTracker = Nothing
    ''' <summary>
    ''' Replaced by InitCancelToken at each start, so a Stop affects only the pass that was running.
    ''' </summary>
    Private m_Token As Threading.CancellationTokenSource = Nothing

    ''' <summary>
    ''' Used with BeginInvoke to run PerformVerify on a thread-pool thread. The ByRef count comes
    ''' back through EndInvoke in VerifyComplete.
    ''' </summary>
    Private Delegate Function PerformVerifyDelegate(ByRef NumVerified As Integer) As Boolean
    Private Delegate Function ShowVerifyDataDelegate(ByVal VerDataRecs As Dictionary(Of String, frmVerifyData.clsVerifyData)) As Boolean
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As System.Drawing.Color)
    Private Delegate Sub SetEnvironmentDoneDelegate(ByVal Result As Boolean, ByVal NumVerified As Integer)
    Private Delegate Sub SetItemStatusDelegate(ByVal MacNum As String, ByVal StatusText As String, ByVal StatusColor As System.Drawing.Color)

#Region " Public Members "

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
    ''' The operation the devices are verified for.
    ''' </summary>
    Public Property VerifyType As VerifyTypes
        Get
            Return m_VerifyType
        End Get
        Set(ByVal value As VerifyTypes)
            m_VerifyType = value
        End Set
    End Property

    ''' <summary>
    ''' The devices to verify, keyed by MAC (from Boxes_GetForVerification).
    ''' </summary>
    Public Property BoxRecs As Dictionary(Of String, dbBoxBasic)
        Get
            Return m_BoxRecs
        End Get
        Set(ByVal value As Dictionary(Of String, dbBoxBasic))
            m_BoxRecs = value
        End Set
    End Property

    ''' <summary>
    ''' True when the user left with Cancel; the operation is then not done.
    ''' </summary>
    Public ReadOnly Property Canceled As Boolean
        Get
            Return m_Canceled
        End Get
    End Property

#End Region

#Region " Verify Rules "

    ''' <summary>
    ''' True for the operations that apply the tool's settings to the devices (updates and resets,
    ''' and verification itself); the devices' settings are compared with the database for these.
    ''' The other operations only check that the device answering is the one recorded.
    ''' </summary>
    Friend Shared Function ComparesSettings(ByVal VerifyType As VerifyTypes) As Boolean
        Select Case VerifyType
            Case VerifyTypes.AllTypes, VerifyTypes.VerifySelected,
                 VerifyTypes.UpdateAll, VerifyTypes.UpdateChanged, VerifyTypes.UpdateSelected,
                 VerifyTypes.ResetAll, VerifyTypes.ResetUpdated, VerifyTypes.ResetSelected, VerifyTypes.VerifyResets
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Compares what the device holds with the tool's records. ResolveAll is set when the device
    ''' was last updated by someone else or at another time than the tool recorded (its settings
    ''' changed since); ResolveNet when its basic network settings differ (DHCP, and for a static
    ''' address the address, mask, gateway and, unless the type ignores them, the DNS servers).
    ''' Devices with a fixed network have no network comparison. Returns True on any difference.
    ''' </summary>
    Friend Shared Function CompareWithDevice(ByVal BoxRec As dbBox, ByVal ToolNet As dbNetwork, ByVal VerifyRec As dbVerifyInfo,
                                             ByVal FixedNetwork As Boolean, ByVal IgnoresDNS As Boolean,
                                             ByRef ResolveAll As Boolean, ByRef ResolveNet As Boolean) As Boolean
        ResolveAll = False
        ResolveNet = False

        ' With no device information there is nothing to compare, and no difference is reported.
        If VerifyRec Is Nothing Then Return False

        ' Both values are trimmed and compared without case. For example, "Admin " and "admin"
        ' count as the same, but any change of name or time sets ResolveAll.
        If (StrComp(Trim(BoxRec.LastUpdateName), Trim(VerifyRec.LastUpdateName), CompareMethod.Text) <> 0) Or
           (StrComp(Trim(BoxRec.LastUpdateTime), Trim(VerifyRec.LastUpdateTime), CompareMethod.Text) <> 0) Then
            ResolveAll = True
        End If

        Dim DevNet As dbNetwork = VerifyRec.NetVals
        ' Network values are skipped when the type has a fixed network or the device returned
        ' none.
        If (Not FixedNetwork) AndAlso (DevNet IsNot Nothing) Then
            ' The device reports network values but the tool has no network row, which counts as a
            ' difference.
            If ToolNet Is Nothing Then
                ResolveNet = True
            ElseIf ToolNet.EditDHCP <> DevNet.EditDHCP Then
                ResolveNet = True
            ElseIf Not ToolNet.EditDHCP Then
                If Not SameValue(ToolNet.EditIP, DevNet.EditIP) Or
                   Not SameValue(ToolNet.NetMask, DevNet.NetMask) Or
                   Not SameValue(ToolNet.Gateway, DevNet.Gateway) Then
                    ResolveNet = True
                ElseIf Not IgnoresDNS AndAlso (Not SameValue(ToolNet.DNS1, DevNet.DNS1) Or Not SameValue(ToolNet.DNS2, DevNet.DNS2)) Then
                    ResolveNet = True
                End If
            End If
        End If

        Return ResolveAll Or ResolveNet
    End Function

    Private Shared Function SameValue(ByVal ToolVal As String, ByVal DevVal As String) As Boolean
        ' Nothing and blank are treated as equal. For example, Nothing against "  " compares as
        ' the same value.
        Return StrComp(Trim(If(ToolVal, "")), Trim(If(DevVal, "")), CompareMethod.Text) = 0
    End Function

#End Region

#Region " Form Events "

    Private Sub frmVerify_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            m_Canceled = False
            InitCancelToken(m_Token)
            m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)
            m_SecureTracker.AutoSecureUp = True
            If m_ShowReplace Then cmdClose.Text = "C&ontinue"

            lv1.BeginUpdate()
            lv1.Items.Clear()
            If m_BoxRecs IsNot Nothing Then
                For Each BoxRec As dbBoxBasic In m_BoxRecs.Values
                    ' Each item is keyed by MAC so SetItemStatus can find it. Unnamed devices show
                    ' their MAC as the caption.
                    Dim LvItem As New ListViewItem(If(Len(BoxRec.BoxName) = 0, BoxRec.MacNum, BoxRec.BoxName))
                    LvItem.Name = BoxRec.MacNum
                    ' Lets the status subitem take its own color instead of the row's.
                    LvItem.UseItemStyleForSubItems = False
                    LvItem.SubItems.Add(BoxRec.MacNum)
                    LvItem.SubItems.Add(If(DeviceSupport.IsDefinedAddress(BoxRec.IPAddr), BoxRec.IPAddr, ""))
                    LvItem.SubItems.Add("")
                    lv1.Items.Add(LvItem)
                Next
            End If
            lv1.EndUpdate()

            ' An empty or missing BoxRecs starts no thread; the buttons are set for a finished
            ' state at once.
            If lv1.Items.Count = 0 Then
                UpdateMsgText("No devices require verification.", GOOD_COLOR)
                SetButtons()
            Else
                StartVerify()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmVerify_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Closing is refused while the worker runs, since it still updates this form's list
            ' and shows dialogs owned by it.
            If m_AreWorking Then e.Cancel = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmVerify_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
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
            ' Only requests cancellation. The worker checks the token between devices and passes
            ' it to each device command. The buttons stay locked until the worker finishes.
            m_Token.Cancel()
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdRetry_Click(sender As Object, e As System.EventArgs) Handles cmdRetry.Click
        Try
            If Not m_AreWorking Then StartVerify()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            If Not m_AreWorking Then
                ' Canceled is set only when no pass is running.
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

#Region " Verify "

    Private Function StartVerify() As Boolean
        Dim NumVerified As Integer = 0
        Dim ar As IAsyncResult = Nothing

        Try
            m_AreWorking = True
            ' A fresh token, so a Stop from the previous pass does not end a Retry at once.
            InitCancelToken(m_Token)
            SetButtons()
            Me.Cursor = Cursors.WaitCursor
            UpdateMsgText("Verifying devices...", WORK_COLOR)

            Dim VerifyDelegate As New PerformVerifyDelegate(AddressOf PerformVerify)
            ' PerformVerify runs on a thread-pool thread, and VerifyComplete is called when it
            ' ends. The local NumVerified is not updated; the count comes back through EndInvoke.
            ar = VerifyDelegate.BeginInvoke(NumVerified, AddressOf VerifyComplete, Nothing)
            StartVerify = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            StartVerify = False
        Finally
            ' ar is Nothing only if the start failed. VerifyComplete will then never run, so the
            ' form is restored here.
            If ar Is Nothing Then SetEnvironmentDone(False, 0)
        End Try
    End Function

    ''' <summary>
    ''' The thread method. Returns True when every device was verified; NumVerified counts them.
    ''' </summary>
    Private Function PerformVerify(ByRef NumVerified As Integer) As Boolean
        Dim Differences As New Dictionary(Of String, frmVerifyData.clsVerifyData)
        Dim DeviceRecs As New Dictionary(Of String, dbBox)
        Dim FullCompare As Boolean = ComparesSettings(m_VerifyType)

        Try
            NumVerified = 0
            ' Paired with RemoveExtraPasswdNotUsed at the end of the pass.
            PASS_TRACK.StartPasswordPrompts()
            m_SecureTracker.ClearItems()

            For Each BasicRec As dbBoxBasic In m_BoxRecs.Values
                Dim MacNum As String = BasicRec.MacNum
                Dim BoxRec As dbBox = Nothing
                Dim VerifyRec As dbVerifyInfo = Nothing

                ' After Stop, the loop still visits every remaining device so each row gets a
                ' status.
                If m_Token.IsCancellationRequested Then
                    SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                    Continue For
                End If

                ' A device verified on an earlier pass (before Retry) keeps its result.
                If m_VerifiedMacs.Contains(MacNum) Then
                    NumVerified += 1
                    Continue For
                End If

                If Not dbAccess.Boxes_GetItem(BoxRec, MacNum) Then
                    SetItemStatus(MacNum, "Unable to retrieve device settings.", FAIL_COLOR)
                    Continue For
                End If
                ' Kept so ResolveDifference works with the same record read in this pass.
                DeviceRecs(MacNum) = BoxRec

                SetItemStatus(MacNum, "Verifying...", WORK_COLOR)
                UpdateMsgText("Verifying " & BoxRec.IPAddr & "...", WORK_COLOR)
                ' The same Not FullCompare flag goes to GetFilesForVerify and to
                ' ReadAllFilesForVerify, so the files fetched and the files read agree.
                Dim Result As FTPResult = frmScan.RunBoxCommand(BoxRec, m_SecureTracker, m_Token.Token, Me,
                                                                Function(bf As clsBoxFTP, DevPath As String) bf.GetFilesForVerify(DevPath, Not FullCompare))

                If Not Result.Success Then
                    ' Cancellation is checked first, so a stopped command reads Stopped rather
                    ' than as an error.
                    If m_Token.IsCancellationRequested Then
                        SetItemStatus(MacNum, "Stopped.", FAIL_COLOR)
                    ElseIf Result.BadPasswd Then
                        SetItemStatus(MacNum, "Invalid password.", FAIL_COLOR)
                    ElseIf Not String.IsNullOrWhiteSpace(Result.ErrorMsg) Then
                        SetItemStatus(MacNum, Result.ErrorMsg, FAIL_COLOR)
                    Else
                        SetItemStatus(MacNum, "The device could not be contacted.", FAIL_COLOR)
                    End If
                    Continue For
                End If

                ' A replaced device is read with its replacement version.
                Dim VersObj As Version = If(BoxRec.WasReplaced, BoxRec.GetReplaceVersion(), BoxRec.GetVersion())
                ' With OrElse, the files are read only when the command reports WasVerified.
                ' Failure of either step means the device answering is not taken as the recorded
                ' one.
                If (Not Result.WasVerified) OrElse
                   (Not New clsFileReader().ReadAllFilesForVerify(MacNum, frmScan.GetDevicePath(MacNum), BoxRec.IPAddr, BoxRec.DevType, VersObj, Not FullCompare, VerifyRec)) Then
                    SetItemStatus(MacNum, "The device at this address is not the device recorded.", FAIL_COLOR)
                    Continue For
                End If

                Dim ResolveAll As Boolean
                Dim ResolveNet As Boolean
                Dim ToolNet As dbNetwork = Nothing
                ' Identity-only operations skip the network lookup and the comparison, so passing
                ' the identity check is enough to be verified.
                If FullCompare Then
                    If Not dbAccess.Network_GetItem(ToolNet, MacNum) Then ToolNet = Nothing
                    ' The reset flag is stored in the database and on the main form whether or not
                    ' the settings differ.
                    If VerifyRec.ResetRequired Then
                        dbAccess.Boxes_SetResetRequired(True, MacNum)
                        frmMaine.DefInstance.SetResetRequired(True, MacNum)
                    End If
                End If

                If FullCompare AndAlso CompareWithDevice(BoxRec, ToolNet, VerifyRec, DEVINFO(BoxRec.DevType).FixedNetwork, DEVINFO(BoxRec.DevType).IgnoresDNS, ResolveAll, ResolveNet) Then
                    Dim VerData As New frmVerifyData.clsVerifyData
                    VerData.MacNum = MacNum
                    VerData.BoxName = BoxRec.BoxName
                    VerData.DevType = BoxRec.DevType
                    ' ToolIP and ScanIP both take the recorded address, since the device answered
                    ' there.
                    VerData.ToolIP = BoxRec.IPAddr
                    VerData.ScanIP = BoxRec.IPAddr
                    VerData.VersObj = VersObj
                    VerData.LastUpdateName = BoxRec.LastUpdateName
                    VerData.LastUpdateTime = BoxRec.LastUpdateTime
                    VerData.WasReplaced = BoxRec.WasReplaced
                    VerData.ResolveAll = ResolveAll
                    VerData.ResolveNet = ResolveNet
                    VerData.NetRec = ToolNet
                    Dim VlanRec As dbVLAN = Nothing
                    ' The VLAN and WiFi rows are attached only when they exist.
                    If dbAccess.VLAN_GetItem(MacNum, VlanRec) Then VerData.VlanRec = VlanRec
                    Dim WiFiRec As dbWiFi = Nothing
                    If dbAccess.WiFi_GetItem(MacNum, WiFiRec) Then VerData.WiFiRec = WiFiRec
                    VerData.VerifyRec = VerifyRec
                    Differences.Add(MacNum, VerData)
                    ' Shown in the working color, since the outcome is decided only after the
                    ' loop.
                    SetItemStatus(MacNum, "The device settings differ from the tool's.", WORK_COLOR)
                Else
                    If SetVerified(MacNum) Then NumVerified += 1
                End If
            Next

            '--- Let the user resolve the differences ---
            If Differences.Count > 0 AndAlso Not m_Token.IsCancellationRequested Then
                If ShowVerifyData(Differences) Then
                    For Each VerData As frmVerifyData.clsVerifyData In Differences.Values
                        If ResolveDifference(DeviceRecs(VerData.MacNum), VerData) Then NumVerified += 1
                    Next
                Else
                    ' Leaving the dialog without OK resolves none of them, so none count as
                    ' verified.
                    For Each MacNum As String In Differences.Keys
                        SetItemStatus(MacNum, "The differences were not resolved.", FAIL_COLOR)
                    Next
                End If
            End If

            PASS_TRACK.RemoveExtraPasswdNotUsed()
            ' True only when every device in BoxRecs was counted. For example, 4 of 5 verified
            ' gives False, and SetEnvironmentDone then shows Retry.
            Return NumVerified = m_BoxRecs.Count

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the choice made in frmVerifyData: the device's settings are loaded (all of them, or
    ''' the network only), or the tool's settings are kept and must be sent to the device.
    ''' </summary>
    Private Function ResolveDifference(ByVal BoxRec As dbBox, ByVal VerData As frmVerifyData.clsVerifyData) As Boolean
        Dim MacNum As String = VerData.MacNum
        Dim StatusMsg As String = ""

        Try
            If VerData.UseAllDevice Then
                SetItemStatus(MacNum, "Loading the device settings...", WORK_COLOR)
                ' The rows of the device's earlier load are cleared, so that its files are read in anew.
                dbAccess.Devices_RemoveBoxData(MacNum, False)
                If frmScan.LoadDeviceFiles(BoxRec, m_SecureTracker, m_Token.Token, Me, StatusMsg) <> ScanStates.StateLoaded Then
                    SetItemStatus(MacNum, StatusMsg, FAIL_COLOR)
                    Return False
                End If
                ' The tool's last-update values are set to the device's, so the next comparison
                ' does not raise ResolveAll for this device again.
                dbAccess.Boxes_SetLastUpdate(MacNum, VerData.VerifyRec.LastUpdateName, VerData.VerifyRec.LastUpdateTime)

            ElseIf VerData.UseNetDevice Then
                Dim DevNet As dbNetwork = VerData.VerifyRec.NetVals
                If DevNet IsNot Nothing Then
                    ' Only the basic network values are stored from the device.
                    If Not dbAccess.Network_UpdateBasicFull(MacNum, DevNet.EditDHCP, DevNet.EditIP, DevNet.NetMask, DevNet.Gateway, DevNet.DNS1, DevNet.DNS2) Then
                        SetItemStatus(MacNum, "The device network settings could not be stored.", FAIL_COLOR)
                        Return False
                    End If
                End If
                ' The other settings stay the tool's; they differ when the device was changed.
                If VerData.ResolveAll Then
                    dbAccess.Boxes_SetUpdateRequired(True, MacNum)
                    frmMaine.DefInstance.SetUpdateRequired(True, MacNum)
                End If

            Else
                ' The tool's settings are kept, and the device is flagged so they are sent to it
                ' later. The device still counts as verified.
                dbAccess.Boxes_SetUpdateRequired(True, MacNum)
                frmMaine.DefInstance.SetUpdateRequired(True, MacNum)
            End If

            ' Every branch that gets this far ends in storing the verification.
            Return SetVerified(MacNum)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    Private Function SetVerified(ByVal MacNum As String) As Boolean
        ' The MAC enters m_VerifiedMacs only after the database write succeeds, so a Retry tries
        ' again on a device whose flag could not be stored.
        If dbAccess.Boxes_SetWasVerified(MacNum, True) Then
            m_VerifiedMacs.Add(MacNum)
            SetItemStatus(MacNum, "Verified.", GOOD_COLOR)
            Return True
        Else
            SetItemStatus(MacNum, "The verification could not be stored.", FAIL_COLOR)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows frmVerifyData on the form's thread; True when the user chose with OK.
    ''' </summary>
    Private Function ShowVerifyData(ByVal VerDataRecs As Dictionary(Of String, frmVerifyData.clsVerifyData)) As Boolean
        Try
            If Me.InvokeRequired Then
                ' Called from the worker thread. Invoke waits for the dialog to close, so the
                ' worker pauses and gets the user's answer.
                Return CBool(Me.Invoke(New ShowVerifyDataDelegate(AddressOf ShowVerifyData), VerDataRecs))
            End If

            Using DataForm As New frmVerifyData
                DataForm.VerDataRecs = VerDataRecs
                Return (DataForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK)
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    Private Sub VerifyComplete(ByVal ar As IAsyncResult)
        Dim Result As Boolean
        Dim NumVerified As Integer = 0

        Try
            Dim ar2 As System.Runtime.Remoting.Messaging.AsyncResult = CType(ar, System.Runtime.Remoting.Messaging.AsyncResult)
            Dim RetDelegate As PerformVerifyDelegate = CType(ar2.AsyncDelegate, PerformVerifyDelegate)
            ' EndInvoke yields both the return value and the ByRef count. If it throws, Result
            ' stays False and the count stays 0.
            Result = RetDelegate.EndInvoke(NumVerified, ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs in Finally, so the form is always unlocked when the worker ends.
            SetEnvironmentDone(Result, NumVerified)
        End Try
    End Sub

    Private Sub SetEnvironmentDone(ByVal Result As Boolean, ByVal NumVerified As Integer)
        Try
            If Me.InvokeRequired Then
                ' The call is moved to the form's thread, where the buttons and cursor can be
                ' touched.
                Me.Invoke(New SetEnvironmentDoneDelegate(AddressOf SetEnvironmentDone), Result, NumVerified)
                Exit Sub
            End If

            Try
                If Result Then
                    UpdateMsgText("All devices were verified.", GOOD_COLOR)
                Else
                    ' The total is the number of list items, which equals BoxRecs.Count as filled
                    ' at Load.
                    UpdateMsgText(String.Format("{0} of {1} devices were verified.  Only verified devices are included when continuing.",
                                                NumVerified, lv1.Items.Count), FAIL_COLOR)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.Cursor = Cursors.Default
                m_AreWorking = False
                SetButtons()
                ' Set after SetButtons, which always hides Retry.
                cmdRetry.Visible = Not Result
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetButtons()
        Try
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
                ' BeginInvoke does not wait, so the worker is not held up by label updates.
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
            ' A MAC without a list row is ignored.
            If lv1.Items.ContainsKey(MacNum) Then
                ' chStatus is the column of the empty subitem added for each device at Load.
                lv1.Items(MacNum).SubItems(chStatus.Index).Text = StatusText
                lv1.Items(MacNum).SubItems(chStatus.Index).ForeColor = StatusColor
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

#End Region

End Class
