''' <summary>
''' Shows a list of devices that are resetting and marks each one done when a network beacon arrives
''' from its MAC address, then closes itself once every listed device has reported. On load,
''' LoadData fills the ListView from the database using WaitMacs, and TimerStart then waits
''' START_DELAY before StartWaiting opens a UDP monitor and subscribes ProcessBeaconItem to its
''' BeaconPresent event. Beacons may arrive off the UI thread, so SetItemDone re-posts itself to the
''' UI thread and updates the item, m_DoneMacs and the status under m_Lock. m_Done is shared by
''' every handler to stop work once the form is closing or finished, and callers read AllComplete
''' and DoneMacs after the form closes.
''' </summary>
Friend Class frmResetWait

    Private Const WAIT_MSG As String = "Waiting for devices to finish resetting..."
    ''' <summary>
    ''' All three delays are timer intervals in milliseconds: 4 s before monitoring starts, 1.2 s
    ''' before auto-closing after success, and 60 s before the "taking longer" warning.
    ''' </summary>
    Private Const START_DELAY As Integer = 4000
    Private Const CLOSE_DELAY As Integer = 1200
    Private Const EXPECTED_DELAY As Integer = 60000

    ''' <summary>
    ''' Image indexes into the list built by BuildImageList, which adds the offline image first and
    ''' the online image second.
    ''' </summary>
    Private Const IMG_OFF As Integer = 0
    Private Const IMG_ON As Integer = 1

    ''' <summary>
    ''' Also set to True by UpdateDoneStatus when every device is done, which stops further beacon
    ''' handling and the Never button.
    ''' </summary>
    Private m_Done As Boolean = False                       'controls access to form changes once processing has stopped
    Private m_Lock As Object = Nothing                      'object for locking access
    ''' <summary>
    ''' True only when the done count has reached the list count, so it stays False after a cancel
    ''' or a timeout.
    ''' </summary>
    Private m_AllComplete As Boolean = False

    Private m_UDPComm As VoipComm.clsUDPComm = Nothing
    Private m_DoneMacs As HashSet(Of String)                'list of MAC addresses verified coming back from reset
    Private m_WaitMacs As HashSet(Of String)                'list of MAC addresses to monitor

    Private m_ListSorter As clsListViewSorter = Nothing
    Private m_ListTracker As clsListItemTracker = Nothing   'tracks items in the ListView control
    Private m_Scaler As New GuiScaler()

    ''' <summary>
    ''' handle scaling
    ''' </summary>
    ''' <param name="factor"></param>
    ''' <param name="specified"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ScaleControl(factor As System.Drawing.SizeF, specified As System.Windows.Forms.BoundsSpecified)
        ' After the base scaling, the scaler's factor is updated before BuildImageList runs, so
        ' the rebuilt icons match the new scale.
        Try
            MyBase.ScaleControl(factor, specified)             'set scaling of items on the form
            m_Scaler.AdjustCurrentFactor(factor)                'handle scaling images used in gui controls
            Call GuiScaler.ScaleListViewColumns(lv1, factor)                  'handle scaling listview controls
            Call BuildImageList()                               'rebuild image list based on current scaling factor

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' intialization when the form is first loaded
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResetWait_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The timers are disabled first so none can fire before the list and the lock object
        ' exist.
        Try
            Me.TimerStart.Enabled = False
            Me.TimerClose.Enabled = False
            Me.TimerExpected.Enabled = False

            Me.Icon = My.Resources.BoxGray
            Me.lblMessage.Text = WAIT_MSG
            Me.lblMessage.ForeColor = modVIPTool.WORK_COLOR
            Me.StatusLabelMsg.ForeColor = modVIPTool.WORK_COLOR

            m_Done = False
            m_AllComplete = False
            m_Lock = New Object()                           'initialize form closing lock
            m_DoneMacs = New HashSet(Of String)
            m_ListSorter = New clsListViewSorter()          'initialize list sorter
            m_ListTracker = New clsListItemTracker(lv1)     'initialize list tracker

            Call LoadData()                                 'initialize data

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' The start timer is armed even if loading failed; StartWaiting then reports failure
            ' when the list is empty.
            Me.TimerStart.Interval = START_DELAY
            Me.TimerStart.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' set form closing flags and do cleanup
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResetWait_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Try
            ' Setting m_Done under the lock keeps SetItemDone and StartWaiting from changing the
            ' form once closing has begun.
            SyncLock m_Lock                                 'check lock
                m_Done = True                               'set form closing flag
                Me.TimerStart.Enabled = False
                Me.TimerClose.Enabled = False
                Me.TimerExpected.Enabled = False
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' do the final form element cleanup
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmResetWait_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        Try
            ' The UDP client is released only after the form has closed, so no beacon handler
            ' stays attached to a disposed form.
            SyncLock m_Lock                                 'check lock
                DestroyUDPClient()
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Must be assigned before the form loads, because LoadData reads it during Load; if it is
    ''' Nothing or empty, the list stays empty.
    ''' </summary>
    Public Property WaitMacs() As HashSet(Of String)
        Get
            WaitMacs = Me.m_WaitMacs
        End Get
        Set(value As HashSet(Of String))
            m_WaitMacs = value
        End Set
    End Property

    ''' <summary>
    ''' Read by the caller after the dialog closes to tell a full completion from a cancel.
    ''' </summary>
    Public ReadOnly Property AllComplete() As Boolean
        Get
            AllComplete = Me.m_AllComplete
        End Get
    End Property

    ''' <summary>
    ''' Holds the MACs that reported back, which the caller can use after a partial wait.
    ''' </summary>
    Public ReadOnly Property DoneMacs() As HashSet(Of String)
        Get
            DoneMacs = Me.m_DoneMacs
        End Get
    End Property

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        Try
            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdNever_Click(sender As Object, e As EventArgs) Handles cmdNever.Click

        Try
            ' Saves False to the wait-for-reset registry setting and then closes, so later resets
            ' skip this form until the option is turned back on.
            If Not m_Done Then
                If MsgBox("This option will disable waiting in the future, " & _
                          "but can be turned back on from the File / Options menu.  Do you want to continue?", vbYesNo Or vbQuestion, _
                          "Disable Waiting") = vbYes Then
                    Call modRegSettings.SaveBoolToReg(REG_KEY_WAIT_FOR_RESET, False)
                    Me.Close()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Sub lv1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lv1.ColumnClick

        Try
            If Not m_Done Then
                ' The icon column is excluded because it holds only images and has no text to sort
                ' on.
                If e.Column <> Me.chIcon.Index Then m_ListSorter.SortOnColumnClick(lv1, e.Column)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub lv1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lv1.SelectedIndexChanged

        Try
            ' Clearing every selection makes the list display-only.
            lv1.SelectedItems.Clear()                            'remove item selection  

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub TimerClose_Tick(sender As Object, e As EventArgs) Handles TimerClose.Tick

        Try
            ' All timers stop before closing so no pending tick can act on the closing form.
            Me.TimerClose.Enabled = False
            Me.TimerStart.Enabled = False
            Me.TimerExpected.Enabled = False

            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Sub TimerExpected_Tick(sender As Object, e As EventArgs) Handles TimerExpected.Tick

        Try
            ' The warning is one-shot; the form keeps waiting and is closed only by Cancel or by
            ' completion.
            Me.TimerExpected.Enabled = False

            If Not m_Done Then
                Me.lblMessage.Text = "Reset is taking longer than expected." & vbCrLf & "You can continue waiting or cancel."
                Me.lblMessage.ForeColor = modVIPTool.FAIL_COLOR
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub TimerStart_Tick(sender As Object, e As EventArgs) Handles TimerStart.Tick

        Try
            ' Disabled first so monitoring is started only once.
            Me.TimerStart.Enabled = False

            ' StartWaiting fails when the list is empty or the UDP monitor does not start, and the
            ' user must then cancel.
            If StartWaiting() Then
                Me.lblMessage.Text = WAIT_MSG
                Me.lblMessage.ForeColor = modVIPTool.WORK_COLOR
            Else
                Me.lblMessage.Text = "Failed to initialize.  Click 'Cancel Wait' to exit."
                Me.lblMessage.ForeColor = modVIPTool.FAIL_COLOR
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function BuildImageList() As Boolean

        Dim ilbase As ImageList = Nothing
        Dim ilscaled As ImageList = Nothing

        Try
            ' Uses 32x32 images when the scaler asks for large images and 16x16 otherwise; the
            ' order of Images.Add fixes indexes 0 and 1.
            BuildImageList = True

            'initialize the base image list
            ilbase = New ImageList()
            With ilbase
                .ColorDepth = ColorDepth.Depth32Bit
                .TransparentColor = System.Drawing.Color.Transparent
                If m_Scaler.UseLargeImages Then
                    .ImageSize = New System.Drawing.Size(32, 32)
                    .Images.Add(My.Resources.BallRedLarge)                  'device offline
                    .Images.Add(My.Resources.GreenCheckLarge)               'device online
                Else
                    .ImageSize = New Drawing.Size(16, 16)
                    .Images.Add(My.Resources.BallRedSmall)                  'device offline
                    .Images.Add(My.Resources.GreenCheckSmall)               'device online
                End If
            End With

            'scale the image list to match any scale adjustments on the form
            ilscaled = m_Scaler.ScaleImageListByCurrent(ilbase, True, True)

        Catch ex As Exception
            BuildImageList = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Assigned even on failure, so a failed build leaves the list without images and
            ' LoadData will try to build it again while it is Nothing.
            Me.lv1.SmallImageList = ilscaled
        End Try

    End Function

    ''' <summary>
    ''' destroy any UDPClient associated with this form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DestroyUDPClient()

        Try
            'remove old beacon handler
            If m_UDPComm IsNot Nothing Then
                ' The handler is removed before Dispose so no further beacons reach
                ' ProcessBeaconItem through this client.
                RemoveHandler m_UDPComm.BeaconPresent, AddressOf ProcessBeaconItem
                m_UDPComm.Dispose()
                m_UDPComm = Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Function LoadData() As Boolean

        Dim DevType As Integer
        Dim DevDesc As String
        Dim MacNum As String
        Dim BoxName As String
        Dim bError As Boolean
        Dim BoxSearch As VoipDataAccess.DataSupport.BoxConditions  'used to narrow the boxes retrieved from the database
        Dim BoxList As List(Of VoipDataAccess.DataItems.dbBox) = Nothing
        Dim TypeList As Dictionary(Of Integer, VoipDataAccess.DataItems.dbDevType) = Nothing
        Dim vItem As ListViewItem

        Try
            ' Errors are collected rather than returned early, so the list is still filled with as
            ' many boxes as possible.
            bError = False                                  'initialize error received

            lv1.BeginUpdate()
            ' Sorting is switched off while items are added, so each insert does not re-sort the
            ' list.
            lv1.ListViewItemSorter = Nothing                'disable auto sorting

            If Not m_ListTracker.ClearList() Then bError = True          'clear old list

            If lv1.SmallImageList Is Nothing Then
                If Not BuildImageList() Then bError = True               'build image list
            End If

            'get the list of boxes to monitor
            If m_WaitMacs IsNot Nothing AndAlso m_WaitMacs.Count > 0 Then
                ' Ignored boxes are included so every requested MAC can be found, and the query is
                ' limited to the requested MACs.
                BoxSearch = New VoipDataAccess.DataSupport.BoxConditions()
                BoxSearch.IncludeIgnored = True
                BoxSearch.SelectedMacs = m_WaitMacs
                If Not dbAccess.Boxes_GetAll(BoxList, BoxSearch) Then
                    bError = True
                Else
                    ' A query that finds no boxes counts as an error, and the list stays empty.
                    If BoxList.Count = 0 Then
                        bError = True
                    Else
                        dbAccess.DevTypes_GetAll(TypeList)           'get device names to show in the list

                        'add items to the list
                        For Each oBox As VoipDataAccess.DataItems.dbBox In BoxList
                            MacNum = oBox.MacNum
                            ' Each box is checked again against WaitMacs, so only requested
                            ' devices are listed even if the query returns extra rows.
                            If m_WaitMacs.Contains(MacNum) Then
                                DevDesc = ""
                                DevType = oBox.DevType
                                ' If the type list failed to load or lacks this type, the
                                ' description column is left blank.
                                If TypeList IsNot Nothing AndAlso TypeList.ContainsKey(DevType) Then
                                    DevDesc = TypeList.Item(DevType).Description
                                    DevDesc = DEVINFO.BuildDevTypeDesc(DevDesc, DevType, oBox.OneWayFlag)
                                End If

                                BoxName = oBox.BoxName
                                ' Falls back to the MAC so every row has a visible name.
                                If Len(BoxName) = 0 Then BoxName = MacNum

                                vItem = New ListViewItem("")
                                ' The item's Name is the MAC, which is the key the beacon handlers
                                ' pass to the tracker.
                                vItem.Name = MacNum
                                vItem.ImageIndex = IMG_OFF
                                vItem.SubItems.Add(BoxName)
                                vItem.SubItems.Add(MacNum)
                                vItem.SubItems.Add(DevDesc)
                                If Not m_ListTracker.AddItem(vItem) Then bError = True
                            End If
                        Next
                    End If
                End If
            End If

            ' A width of -2 sizes the column to fit its header and content.
            lv1.Columns(chType.Index).Width = -2

            LoadData = Not bError

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            LoadData = False
        Finally
            lv1.EndUpdate()
            ' Runs even after an exception, so the status line always reflects the list that was
            ' loaded.
            UpdateDoneStatus()
        End Try

    End Function

    ''' <summary>
    ''' process each beacon message received and mark the appropriate list item as finished.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ProcessBeaconItem(sender As Object, e As VoipComm.BeaconEventArgs)

        Try
            ' This is a lock-free early filter; SetItemDone checks the same conditions again under
            ' the lock.
            If Not m_Done Then                              'only continue when form is not closing
                Dim sMac As String = e.BeaconItem.MacNum

                If m_ListTracker.ContainsItem(sMac) Then    'exclude MACs that aren't in our list
                    ' Repeated beacons from a device already marked done are skipped here before
                    ' any cross-thread call is made.
                    If Not m_DoneMacs.Contains(sMac) Then
                        Call SetItemDone(sMac)              'flag monitored box as done
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Delegate Sub SetItemDoneDelegate(ByVal MacNum As String)

    ''' <summary>
    ''' handle marking a box done when a beacon is received
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <remarks></remarks>
    Private Sub SetItemDone(ByVal MacNum As String)

        Try
            If Not m_Done Then                              'only continue when form is not closing
                ' When called from the UDP event's thread, the call is posted to the UI thread
                ' with the same MAC and returns at once.
                If Me.InvokeRequired Then
                    Dim d As New SetItemDoneDelegate(AddressOf SetItemDone)
                    Me.BeginInvoke(d, New Object() {MacNum})
                Else
                    ' The checks are repeated here because several beacons for one MAC may be
                    ' queued before the first is handled; this check makes each MAC count only
                    ' once.
                    SyncLock m_Lock                         'check lock
                        If Not m_Done Then
                            ' For example, with 3 listed devices, the first two calls give "2 of
                            ' 3", and the third finishes the wait.
                            If Not m_DoneMacs.Contains(MacNum) Then
                                Dim vItem As ListViewItem = m_ListTracker.GetItem(MacNum)
                                If vItem IsNot Nothing Then
                                    vItem.ImageIndex = IMG_ON
                                    m_DoneMacs.Add(MacNum)
                                    Call UpdateDoneStatus()                 'update status message
                                End If
                            End If
                        End If
                    End SyncLock
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' prepare for processing updates
    ''' </summary>
    ''' <remarks></remarks>
    Private Function StartWaiting() As Boolean

        Dim bSuccess As Boolean = False
        Dim bError As Boolean

        SyncLock m_Lock                                     'check lock
            ' If the form closed during the start delay, no UDP client is created.
            If Not m_Done Then                              'check if we're finished
                Try
                    m_Done = False
                    m_AllComplete = False
                    ' With an empty list there is nothing to wait for, so bSuccess stays False.
                    If lv1.Items.Count > 0 Then
                        m_UDPComm = New VoipComm.clsUDPComm()           'create udp client

                        bError = False
                        ' Success requires both a True return and no error flag; the beacon
                        ' handler and the 60 s warning timer are set up only after that.
                        If m_UDPComm.StartNetworkDiag(bError, VoipComm.CommEnums.NetDiagTypes.MonitorBoth, "", 0) Then
                            If Not bError Then
                                AddHandler m_UDPComm.BeaconPresent, AddressOf ProcessBeaconItem
                                Me.TimerExpected.Interval = EXPECTED_DELAY
                                Me.TimerExpected.Enabled = True
                                bSuccess = True                 'success
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString())
                Finally
                    ' Any failed path, including an exception, releases the client so it is not
                    ' left running without a handler.
                    If Not bSuccess Then
                        DestroyUDPClient()                      'failure, try destroying udpclient
                    End If
                End Try
            End If
        End SyncLock
        StartWaiting = bSuccess

    End Function

    Private Sub UpdateDoneStatus()

        Dim ListCount As Integer
        Dim DoneCount As Integer

        Try
            ListCount = lv1.Items.Count
            ' An empty list never completes, so the form does not auto-close.
            If ListCount = 0 Then
                Me.StatusLabelMsg.Text = " "
            Else
                DoneCount = m_DoneMacs.Count
                ' Because m_DoneMacs holds only MACs found in the list, equal counts mean every
                ' listed device has reported.
                If DoneCount = ListCount Then
                    m_Done = True
                    m_AllComplete = True
                    Me.TimerExpected.Enabled = False
                    Me.cmdNever.Enabled = False
                    Me.StatusLabelMsg.Text = " "
                    Me.lblMessage.Text = "Reset has completed"
                    Me.lblMessage.ForeColor = modVIPTool.GOOD_COLOR
                    Me.TimerClose.Interval = CLOSE_DELAY
                    Me.TimerClose.Enabled = True
                Else
                    ' For example, 2 done out of 5 listed shows "Reset complete for 2 of 5
                    ' devices".
                    Me.StatusLabelMsg.Text = "Reset complete for " & CStr(DoneCount) & " of " & CStr(ListCount) & " devices"
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


End Class
