Imports System.Collections.Concurrent
Imports System.Threading
Imports VIP102BTool.VoipComm
Imports Nortavio.VoipDataAccess
Imports Nortavio.VoipSearch
Imports Nortavio.VoipDeviceInfo

Partial Class frmVolume
    Inherits Form

    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
        Try
            ' The base scaling runs first. After it, the stored factor is updated and the button
            ' images, image list and list column widths are rebuilt for the new factor. Failures
            ' are traced and do not stop the scaling.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
            BuildImageList()
            GuiScaler.ScaleListViewColumns(lv1, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public ReadOnly Property AnyDataSaved As Boolean
        Get
            ' Reset to False on every load of the form.
            Return m_AnyDataSaved
        End Get
    End Property

    '*****************************************************************************
    '*
    '*  Name:       frmVolume_Load()
    '*  Purpose:    Control handler gets called on a form load event.
    '*              occurs before the form is initially displayed.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub frmVolume_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Cursor = Cursors.WaitCursor
            ' Keeps the check and slider handlers from issuing commands while the list and
            ' controls are filled. It is cleared in Finally even if loading fails.
            m_IgnoreClicks = True
            m_Closing = False
            m_AnyDataSaved = False
            m_PendingParams = New VoipComm.VolumeParams
            ' Created before the pending and real-time threads start, which happens later in this
            ' method.
            m_ClosingSignal = New ManualResetEvent(False)
            Icon = My.Resources.BoxGray
            m_ActiveMacs = New HashSet(Of String)
            m_WorkingMacs = New HashSet(Of String)
            m_VolCommands = New Dictionary(Of String, clsVolCommand)
            m_DoneSignal = New AutoResetEvent(False)
            m_ListSorter = New clsListViewSorter
            m_ListTracker = New clsListItemTracker(lv1)
            ' A blank or whitespace-only SingleMac means no single device.
            m_SingleDevice = Not String.IsNullOrWhiteSpace(SingleMac)
            InitFormControls()
            StartPendingThread()
            StartRealTimeAdjustments()
            FillList()
            SetupCommandState(CmdTypes.None, False, "")
            SetupInfoChanged(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The group command state is reset in Finally so it is consistent even when loading
            ' throws part way.
            m_IgnoreClicks = False
            'Initial state for group commands
            m_ActiveMessage = 0
            m_ActiveCommand = CmdTypes.None
            m_PendingCommand = CmdTypes.None
            Cursor = Cursors.Default
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       frmVolume_Shown()
    '*  Purpose:    Control handler gets called when form is initially displayed.
    '*              Need to wait before allowing mouse hover indicator changes.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub frmVolume_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Hover status changes are enabled 500 ms after the form is first shown, on a
            ' background task. The flag check makes later Shown events do nothing. Exceptions
            ' inside the task are swallowed.
            Task.Factory.StartNew(
                Sub()
                    Try
                        If Not m_AllowStatusHover Then
                            Thread.Sleep(500)
                            m_AllowStatusHover = True
                        End If
                    Catch ex As Exception
                    End Try
                End Sub
                )
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       frmVolume_FormClosing()
    '*  Purpose:    Control handler gets called upon initiation of a close event.
    '*              occurs before the form is closed.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub frmVolume_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim iRet As Integer
        Try
            If AnyWorkingCommands() Then
                ' A close requested while commands are still running is refused outright. The user
                ' must retry after they finish.
                e.Cancel = True
            Else
                StopCloseThread()
                If m_InfoChanged Then
                    ' Closing with pending changes is always cancelled here. Yes and No finish the
                    ' close through WaitToCloseForm after the commit or cancel. Cancel leaves the
                    ' form open and starts nothing.
                    e.Cancel = True
                    iRet = MsgBox("Commit changes to volume adjustments before closing?", _
                                      MsgBoxStyle.Exclamation + MsgBoxStyle.YesNoCancel, "Commit Changes")
                    If iRet = MsgBoxResult.Yes Or iRet = MsgBoxResult.No Then
                        ' Clears any leftover signal on the AutoResetEvent before the waiting
                        ' thread starts. The thread is started before the commit or cancel command
                        ' is issued.
                        m_DoneSignal.Reset()
                        m_thdForClose = New Thread(AddressOf WaitToCloseForm)
                        m_thdForClose.Start()
                    End If
                    If iRet = MsgBoxResult.Yes Then
                        StartPendingCommand(CmdTypes.Commit)
                    ElseIf iRet = MsgBoxResult.No Then
                        StartPendingCommand(CmdTypes.Cancel)
                    End If
                Else
                    ' The closing flag and signal are set before the threads are stopped.
                    ' m_ClosingSignal is a ManualResetEvent, so once set it stays set and releases
                    ' every waiter.
                    m_Closing = True
                    m_ClosingSignal.Set()
                    StopRealTimeAdjustments()
                    StopPendingThread()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdClose_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdAll_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdAll_Click(sender As Object, e As EventArgs) Handles cmdAll.Click
        Try
            ' Check all and check none are ignored while any command is working.
            If Not AnyWorkingCommands() Then
                ToggleAllChecks(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdNone_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdNone_Click(sender As Object, e As EventArgs) Handles cmdNone.Click
        Try
            If Not AnyWorkingCommands() Then
                ToggleAllChecks(False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '*****************************************************************************
    '*
    '*  Name:       cmdCancel_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            If Not AnyWorkingCommands() Then
                StartPendingCommand(CmdTypes.Cancel)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdCommit_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdCommit_Click(sender As Object, e As EventArgs) Handles cmdCommit.Click
        Try
            If Not AnyWorkingCommands() Then
                StartPendingCommand(CmdTypes.Commit)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdExtRecSet_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdExtRecSet_Click(sender As Object, e As EventArgs) Handles cmdExtRecSet.Click
        Try
            ' Only ExtRecFlag is set, so only the external receive level is sent as an absolute
            ' value. The other Set buttons follow the same pattern for their own level.
            Dim vpSet As New VolumeParams
            vpSet.ExtRecFlag = VoipComm.CommEnums.VolUseFlags.AbsVol
            vpSet.ExtRecVol = tbExtRec.Value
            StartPendingCommand(CmdTypes.AbsVol, vpSet, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdExtXmtSet_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdExtXmtSet_Click(sender As Object, e As EventArgs) Handles cmdExtXmtSet.Click
        Try
            Dim vpSet As New VolumeParams
            vpSet.ExtXmtFlag = VoipComm.CommEnums.VolUseFlags.AbsVol
            vpSet.ExtXmtVol = tbExtXmt.Value
            StartPendingCommand(CmdTypes.AbsVol, vpSet, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdInputSet_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdInputSet_Click(sender As Object, e As EventArgs) Handles cmdInputSet.Click
        Try
            Dim vpSet As New VolumeParams
            vpSet.InputFlag = VoipComm.CommEnums.VolUseFlags.AbsVol
            vpSet.InputVol = tbInput.Value
            StartPendingCommand(CmdTypes.AbsVol, vpSet, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdOutputSet_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdOutputSet_Click(sender As Object, e As EventArgs) Handles cmdOutputSet.Click
        Try
            Dim vpSet As New VolumeParams
            vpSet.OutputFlag = VoipComm.CommEnums.VolUseFlags.AbsVol
            vpSet.OutputVol = tbOutput.Value
            StartPendingCommand(CmdTypes.AbsVol, vpSet, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdPageSet_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdPageSet_Click(sender As Object, e As EventArgs) Handles cmdPageSet.Click
        Try
            Dim vpSet As New VolumeParams
            vpSet.PageFlag = VoipComm.CommEnums.VolUseFlags.AbsVol
            vpSet.PageVol = tbPage.Value
            StartPendingCommand(CmdTypes.AbsVol, vpSet, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '*****************************************************************************
    '*
    '*  Name:       cmdSamplePage_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdSamplePage_Click(sender As Object, e As EventArgs) Handles cmdSample.Click
        Dim strMac As String
        Dim iChan As Integer
        Dim strIPAddr As String
        Dim strDialCode As String
        Try
            If Not AnyWorkingCommands() Then
                'Only one form at a time
                SyncLock m_SampleLock
                    If m_SampleForm Is Nothing Then
                        cmdSample.Enabled = False
                        Cursor = Cursors.WaitCursor
                        m_SampleForm = New frmSamplePage
                        m_SampleForm.ShowInTaskbar = True
                        m_SampleForm.ForceScope = False
                        m_SampleForm.UseGroupPriority = False
                        'Enable for real-time devices
                        m_SampleForm.AllowAutoGroup = m_RealTimeAvail
                        m_SampleForm.SingleAutoChannel = False
                        m_SampleForm.SingleAutoMacNum = ""
                        m_SampleForm.InitAutoChannels()
                        If m_RealTimeAvail Then
                            For Each li As ListViewItem In lv1.Items
                                'Prepare for device/channel searches
                                If li.Checked AndAlso CBool(li.Tag) Then
                                    strMac = li.SubItems(ColMac).Text
                                    iChan = CInt(li.SubItems(chChannel.Index).Tag)
                                    strIPAddr = li.SubItems(ColIPAddr).Text
                                    strDialCode = li.SubItems(chDialCode.Index).Text
                                    m_SampleForm.AddAutoChannel(strMac, iChan, strIPAddr, strDialCode)
                                End If
                            Next
                        End If
                        ' Shown with this form as owner. The Sample button stays disabled until
                        ' the sample form closes.
                        AddHandler m_SampleForm.FormClosed, AddressOf SampleFormClosed
                        m_SampleForm.Show(Me)
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The wait cursor is set only inside the lock, but it is reset here on every path.
            Cursor = Cursors.Default
        End Try
    End Sub

    '*****************************************************************************
    '*
    '*  Name:       cmdVolumeDown_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdVolumeDown_Click(sender As Object, e As EventArgs) Handles cmdVolumeDown.Click
        Try
            ' Stepping is refused while commands are working. True steps down and False steps up.
            If Not AnyWorkingCommands() Then
                AttemptStepVolume(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '*****************************************************************************
    '*
    '*  Name:       cmdVolumeUp_Click()
    '*  Purpose:    Control handler gets called when the button is clicked.
    '*
    '*  Inputs:     sender - The object that raised the event.
    '*              e - The arguments related to the event.
    '*
    '*  Returns:    NA
    '*
    '*****************************************************************************
    Private Sub cmdVolumeUp_Click(sender As Object, e As EventArgs) Handles cmdVolumeUp.Click
        Try
            If Not AnyWorkingCommands() Then
                AttemptStepVolume(False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try
            If Not AnyWorkingCommands() Then
                ' Sorting is blocked while commands are working, and it is done under m_ListLock.
                ' Channel, check and status columns pass the extra True argument. The volume
                ' columns pass True. All other columns pass False.
                SyncLock m_ListLock
                    Select Case e.Column
                        Case chChannel.Index
                            m_ListSorter.SortOnColumnClick(lv1, e.Column, True, True)
                        Case chInputVol.Index, chOutputVol.Index, chPageVol.Index, chExtRecVol.Index, chExtXmtVol.Index
                            m_ListSorter.SortOnColumnClick(lv1, e.Column, True)
                        Case chCheck.Index, chStatus.Index
                            m_ListSorter.SortOnColumnClick(lv1, e.Column, True, True)
                        Case Else
                            m_ListSorter.SortOnColumnClick(lv1, e.Column, False)
                    End Select
                End SyncLock
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ColumnWidthChanging(sender As Object, e As System.Windows.Forms.ColumnWidthChangingEventArgs) Handles lv1.ColumnWidthChanging
        Dim bGood As Boolean
        Dim iWidth As Integer
        Try
            Select Case e.ColumnIndex
                Case chInputVol.Index
                    bGood = True
                    iWidth = chInputVol.Width
                Case chOutputVol.Index
                    bGood = True
                    iWidth = chOutputVol.Width
                Case chPageVol.Index
                    bGood = True
                    iWidth = chPageVol.Width
                Case chExtRecVol.Index
                    bGood = True
                    iWidth = chExtRecVol.Width
                Case chExtXmtVol.Index
                    bGood = True
                    iWidth = chExtXmtVol.Width
            End Select
            ' The volume columns keep a fixed width. The drag is cancelled and the width held at
            ' its current value.
            If bGood Then
                e.NewWidth = iWidth
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    Private Sub lv1_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck
        Try
            If m_SingleOnly Then
                'Not changeable in this case
                e.NewValue = CheckState.Checked
            ElseIf AnyWorkingCommands() Then
                e.NewValue = e.CurrentValue
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv1.ItemChecked
        Dim bLast As Boolean
        Dim li As ListViewItem
        Dim ex As Exception
        Dim strMac As String
        Dim iChan As Integer
        Dim strIPAddr As String
        Dim strDialCode As String
        Try
            'Set appearance according to check state
            If CBool(e.Item.Tag) Then
                ' The image shows availability and check state: 0 means Tag is False or Nothing, 1
                ' means available and unchecked, 2 means available and checked. Errors here are
                ' ignored so the later steps still run.
                e.Item.ImageIndex = If(e.Item.Checked, 2, 1)
            Else
                e.Item.ImageIndex = 0
            End If
        Catch ex
            'Ignore errors
        End Try
        Try
            'Add/remove servers from allowed search list
            If m_RealTimeAvail Then
                SyncLock m_SampleLock
                    If m_SampleForm IsNot Nothing Then
                        If CBool(e.Item.Tag) Then
                            li = e.Item
                            'Only available servers are handled
                            strMac = li.SubItems(ColMac).Text
                            iChan = CInt(li.SubItems(chChannel.Index).Tag)
                            strIPAddr = li.SubItems(ColIPAddr).Text
                            strDialCode = li.SubItems(chDialCode.Index).Text
                            If li.Checked Then
                                m_SampleForm.AddAutoChannel(strMac, iChan, strIPAddr, strDialCode)
                            Else
                                m_SampleForm.RemoveAutoChannel(strMac, iChan)
                            End If
                        End If
                    End If
                End SyncLock
            End If
        Catch ex
            Trace.WriteLine(ex.ToString)
        End Try
        Try
            'Make sure that controls are set properly
            If Not m_IgnoreClicks Then
                ' In multiple-select mode the controls are only refreshed. Single-select mode
                ' first enforces that at most one item is checked.
                If m_SelMode <> SelectModes.SelSingle Then
                    'Avoid double handling
                    SetupVolumeControls()
                Else
                    Try
                        'Force unique check item (may be in MultiSelect context)
                        bLast = m_IgnoreClicks
                        m_IgnoreClicks = True
                        For Each li In lv1.Items
                            If li.Checked Then
                                If li.Name <> e.Item.Name Then
                                    li.Checked = False
                                End If
                            End If
                        Next
                        lv1.SelectedItems.Clear()
                        If Not m_SingleOnly Then
                            If e.Item.Checked Then
                                ' This selection raises ItemSelectionChanged while m_IgnoreClicks
                                ' is still True, so it does not re-enter the selection-to-check
                                ' logic.
                                e.Item.Selected = True
                            End If
                        End If
                    Catch ex
                        Trace.WriteLine(ex.ToString)
                    Finally
                        ' This runs in Finally, so the controls are refreshed even if the uncheck
                        ' loop throws, and before m_IgnoreClicks is restored.
                        SetupVolumeControls()
                        m_IgnoreClicks = bLast
                    End Try
                End If
            End If
        Catch ex
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lv1.ItemSelectionChanged
        Dim bLast As Boolean
        Try
            If Not m_IgnoreClicks Then                     'Avoid messy behavior from selection changes
                'We don't hilight items for selection - we operate on checked items to the specified degree
                If m_SingleOnly Or m_SelMode = SelectModes.SelMultiple Then
                    'In these cases, don't assume last item was checked, but rather
                    'initiated whatever primary action was taken
                    If e.Item.Selected Then
                        e.Item.Selected = False
                    End If
                ElseIf m_SelMode = SelectModes.SelSingle AndAlso Not AnyWorkingCommands() Then
                    Try
                        'Update the underlying list checkbox only
                        bLast = m_IgnoreClicks
                        ' Suppressing clicks here makes the ItemChecked event raised by unchecking
                        ' a deselected item skip its handling.
                        m_IgnoreClicks = True
                        ' A deselected item may still be checked if it was cursored out of view
                        ' first, so its check is cleared as well.
                        If Not e.IsSelected Then
                            'Although an item is de-selected it, may
                            'be still checked (cursored out of view first)
                            If e.Item.Checked Then
                                e.Item.Checked = False
                            End If
                        End If
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        ' The flag is restored before the item is checked, so the ItemChecked
                        ' event raised here runs its full single-select handling: other checks are
                        ' cleared and the controls are refreshed.
                        m_IgnoreClicks = bLast
                        'Ensure this handles controls
                        If e.IsSelected Then
                            e.Item.Checked = True
                        End If
                    End Try
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub tbExtRec_ValueChanged(sender As Object, e As EventArgs) Handles tbExtRec.ValueChanged
        Try
            Dim vpSet As VolumeParams
            UpdateSliderInfo(tbExtRec, lblExtRecValue)
            ' The value label always follows the slider. A command is sent only for changes made
            ' while m_IgnoreClicks is False, so setting the slider from code under that flag sends
            ' nothing.
            If Not m_IgnoreClicks Then
                vpSet = New VolumeParams
                vpSet.ExtRecFlag = VoipComm.CommEnums.VolUseFlags.AbsVol
                vpSet.ExtRecVol = tbExtRec.Value
                ' The third argument is True here and False for the Set buttons. Both pass an
                ' absolute volume with only the external receive flag set.
                StartPendingCommand(CmdTypes.AbsVol, vpSet, True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
