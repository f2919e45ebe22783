' Drives the volume form's device list, volume sliders and background work for changing volumes on
' one or more devices. Selection changes flow through SetupSelectMode and SetupVolumeControls,
' which pick the visible volume panels and slider values from the checked list items. Commands are
' queued by StartPendingCommand under m_PendingLock and handed to a pending-command thread through
' m_PendingSignal or TimerCommand. A separate send thread and a UDP comm object are started for
' real-time adjustment and torn down together. List rows are updated through UpdateListByItem,
' which marshals to the UI thread and serializes on m_ListLock; m_IgnoreClicks is held True around
' programmatic control changes and restored afterwards.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Threading
Imports Nortavio.Common
Imports VIP102BTool.VoipComm
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports VoipDeviceInfo.CapabilityTools
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.FwImgData

Partial Friend Class frmVolume
    Inherits System.Windows.Forms.Form

#Region " Private Methods "

    ''' <summary>
    ''' Keeps m_InfoChanged and the Commit and Cancel buttons in step; off the UI thread it
    ''' re-enters itself through a synchronous Invoke, so the caller resumes only after the controls
    ''' are updated.
    ''' </summary>
    Private Sub SetupInfoChanged(ChangedVal As Boolean)
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetupInfoChangedDelegate(AddressOf SetupInfoChanged), New Object() {ChangedVal})
            Else
                m_InfoChanged = ChangedVal
                cmdCommit.Enabled = ChangedVal
                cmdCancel.Enabled = ChangedVal
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the Single/Multiple selection mode and then refreshes item checks and volume
    ''' controls. On FirstInit the radio buttons are set from the registry, or forced to single when
    ''' m_SingleOnly is set; on later calls the radio buttons are the source and the mode is saved.
    ''' Returns False if either InitItemChecks or SetupVolumeControls fails, but both are still run.
    ''' </summary>
    Private Function SetupSelectMode(ByVal FirstInit As Boolean) As Boolean
        Dim CurrentIgnoreVal As Boolean
        Try
            Dim RetVal As Boolean = True
            Dim SelectMode As Integer

            ' The caller's value is kept so the Finally block restores it rather than forcing
            ' False, which keeps nested callers such as ToggleAllChecks working.
            CurrentIgnoreVal = m_IgnoreClicks
            m_IgnoreClicks = True

            If FirstInit Then
                If m_SingleOnly Then
                    SelectMode = SelectModes.SelSingle
                Else
                    ' Val turns a missing or non-numeric registry string into 0; any value other
                    ' than SelMultiple then falls to the single-mode branch below.
                    SelectMode = CInt(Val(GetStringFromReg(REG_KEY_VOL_SELECT_MODE, CStr(SelectModes.SelSingle))))
                End If
                If SelectMode = SelectModes.SelMultiple Then
                    rbSingle.Checked = False
                    rbMultiple.Checked = True
                Else
                    rbMultiple.Checked = False
                    rbSingle.Checked = True
                End If
            End If
            ' m_SelMode always follows the radio buttons, so a first-init registry value and a
            ' user click take the same path.
            If rbMultiple.Checked Then
                m_SelMode = SelectModes.SelMultiple
            Else
                m_SelMode = SelectModes.SelSingle
            End If
            ' Saving is skipped on first init, where the value was just read, and when single mode
            ' is forced, so a forced mode never overwrites the user's stored choice.
            If (Not FirstInit) And (Not m_SingleOnly) Then
                SaveStringToReg(REG_KEY_VOL_SELECT_MODE, CStr(m_SelMode))
            End If
            ' All/None only make sense with multiple selection and more than one row; a single-row
            ' list keeps them disabled even in multiple mode.
            If (Not m_SingleOnly) And (m_SelMode = SelectModes.SelMultiple) And (lv1.Items.Count > 1) Then
                cmdAll.Enabled = True
                cmdNone.Enabled = True
            Else
                cmdAll.Enabled = False
                cmdNone.Enabled = False
            End If

            'Check in case selection errors are detected in here
            If Not InitItemChecks(FirstInit) Then
                RetVal = False
            End If

            If Not SetupVolumeControls() Then
                RetVal = False
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_IgnoreClicks = CurrentIgnoreVal
        End Try
    End Function

    ''' <summary>
    ''' Decides which volume panels to show, and for a single checked device what the sliders read,
    ''' then hands the chosen volume types to FillVolumeTypes. With nothing checked, the m_AnyX
    ''' flags (any device supports the type) decide. With one checked item, its own support decides
    ''' and m_SingleChecked is set, which UpdateListByItem later uses to keep the sliders matched.
    ''' With several checked, a type is shown if at least one checked item supports it.
    ''' </summary>
    Private Function SetupVolumeControls() As Boolean
        Dim CurrentIgnoreVal As Boolean
        Try
            Dim RetVal As Boolean = True
            Dim CheckedLength As Integer
            Dim NewVolume As Integer
            Dim InputAvail As Boolean = False
            Dim OutputAvail As Boolean = False
            Dim PageAvail As Boolean = False
            Dim ExtRecAvail As Boolean = False
            Dim ExtXmtAvail As Boolean = False
            Dim Item As ListViewItem
            Dim VolTypeList As New List(Of DeviceEnums.VolumeTypes)

            CurrentIgnoreVal = m_IgnoreClicks
            m_IgnoreClicks = True

            'Determine which volume types to add to the both the 'pending' and 'active' lists
            ' If any 'checked' items are found which support that volume type
            CheckedLength = lv1.CheckedItems.Count
            ' Zero checked items shows every type any device has, so the panels are not all hidden
            ' while nothing is selected.
            If CheckedLength = 0 Then
                'No checked items, set visibility according to 'any volume' availability
                m_SingleChecked = False
                InputAvail = m_AnyInput
                OutputAvail = m_AnyOutput
                PageAvail = m_AnyPage
                ExtRecAvail = m_AnyExtRec
                ExtXmtAvail = m_AnyExtXmt
            ElseIf CheckedLength = 1 Then
                'Exactly one item is checked, set visibility according to that device
                m_SingleChecked = True
                Item = lv1.CheckedItems(0)
                InputAvail = ItemHasVolume(Item, VolumeTypes.RecVol)
                OutputAvail = ItemHasVolume(Item, VolumeTypes.XmtVol)
                PageAvail = ItemHasVolume(Item, VolumeTypes.PageVol)
                ExtRecAvail = ItemHasVolume(Item, VolumeTypes.ExtRecVol)
                ExtXmtAvail = ItemHasVolume(Item, VolumeTypes.ExtXmtVol)
                If InputAvail Then
                    ' Val of an empty cell gives 0; a value outside the slider's Minimum..Maximum
                    ' leaves the slider where it was instead of raising an out-of-range error.
                    NewVolume = CInt(Val(Item.SubItems(chInputVol.Index).Text))
                    If (NewVolume >= tbInput.Minimum) And (NewVolume <= tbInput.Maximum) Then tbInput.Value = NewVolume
                End If
                If OutputAvail Then
                    NewVolume = CInt(Val(Item.SubItems(chOutputVol.Index).Text))
                    If (NewVolume >= tbOutput.Minimum) And (NewVolume <= tbOutput.Maximum) Then tbOutput.Value = NewVolume
                End If
                If PageAvail Then
                    NewVolume = CInt(Val(Item.SubItems(chPageVol.Index).Text))
                    If (NewVolume >= tbPage.Minimum) And (NewVolume <= tbPage.Maximum) Then tbPage.Value = NewVolume
                End If
                If ExtRecAvail Then
                    NewVolume = CInt(Val(Item.SubItems(chExtRecVol.Index).Text))
                    If (NewVolume >= tbExtRec.Minimum) And (NewVolume <= tbExtRec.Maximum) Then tbExtRec.Value = NewVolume
                End If
                If ExtXmtAvail Then
                    NewVolume = CInt(Val(Item.SubItems(chExtXmtVol.Index).Text))
                    If (NewVolume >= tbExtXmt.Minimum) And (NewVolume <= tbExtXmt.Maximum) Then tbExtXmt.Value = NewVolume
                End If

            Else
                'More than one item is checked, search each item for the 
                ' volume types that matter
                m_SingleChecked = False
                ' m_AnyX gates each test, so a type that no device supports is never looked for
                ' here.
                For Each Item In lv1.Items
                    If Item.Checked Then
                        If m_AnyInput AndAlso ItemHasVolume(Item, VolumeTypes.RecVol) Then InputAvail = True
                        If m_AnyOutput AndAlso ItemHasVolume(Item, VolumeTypes.XmtVol) Then OutputAvail = True
                        If m_AnyPage AndAlso ItemHasVolume(Item, VolumeTypes.PageVol) Then PageAvail = True
                        If m_AnyExtRec AndAlso ItemHasVolume(Item, VolumeTypes.ExtRecVol) Then ExtRecAvail = True
                        If m_AnyExtXmt AndAlso ItemHasVolume(Item, VolumeTypes.ExtXmtVol) Then ExtXmtAvail = True
                        ' Stops scanning once every type that exists on some device has been found
                        ' among the checked items. For example, if only input and output exist
                        ' anywhere and the second checked item supplies output after the first
                        ' supplied input, the loop exits there.
                        If ((InputAvail Or (Not m_AnyInput)) And
                            (OutputAvail Or (Not m_AnyOutput)) And
                            (ExtRecAvail Or (Not m_AnyExtRec)) And
                            (ExtXmtAvail Or (Not m_AnyExtXmt)) And
                            (PageAvail Or (Not m_AnyPage))) Then
                            Exit For
                        End If
                    End If
                Next
            End If

            PanelInput.Visible = InputAvail
            PanelOutput.Visible = OutputAvail
            PanelPage.Visible = PageAvail
            PanelExtRec.Visible = ExtRecAvail
            PanelExtXmt.Visible = ExtXmtAvail

            'Setup new volume type list
            If InputAvail Then VolTypeList.Add(VolumeTypes.RecVol)
            ' The list is built in a fixed order: receive, transmit, page, external receive,
            ' external transmit.
            If OutputAvail Then VolTypeList.Add(VolumeTypes.XmtVol)
            If PageAvail Then VolTypeList.Add(VolumeTypes.PageVol)
            If ExtRecAvail Then VolTypeList.Add(VolumeTypes.ExtRecVol)
            If ExtXmtAvail Then VolTypeList.Add(VolumeTypes.ExtXmtVol)

            'Fill both the 'pending' and 'active' volume type list with this new list
            If Not FillVolumeTypes(VolTypeList) Then RetVal = False

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_IgnoreClicks = CurrentIgnoreVal
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that queues a command with an empty VolumeParams and no slide delay.
    ''' The Commit and Cancel paths in the full overload do not read params, which makes this form
    ''' suited to them.
    ''' </summary>
    Private Function StartPendingCommand(ByVal CmdType As CmdTypes) As Boolean
        Dim Temporary As VolumeParams = New VolumeParams
        Dim RetVal As Boolean
        'This function queues the desired change by evaluating
        ' the 'ActiveCommand' and 'PendingCommand' states.

        Try
            RetVal = StartPendingCommand(CmdType, Temporary, False)
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Decides under m_PendingLock whether CmdType may be queued given the current active and
    ''' pending commands, then records it and wakes the pending thread. An absolute volume may join
    ''' an absolute volume that is already pending or active, so repeated slider moves merge into
    ''' one pending request. A step is accepted only when nothing is pending or active, and Commit
    ''' or Cancel likewise, though these two do not require checked items. Returns True only when
    ''' the command was queued.
    ''' </summary>
    Private Function StartPendingCommand(ByVal CmdType As CmdTypes, ByVal params As VolumeParams, ByVal UseSlideTime As Boolean) As Boolean
        Dim StartPending As Boolean
        Dim RetVal As Boolean
        Dim LastActive As CmdTypes
        Dim LastPending As CmdTypes

        Try
            RetVal = False
            StartPending = False
            SyncLock m_PendingLock
                ' Both states are read once inside the lock so the rules below see one consistent
                ' snapshot.
                LastActive = m_ActiveCommand
                LastPending = m_PendingCommand
                Select Case CmdType
                    Case CmdTypes.AbsVol
                        If AnyCheckedItems() Then
                            If (LastPending = CmdTypes.None Or LastPending = CmdTypes.AbsVol) AndAlso
                                (LastActive = CmdTypes.None Or LastActive = CmdTypes.AbsVol) AndAlso
                                params.AnyFlagsSet(CommEnums.VolUseFlags.AbsVol) Then StartPending = True
                        End If
                    Case CmdTypes.StepVol
                        If AnyCheckedItems() Then
                            If LastPending = CmdTypes.None AndAlso LastActive = CmdTypes.None AndAlso params.AnyFlagsSet(CommEnums.VolUseFlags.StepVol) Then StartPending = True
                        End If
                    Case CmdTypes.Commit, CmdTypes.Cancel
                        If LastPending = CmdTypes.None AndAlso LastActive = CmdTypes.None Then StartPending = True
                End Select

                If StartPending Then
                    ' The timer is stopped before the state changes so it cannot fire for a
                    ' half-updated pending request.
                    TimerCommand.Enabled = False
                    If StartPendingThread() Then
                        m_PendingCommand = CmdType
                        m_LastPending = CmdType
                        ' Command state is shown only when this call moves the queue from empty to
                        ' busy; a merged absolute-volume update leaves the existing display alone.
                        If LastPending = CmdTypes.None Then SetupCommandState(CmdType, False, "")
                        Select Case CmdType
                            Case CmdTypes.AbsVol
                                ' Only the absolute-volume fields flagged in params are copied, so
                                ' earlier flagged values for other volume types in the same
                                ' pending request survive. For example, an input change followed
                                ' by an output change before the thread runs leaves both queued.
                                m_PendingParams.StoreFlaggedParams(params, CommEnums.VolUseFlags.AbsVol)
                                ' With UseSlideTime the thread is woken later by TimerCommand, so
                                ' a burst of slider moves sends only the last values; otherwise it
                                ' is signalled at once.
                                If UseSlideTime Then
                                    TimerCommand.Enabled = True
                                Else
                                    m_PendingSignal.Set()
                                End If
                            Case CmdTypes.StepVol
                                'Handle multiple sequential steps
                                m_PendingParams.InitVolumeParams()
                                m_PendingParams.StoreFlaggedParams(params, CommEnums.VolUseFlags.StepVol)
                                m_PendingSignal.Set()
                            Case CmdTypes.Commit, CmdTypes.Cancel
                                m_PendingParams.InitVolumeParams()
                                m_PendingSignal.Set()
                        End Select
                        RetVal = True
                    Else
                        ' If the thread could not be started but a command is still pending, the
                        ' timer is re-enabled so that pending work is retried rather than left
                        ' stalled.
                        If m_PendingCommand <> CmdTypes.None Then
                            TimerCommand.Enabled = True
                        End If
                    End If
                End If
            End SyncLock

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Ensures the pending-command thread exists and is running, creating m_PendingSignal on first
    ''' use. Returns True when a thread is already alive or a new one started, and False only if an
    ''' exception occurred. Callers hold m_PendingLock while calling it.
    ''' </summary>
    Private Function StartPendingThread() As Boolean
        Dim StartThd As Boolean

        Try
            If m_PendingSignal Is Nothing Then m_PendingSignal = New AutoResetEvent(False)

            StartThd = False
            If m_thdForPending Is Nothing Then
                StartThd = True
            ElseIf Not m_thdForPending.IsAlive Then
                StartThd = True
            End If
            If StartThd Then
                ' The event is cleared before a new thread starts so a signal left over from a
                ' finished thread does not trigger an immediate pass with no queued work.
                m_PendingSignal.Reset()
                m_thdForPending = New Thread(AddressOf ProcessPendingCommands)
                m_thdForPending.Start()
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns on real-time volume adjustment when at least one box matches the conditions,
    ''' restricted to SingleMac in single-device mode. Builds the UDP comm object once with the
    ''' active encryption keys, then starts the send thread and shows the real-time controls. Any
    ''' path that leaves m_RealTimeAvail False, including an exception, ends in
    ''' StopRealTimeAdjustments through the Finally block.
    ''' </summary>
    Private Sub StartRealTimeAdjustments()
        Dim InitBlocked As Boolean

        Try
            m_RealTimeAvail = False
            Dim BoxConds As New DataSupport.BoxConditions
            BoxConds.VerifiedOnly = True
            BoxConds.ExcludeSample = True
            BoxConds.DevCondition = DevConditionTypes.RealTimeVolume
            BoxConds.StateCondition = StateConditionTypes.StateForVolumeAdjust

            If m_SingleDevice Then
                BoxConds.SelectedMacs = New HashSet(Of String)
                BoxConds.SelectedMacs.Add(SingleMac)
            End If
            If dbAccess.Boxes_ExistForConditions(BoxConds) Then
                If myUDPComm Is Nothing Then
                    Dim ActiveKeySet As HashSet(Of String)
                    ActiveKeySet = New HashSet(Of String)
                    ' In single-device mode only that device's key is used, and m_ActiveKeys is
                    ' replaced only when a non-blank key exists; otherwise m_ActiveKeys is filled
                    ' with every active key and their values become the key set.
                    If m_SingleDevice Then
                        Dim ActiveKey As String
                        ActiveKey = dbAccess.EncryptComms_GetActiveKey(SingleMac)
                        If Not String.IsNullOrWhiteSpace(ActiveKey) Then
                            m_ActiveKeys = New Dictionary(Of String, String)
                            m_ActiveKeys.Add(SingleMac, ActiveKey)
                            ActiveKeySet.Add(ActiveKey)
                        End If
                    Else
                        If dbAccess.EncryptComms_GetActiveKeys(m_ActiveKeys) AndAlso
                            m_ActiveKeys IsNot Nothing AndAlso
                            m_ActiveKeys.Count > 0 Then
                            ActiveKeySet = New HashSet(Of String)(m_ActiveKeys.Values)
                        End If
                    End If
                    ' An empty key set is still passed when no keys were found.
                    myUDPComm = New clsUDPComm(ActiveKeySet.ToList)
                End If
                If myUDPComm.StartVolumeCommands(InitBlocked) Then
                    ' The VolumeAdjusted handler and the send thread are set up only when
                    ' StartVolumeCommands succeeds and InitBlocked is False; in every other case
                    ' m_RealTimeAvail stays False and the Finally block tears down.
                    If Not InitBlocked Then
                        AddHandler myUDPComm.VolumeAdjusted, AddressOf ProcessVolResp

                        'Start sending volume & blocking thread
                        m_SendSignal = New AutoResetEvent(False)
                        m_thdForSend = New Thread(AddressOf ProcessRealTimeCommands)
                        m_thdForSend.Start()

                        cmdSample.Visible = True
                        pbRealTime.Visible = True
                        lblRealTime.Visible = True
                        m_RealTimeAvail = True

                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If Not m_RealTimeAvail Then StopRealTimeAdjustments()
        End Try
    End Sub

    ''' <summary>
    ''' Waits up to STOP_THREAD_DELAY for the close thread while holding m_ActiveLock, then drops
    ''' the reference, so other code that takes m_ActiveLock sees either the running thread or
    ''' Nothing.
    ''' </summary>
    Private Sub StopCloseThread()

        Try
            If Not (m_thdForClose Is Nothing) Then
                SyncLock m_ActiveLock
                    ThreadSupport.WaitOnThread(m_thdForClose, STOP_THREAD_DELAY)
                    m_thdForClose = Nothing
                End SyncLock
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Waits up to STOP_THREAD_DELAY for the pending thread and clears the reference, so the next
    ''' StartPendingThread call creates a new thread.
    ''' </summary>
    Private Sub StopPendingThread()

        Try
            'Wait for pending thread to stop
            ThreadSupport.WaitOnThread(m_thdForPending, STOP_THREAD_DELAY)
            m_thdForPending = Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the real-time controls and closes any sample form, waits for the send thread, then
    ''' detaches and disposes the UDP comm object. Each stage has its own Try so a failure in one
    ''' still lets the later stages run. The comm object is freed only after the wait on the send
    ''' thread, and m_RealTimeAvail is always left False.
    ''' </summary>
    Private Sub StopRealTimeAdjustments()

        Try
            cmdSample.Visible = False
            pbRealTime.Visible = False
            lblRealTime.Visible = False
            'End real time option
            If m_SampleForm IsNot Nothing Then
                m_SampleForm.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Try
            'Wait for send thread to stop
            ThreadSupport.WaitOnThread(m_thdForSend, STOP_THREAD_DELAY)
            m_thdForSend = Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Try
            'Free comm object
            If myUDPComm IsNot Nothing Then
                RemoveHandler myUDPComm.VolumeAdjusted, AddressOf ProcessVolResp
                myUDPComm.Dispose()
                myUDPComm = Nothing
            End If
            ' m_SendSignal is dropped here, and StartRealTimeAdjustments creates a fresh event
            ' each time it starts the send thread.
            m_SendSignal = Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_RealTimeAvail = False
        End Try
    End Sub

    ''' <summary>
    ''' Sets every row's check to CheckedState with m_IgnoreClicks held True, so per-item check
    ''' handling is suppressed, and then recomputes the volume controls once for the whole change.
    ''' Rows already in that state are not touched.
    ''' </summary>
    Private Function ToggleAllChecks(ByVal CheckedState As Boolean) As Boolean
        Dim item As ListViewItem
        Dim CurrentIgnoreVal As Boolean

        Try
            Dim RetVal As Boolean = True
            CurrentIgnoreVal = m_IgnoreClicks
            m_IgnoreClicks = True
            For Each item In lv1.Items
                If item.Checked <> CheckedState Then item.Checked = CheckedState
            Next
            If Not SetupVolumeControls() Then RetVal = False

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_IgnoreClicks = CurrentIgnoreVal
        End Try
    End Function

    ''' <summary>
    ''' Applies one ListUpdateArgs to a list row: status colour, the current and original text of
    ''' each supported volume column, cell colours, modified and finalized text, and optionally the
    ''' sliders. Off the UI thread it re-posts itself, with Invoke when WaitForDone is set and
    ''' BeginInvoke otherwise. Nothing happens when UpdateArgs is Nothing, or when lvItem is Nothing
    ''' on the UI thread. Work is done under m_ListLock, and columns for volume types the row does
    ''' not support are never written.
    ''' </summary>
    Private Sub UpdateListByItem(ByRef lvItem As ListViewItem, ByVal UpdateArgs As ListUpdateArgs)
        Dim InClrIndex As Integer
        Dim OutClrIndex As Integer
        Dim PageClrIndex As Integer
        Dim ExtRecClrIndex As Integer
        Dim ExtXmtClrIndex As Integer
        Dim StatusClrIndex As Integer

        Try

            If UpdateArgs IsNot Nothing Then
                If lv1.InvokeRequired Then
                    If UpdateArgs.WaitForDone Then
                        lv1.Invoke(New UpdateListByItemDelegate(AddressOf UpdateListByItem), New Object() {lvItem, UpdateArgs})
                    Else
                        lv1.BeginInvoke(New UpdateListByItemDelegate(AddressOf UpdateListByItem), New Object() {lvItem, UpdateArgs})
                    End If
                ElseIf lvItem IsNot Nothing Then
                    Dim ShowInput As Boolean
                    Dim ShowOutput As Boolean
                    Dim ShowPage As Boolean
                    Dim ShowExtRec As Boolean
                    Dim ShowExtXmt As Boolean
                    Dim NewVolState As clsVolStates.VolStates
                    Dim OldIgnoreClicks As Boolean
                    Dim SliderVal As Integer

                    SyncLock m_ListLock
                        StatusClrIndex = chStatus.Index
                        InClrIndex = chInputVol.Index
                        OutClrIndex = chOutputVol.Index
                        PageClrIndex = chPageVol.Index
                        ExtRecClrIndex = chExtRecVol.Index
                        ExtXmtClrIndex = chExtXmtVol.Index
                        ShowInput = ItemHasVolume(lvItem, VolumeTypes.RecVol)
                        ShowOutput = ItemHasVolume(lvItem, VolumeTypes.XmtVol)
                        ShowPage = ItemHasVolume(lvItem, VolumeTypes.PageVol)
                        ShowExtRec = ItemHasVolume(lvItem, VolumeTypes.ExtRecVol)
                        ShowExtXmt = ItemHasVolume(lvItem, VolumeTypes.ExtXmtVol)

                        If UpdateArgs.SetVolState Or UpdateArgs.RefreshVolState Then
                            If UpdateArgs.RefreshVolState Then
                                ' RefreshVolState recolours from the state stored in the status
                                ' cell's Tag, while SetVolState uses the state passed in.
                                NewVolState = CType(CInt(Val(lvItem.SubItems(StatusClrIndex).Tag)), clsVolStates.VolStates)
                            Else
                                NewVolState = UpdateArgs.VolState
                                ' Working is shown by colour but not stored in the Tag, so a later
                                ' refresh returns to the last non-working state.
                                If NewVolState <> clsVolStates.VolStates.Working Then
                                    lvItem.SubItems(StatusClrIndex).Tag = NewVolState
                                End If
                            End If
                            lvItem.SubItems(StatusClrIndex).BackColor = GetStateColor(NewVolState)
                        End If

                        If ShowInput Then
                            ' CopyFromOrig restores the displayed value from the original column
                            ' and takes precedence over SetInputVol and CopyToOrig. CopyToOrig
                            ' stores UpdateArgs.InputVol as the new original, not the current cell
                            ' text.
                            If UpdateArgs.CopyFromOrig Then
                                lvItem.SubItems(InClrIndex).Text = lvItem.SubItems(ColInputOrig).Text
                            Else
                                If UpdateArgs.SetInputVol Then
                                    lvItem.SubItems(InClrIndex).Text = CStr(UpdateArgs.InputVol)
                                End If
                                If UpdateArgs.CopyToOrig Then
                                    lvItem.SubItems(ColInputOrig).Text = CStr(UpdateArgs.InputVol)
                                End If
                            End If
                            ' SetChangedColor recolours only cells whose back colour already
                            ' differs from the list's, that is cells already marked; SetInputColor
                            ' recolours unconditionally. The same rules apply to every volume
                            ' column below.
                            If UpdateArgs.SetChangedColor Then
                                If lvItem.SubItems(InClrIndex).BackColor <> lv1.BackColor Then
                                    ChangeItemColor(lvItem, InClrIndex, UpdateArgs.InputColor)
                                End If
                            ElseIf UpdateArgs.SetInputColor Then
                                ChangeItemColor(lvItem, InClrIndex, UpdateArgs.InputColor)
                            End If
                        End If

                        If ShowOutput Then
                            If UpdateArgs.CopyFromOrig Then
                                lvItem.SubItems(OutClrIndex).Text = lvItem.SubItems(ColOutputOrig).Text
                            Else
                                If UpdateArgs.SetOutputVol Then
                                    lvItem.SubItems(OutClrIndex).Text = CStr(UpdateArgs.OutputVol)
                                End If
                                If UpdateArgs.CopyToOrig Then
                                    lvItem.SubItems(ColOutputOrig).Text = CStr(UpdateArgs.OutputVol)
                                End If
                            End If
                            If UpdateArgs.SetChangedColor Then
                                If lvItem.SubItems(OutClrIndex).BackColor <> lv1.BackColor Then
                                    ChangeItemColor(lvItem, OutClrIndex, UpdateArgs.OutputColor)
                                End If
                            ElseIf UpdateArgs.SetOutputColor Then
                                ChangeItemColor(lvItem, OutClrIndex, UpdateArgs.OutputColor)
                            End If
                        End If

                        If ShowPage Then
                            If UpdateArgs.CopyFromOrig Then
                                lvItem.SubItems(PageClrIndex).Text = lvItem.SubItems(16).Text
                            Else
                                If UpdateArgs.SetPageVol Then
                                    lvItem.SubItems(PageClrIndex).Text = CStr(UpdateArgs.PageVol)
                                End If
                                If UpdateArgs.CopyToOrig Then
                                    lvItem.SubItems(16).Text = CStr(UpdateArgs.PageVol)
                                End If
                            End If
                            If UpdateArgs.SetChangedColor Then
                                If lvItem.SubItems(PageClrIndex).BackColor <> lv1.BackColor Then
                                    ChangeItemColor(lvItem, PageClrIndex, UpdateArgs.PageColor)
                                End If
                            ElseIf UpdateArgs.SetPageColor Then
                                ChangeItemColor(lvItem, PageClrIndex, UpdateArgs.PageColor)
                            End If
                        End If

                        If ShowExtRec Then
                            If UpdateArgs.CopyFromOrig Then
                                lvItem.SubItems(ExtRecClrIndex).Text = lvItem.SubItems(ColExtRecOrig).Text
                            Else
                                If UpdateArgs.SetExtRecVol Then
                                    lvItem.SubItems(ExtRecClrIndex).Text = CStr(UpdateArgs.ExtRecVol)
                                End If
                                If UpdateArgs.CopyToOrig Then
                                    lvItem.SubItems(ColExtRecOrig).Text = CStr(UpdateArgs.ExtRecVol)
                                End If
                            End If
                            If UpdateArgs.SetChangedColor Then
                                If lvItem.SubItems(ExtRecClrIndex).BackColor <> lv1.BackColor Then
                                    ChangeItemColor(lvItem, ExtRecClrIndex, UpdateArgs.ExtRecColor)
                                End If
                            ElseIf UpdateArgs.SetExtRecColor Then
                                ChangeItemColor(lvItem, ExtRecClrIndex, UpdateArgs.ExtRecColor)
                            End If
                        End If

                        If ShowExtXmt Then
                            If UpdateArgs.CopyFromOrig Then
                                lvItem.SubItems(ExtXmtClrIndex).Text = lvItem.SubItems(ColExtXmtOrig).Text
                            Else
                                If UpdateArgs.SetExtXmtVol Then
                                    lvItem.SubItems(ExtXmtClrIndex).Text = CStr(UpdateArgs.ExtXmtVol)
                                End If
                                If UpdateArgs.CopyToOrig Then
                                    lvItem.SubItems(ColExtXmtOrig).Text = CStr(UpdateArgs.ExtXmtVol)
                                End If
                            End If
                            If UpdateArgs.SetChangedColor Then
                                If lvItem.SubItems(ExtXmtClrIndex).BackColor <> lv1.BackColor Then
                                    ChangeItemColor(lvItem, ExtXmtClrIndex, UpdateArgs.ExtXmtColor)
                                End If
                            ElseIf UpdateArgs.SetExtXmtColor Then
                                ChangeItemColor(lvItem, ExtXmtClrIndex, UpdateArgs.ExtXmtColor)
                            End If
                        End If

                        ' The modified and finalized columns are written from the strings in
                        ' UpdateArgs without checking which volume types the row supports.
                        If UpdateArgs.SetModified Then lvItem.SubItems(ColModified).Text = UpdateArgs.ModifiedStr
                        If UpdateArgs.SetFinalized Then lvItem.SubItems(ColFinalized).Text = UpdateArgs.FinalizedStr

                        ' Sliders follow a row only when it is the one checked item, the same case
                        ' in which SetupVolumeControls loads the sliders from a single item;
                        ' m_IgnoreClicks is held True so the slider changes are not taken as user
                        ' input.
                        If UpdateArgs.TryMatchSliders AndAlso lvItem.Checked AndAlso m_SingleChecked Then
                            'Make sure our sliders match our volume
                            Try
                                OldIgnoreClicks = m_IgnoreClicks
                                m_IgnoreClicks = True
                                ' Empty cells are skipped rather than read as 0, and values
                                ' outside a slider's range leave that slider unchanged.
                                If ShowInput AndAlso Len(lvItem.SubItems(InClrIndex).Text) > 0 Then
                                    SliderVal = CInt(Val(lvItem.SubItems(InClrIndex).Text))
                                    If (SliderVal >= tbInput.Minimum) And (SliderVal <= tbInput.Maximum) Then tbInput.Value = SliderVal
                                End If
                                If ShowOutput AndAlso Len(lvItem.SubItems(OutClrIndex).Text) > 0 Then
                                    SliderVal = CInt(Val(lvItem.SubItems(OutClrIndex).Text))
                                    If (SliderVal >= tbOutput.Minimum) And (SliderVal <= tbOutput.Maximum) Then tbOutput.Value = SliderVal
                                End If
                                If ShowPage AndAlso Len(lvItem.SubItems(PageClrIndex).Text) > 0 Then
                                    SliderVal = CInt(Val(lvItem.SubItems(PageClrIndex).Text))
                                    If (SliderVal >= tbPage.Minimum) And (SliderVal <= tbPage.Maximum) Then tbPage.Value = SliderVal
                                End If
                                If ShowExtRec AndAlso Len(lvItem.SubItems(ExtRecClrIndex).Text) > 0 Then
                                    SliderVal = CInt(Val(lvItem.SubItems(ExtRecClrIndex).Text))
                                    If (SliderVal >= tbExtRec.Minimum) And (SliderVal <= tbExtRec.Maximum) Then tbExtRec.Value = SliderVal
                                End If
                                If ShowExtXmt AndAlso Len(lvItem.SubItems(ExtXmtClrIndex).Text) > 0 Then
                                    SliderVal = CInt(Val(lvItem.SubItems(ExtXmtClrIndex).Text))
                                    If (SliderVal >= tbExtXmt.Minimum) And (SliderVal <= tbExtXmt.Maximum) Then tbExtXmt.Value = SliderVal
                                End If

                            Catch ex As Exception
                                Trace.WriteLine(ex.ToString)
                            Finally
                                ' Restoring the earlier value rather than False keeps an outer
                                ' caller's suppression in force.
                                m_IgnoreClicks = OldIgnoreClicks
                            End Try
                        End If
                    End SyncLock
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
