' Runs volume requests for the checked device rows of the list on background threads.
' ProcessPendingCommands waits for a pending request, copies it under m_PendingLock, and passes it
' to PerformVolumeCommand. PerformVolumeCommand moves the call onto the form's thread and
' dispatches to PerformVolumeAdjust, PerformCommit or PerformCancel. PerformVolumeAdjust computes
' the new volumes, refreshes the rows, and for real-time rows fills the per-MAC records in
' m_VolCommands and adds the MACs to m_ActiveMacs. m_SendSignal then wakes
' ProcessRealTimeCommands, which sends UDP volume or finalize packets for each MAC in
' m_WorkingMacs until that MAC has no work left or has used its attempts. m_ClosingSignal and
' m_Closing end both loops.
Imports System.Threading
Imports VIP102BTool.VoipComm
Imports VIP102BTool.VoipComm.CommEnums

Partial Friend Class frmVolume
    Inherits System.Windows.Forms.Form

    ' =============================================================
    '     CONSTANTS 
    ' =============================================================

    ' =============================================================
    '     DECLARATIONS 
    ' =============================================================

#Region "Adjust Volume Commands"

    ''' <summary>
    ''' Applies an absolute or step volume change to every checked row and returns False if any row
    ''' could not be handled; AnyActive comes back True only when at least one real-time device got
    ''' a command to send. Rows without real-time support are only marked as pending in the list.
    ''' Within this file it is reached only through PerformVolumeCommand for AbsVol and StepVol, on
    ''' the form's thread, while the pending thread holds m_ActiveLock.
    ''' </summary>
    Private Function PerformVolumeAdjust(ByRef AnyActive As Boolean, _
                                         ByVal CmdType As CmdTypes, _
                                         ByVal params As VolumeParams, _
                                         ByVal MessageID As Integer) As Boolean
        ' The per-row values and flags below are declared once outside the loop, so each checked
        ' row must reset them before use or the previous row's results would carry over.
        Dim macaddr As String
        Dim chnnum As Integer
        Dim newinput As Integer
        Dim newoutput As Integer
        Dim newpage As Integer
        Dim newrecvol As Integer
        Dim newxmtvol As Integer

        Dim inputflag As Boolean
        Dim outputflag As Boolean
        Dim pageflag As Boolean
        Dim extrecflag As Boolean
        Dim extxmtflag As Boolean
        Dim inputupdate As Boolean
        Dim outputupdate As Boolean
        Dim pageupdate As Boolean
        Dim extrecupdate As Boolean
        Dim extxmtupdate As Boolean
        Dim retval As Boolean
        Dim UpdateFlags As Boolean
        Dim tmpcmd As clsVolCommand
        Dim tmpargs As ListUpdateArgs

        ' retval starts True and is only ever cleared, so one failed row makes the whole call
        ' return False while the remaining rows are still processed.
        Try
            retval = True
            AnyActive = False
            UpdateFlags = False
            Dim useflag As VolUseFlags

            Dim i As ListViewItem

            ' Suspends list repainting during the batch of row updates; the matching EndUpdate
            ' sits in Finally so the list is redrawn even when an exception escapes.
            lv1.BeginUpdate()
            ' Turns the command type into the flag value a volume must carry in params to be
            ' changed: AbsVol matches only volumes flagged AbsVol, StepVol only those flagged
            ' StepVol. Any other command type gives Ignore.
            Select Case CmdType
                Case CmdTypes.AbsVol
                    useflag = VolUseFlags.AbsVol
                Case CmdTypes.StepVol
                    useflag = VolUseFlags.StepVol
                Case Else
                    useflag = VolUseFlags.Ignore
            End Select

            ' Each row is wrapped in its own Try so an exception in one row is traced and counted
            ' as a failure without stopping the other rows.
            For Each i In lv1.Items
                Try
                    If i.Checked Then
                        ' Reset for this row; see the note on the shared declarations above.
                        newinput = 0
                        newoutput = 0
                        newpage = 0
                        newrecvol = 0
                        newxmtvol = 0

                        inputupdate = False
                        outputupdate = False
                        pageupdate = False
                        extrecupdate = False
                        extxmtupdate = False

                        inputflag = False
                        outputflag = False
                        pageflag = False
                        extrecflag = False
                        extxmtflag = False

                        ' The row Tag holds whether the device takes real-time commands, and the
                        ' channel number is kept in the Tag of the channel sub-item rather than in
                        ' its text.
                        Dim hasrt As Boolean = CBool(i.Tag)
                        macaddr = i.SubItems(ColMac).Text
                        chnnum = CInt(i.SubItems(chChannel.Index).Tag)

                        'determine which volumes are affected by the command
                        If params.InputFlag = useflag Then
                            ' A volume is changed only when its flag matches the command's mode
                            ' and ItemHasVolume reports that the row's device has that kind of
                            ' volume; otherwise it stays False and the volume is left alone.
                            inputflag = ItemHasVolume(i, VoipDeviceInfo.DeviceEnums.VolumeTypes.RecVol)
                        End If
                        If params.OutputFlag = useflag Then
                            outputflag = ItemHasVolume(i, VoipDeviceInfo.DeviceEnums.VolumeTypes.XmtVol)
                        End If
                        If params.PageFlag = useflag Then
                            pageflag = ItemHasVolume(i, VoipDeviceInfo.DeviceEnums.VolumeTypes.PageVol)
                        End If
                        If params.ExtRecFlag = useflag Then
                            extrecflag = ItemHasVolume(i, VoipDeviceInfo.DeviceEnums.VolumeTypes.ExtRecVol)
                        End If
                        If params.ExtXmtFlag = useflag Then
                            extxmtflag = ItemHasVolume(i, VoipDeviceInfo.DeviceEnums.VolumeTypes.ExtXmtVol)
                        End If

                        'If any volume changes will take place, add a tag command for the item
                        If (Len(macaddr) = 0) Or (chnnum < 0) Then
                            ' A row with no MAC text or a negative channel is counted as a
                            ' failure, and none of its volumes are computed or shown as changed.
                            retval = False
                        ElseIf inputflag Or outputflag Or pageflag Or extrecflag Or extxmtflag Then
                            ' AbsVol takes the requested value as is. StepVol adds the requested
                            ' amount to the value the list currently shows and passes the sum
                            ' through ValidateVolume.
                            If inputflag Then
                                If params.InputFlag = VolUseFlags.AbsVol Then
                                    newinput = params.InputVol
                                ElseIf params.InputFlag = VolUseFlags.StepVol Then
                                    ' Val reads the leading number in the cell text, so a cell
                                    ' showing "12" with a step of -3 gives 9 before
                                    ' ValidateVolume. Text that does not start with a number reads
                                    ' as 0.
                                    newinput = CInt(Val(i.SubItems(chInputVol.Index).Text)) + params.InputVol
                                    newinput = ValidateVolume(newinput)
                                End If
                            End If
                            If (outputflag) Then
                                If (params.OutputFlag = VolUseFlags.AbsVol) Then
                                    newoutput = params.OutputVol
                                ElseIf (params.OutputFlag = VolUseFlags.StepVol) Then
                                    newoutput = CInt(Val(i.SubItems(chOutputVol.Index).Text)) + params.OutputVol
                                    newoutput = ValidateVolume(newoutput)
                                End If
                            End If
                            If (pageflag) Then
                                If (params.PageFlag = VolUseFlags.AbsVol) Then
                                    newpage = params.PageVol
                                ElseIf (params.PageFlag = VolUseFlags.StepVol) Then
                                    newpage = CInt(Val(i.SubItems(chPageVol.Index).Text)) + params.PageVol
                                    newpage = ValidateVolume(newpage)
                                End If
                            End If
                            If (extrecflag) Then
                                If (params.ExtRecFlag = VolUseFlags.AbsVol) Then
                                    newrecvol = params.ExtRecVol
                                ElseIf (params.ExtRecFlag = VolUseFlags.StepVol) Then
                                    newrecvol = CInt(Val(i.SubItems(chExtRecVol.Index).Text)) + params.ExtRecVol
                                    newrecvol = ValidateVolume(newrecvol)
                                End If
                            End If
                            If (extxmtflag) Then
                                If (params.ExtXmtFlag = VolUseFlags.AbsVol) Then
                                    newxmtvol = params.ExtXmtVol
                                ElseIf (params.ExtXmtFlag = VolUseFlags.StepVol) Then
                                    newxmtvol = CInt(Val(i.SubItems(chExtXmtVol.Index).Text)) + params.ExtXmtVol
                                    newxmtvol = ValidateVolume(newxmtvol)
                                End If
                            End If

                            'do realtime stuff
                            If (hasrt) Then
                                ' A real-time row needs a positive message ID and an existing
                                ' command record for its MAC. Without them nothing is queued, the
                                ' update flags stay False, and the row's volumes are drawn in
                                ' FAILURE_COLOR further down.
                                If (MessageID <= 0) Then
                                    retval = False
                                ElseIf Not (m_VolCommands.ContainsKey(macaddr)) Then
                                    retval = False
                                Else
                                    ' The record gets the original flag and requested amount, not
                                    ' the locally computed new value, so the sending thread
                                    ' applies the change as absolute or step on its own terms.
                                    tmpcmd = m_VolCommands(macaddr)
                                    If (inputflag) Then
                                        tmpcmd.InputFlag = params.InputFlag
                                        tmpcmd.InputVol = params.InputVol
                                        inputupdate = True
                                    End If
                                    If (outputflag) Then
                                        tmpcmd.OutputFlag = params.OutputFlag
                                        tmpcmd.OutputVol = params.OutputVol
                                        outputupdate = True
                                    End If
                                    If (pageflag) Then
                                        tmpcmd.PageFlag = params.PageFlag
                                        tmpcmd.PageVol = params.PageVol
                                        pageupdate = True
                                    End If
                                    If (extrecflag) Then
                                        tmpcmd.ExtRecFlag = params.ExtRecFlag
                                        tmpcmd.ExtRecVol = params.ExtRecVol
                                        extrecupdate = True
                                    End If
                                    If (extxmtflag) Then
                                        tmpcmd.ExtXmtFlag = params.ExtXmtFlag
                                        tmpcmd.ExtXmtVol = params.ExtXmtVol
                                        extxmtupdate = True
                                    End If
                                    ' Arms the record for ProcessRealTimeCommands. It gets the new
                                    ' message ID and a zero attempt count, since sending stops
                                    ' after five attempts. The finalize flag is cleared and the
                                    ' row's channel is flagged, so several checked channels of one
                                    ' device share one record.
                                    If inputupdate Or outputupdate Or pageupdate Or extrecupdate Or extxmtupdate Then
                                        AnyActive = True
                                        tmpcmd.MessageID = MessageID
                                        tmpcmd.NumAttempts = 0
                                        tmpcmd.FinalizeFlag = VolFinalizeFlags.Ignore
                                        tmpcmd.SetChannelFlag(chnnum, True)
                                        m_VolCommands(macaddr) = tmpcmd
                                        ' m_ActiveMacs has no duplicates even when several
                                        ' channels of the same device are checked.
                                        ' ProcessPendingCommands later copies it into
                                        ' m_WorkingMacs.
                                        If Not (m_ActiveMacs.Contains(macaddr)) Then
                                            m_ActiveMacs.Add(macaddr)
                                        End If
                                    End If

                                End If
                            End If

                            ' Builds the list update for the row. Each changed volume ends in one
                            ' of three states: not real-time gives AdjPending in CHANGE_COLOR,
                            ' real-time and queued gives Working in CHANGE_COLOR, and real-time
                            ' but not queued gives AdjPending in FAILURE_COLOR and makes the call
                            ' return False.
                            tmpargs = New ListUpdateArgs
                            If inputflag Then
                                ' Any volume written to the list sets UpdateFlags, which makes the
                                ' Finally block report that the setup changed.
                                UpdateFlags = True
                                tmpargs.UseInputVol(newinput)
                                If Not (hasrt) Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseInputColor(CHANGE_COLOR)
                                ElseIf inputupdate Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.Working)
                                    tmpargs.UseInputColor(CHANGE_COLOR)
                                Else
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseInputColor(FAILURE_COLOR)
                                    retval = False
                                End If
                            End If
                            If (outputflag) Then
                                UpdateFlags = True
                                tmpargs.UseOutputVol(newoutput)
                                If Not (hasrt) Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseOutputColor(CHANGE_COLOR)
                                ElseIf outputupdate Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.Working)
                                    tmpargs.UseOutputColor(CHANGE_COLOR)
                                Else
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseOutputColor(FAILURE_COLOR)
                                    retval = False
                                End If

                            End If
                            If (pageflag) Then
                                UpdateFlags = True
                                tmpargs.UsePageVol(newpage)
                                If Not (hasrt) Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UsePageColor(CHANGE_COLOR)
                                ElseIf pageupdate Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.Working)
                                    tmpargs.UsePageColor(CHANGE_COLOR)
                                Else
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UsePageColor(FAILURE_COLOR)
                                    retval = False
                                End If
                            End If
                            If (extrecflag) Then
                                UpdateFlags = True
                                tmpargs.UseExtRecVol(newrecvol)
                                If Not (hasrt) Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseExtRecColor(CHANGE_COLOR)
                                ElseIf extrecupdate Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.Working)
                                    tmpargs.UseExtRecColor(CHANGE_COLOR)
                                Else
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseExtRecColor(FAILURE_COLOR)
                                    retval = False
                                End If
                            End If
                            If (extxmtflag) Then
                                UpdateFlags = True
                                tmpargs.UseExtXmtVol(newxmtvol)
                                If Not (hasrt) Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseExtXmtColor(CHANGE_COLOR)
                                ElseIf extxmtupdate Then
                                    tmpargs.UseVolState(clsVolStates.VolStates.Working)
                                    tmpargs.UseExtXmtColor(CHANGE_COLOR)
                                Else
                                    tmpargs.UseVolState(clsVolStates.VolStates.AdjPending)
                                    tmpargs.UseExtXmtColor(FAILURE_COLOR)
                                    retval = False
                                End If

                            End If

                            ' Only step commands set TryMatchSliders on the list update.
                            If CmdType = CmdTypes.StepVol Then
                                tmpargs.TryMatchSliders = True
                            End If
                            ' Writes the new values, colours and state into the row. It runs only
                            ' when at least one volume of the row was selected.
                            UpdateListByItem(i, tmpargs)
                        End If
                    End If

                Catch ex As Exception
                    ' This row failed, but the loop carries on to the next checked row.
                    retval = False
                    Trace.WriteLine(ex.ToString)
                End Try

            Next
            Return retval
        Catch ex As Exception
            retval = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            lv1.EndUpdate()
            ' Runs even after an exception, so rows already written before a failure are still
            ' reported as changed.
            If (UpdateFlags) Then
                SetupInfoChanged(True)
            End If
        End Try

    End Function

#End Region

#Region "Cancel Commit Commands"

    ''' <summary>
    ''' Runs one command on the form's thread and returns False if it failed. AnyActive reports
    ''' whether real-time work was queued. Commands other than AbsVol, StepVol, Commit and Cancel do
    ''' nothing and return True.
    ''' </summary>
    Private Function PerformVolumeCommand(ByRef AnyActive As Boolean, _
                                         ByVal CmdType As CmdTypes, _
                                          ByVal params As VolumeParams, _
                                          ByVal MessageID As Integer) As Boolean
        Dim Args(3) As Object

        Dim retval As Boolean
        Try
            retval = True
            AnyActive = False
            ' When called from a worker thread, the same method is invoked again on the form's
            ' thread with its arguments packed into an array.
            If (Me.InvokeRequired) Then
                Args(0) = AnyActive
                Args(1) = CmdType
                Args(2) = params
                Args(3) = MessageID
                ' Control.Invoke writes ByRef parameters back into the argument array, which is
                ' why AnyActive is read from Args(0) afterwards. The Object that Invoke returns is
                ' taken as the Boolean result.
                If Not Me.Invoke(New PerformVolumeCommandDelegate(AddressOf PerformVolumeCommand), Args) Then
                    retval = False
                End If
                AnyActive = CBool(Args(0))
            Else
                Select Case CmdType
                    Case CmdTypes.AbsVol, CmdTypes.StepVol
                        If Not (PerformVolumeAdjust(AnyActive, CmdType, params, MessageID)) Then
                            retval = False
                        End If
                    Case CmdTypes.Commit
                        If Not (PerformCommit(AnyActive, MessageID)) Then
                            retval = False
                        End If
                    Case CmdTypes.Cancel
                        If Not (PerformCancel(AnyActive, MessageID)) Then
                            retval = False
                        End If
                End Select

            End If
            Return retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Worker loop for queued requests. It wakes on the pending signal, copies the pending command
    ''' and parameters, and decides whether the request may run against the active command. It runs
    ''' the request, records it as active if real-time work was queued, and clears the pending slot
    ''' only if no newer request replaced it meanwhile. When nothing is active or pending, it ends
    ''' the command state in the UI and sets m_DoneSignal.
    ''' </summary>
    Private Sub ProcessPendingCommands()
        Dim commandend As String
        Dim newmsgid As Integer
        Dim anyactive, performop As Boolean
        Dim performcmd As CmdTypes
        Dim wStat As Integer
        Dim waitsigs(1) As WaitHandle
        Dim tmpparams As VolumeParams
        Try

            ' WaitAny returns the array index of the signal that fired: 0 for closing and 1 for a
            ' new pending request. Only index 1 with m_Closing still False goes on to run a
            ' request.
            waitsigs(0) = m_ClosingSignal
            waitsigs(1) = m_PendingSignal

            Do While Not m_Closing
                wStat = WaitHandle.WaitAny(waitsigs)
                If Not m_Closing And wStat = 1 Then
                    ' m_ActiveLock is always taken before m_PendingLock, both here and below.
                    ' ProcessRealTimeCommands only takes m_ActiveLock. Any new code that needs
                    ' both locks must use the same order, or the two threads can deadlock.
                    SyncLock m_ActiveLock


                        commandend = ""
                        newmsgid = 0
                        anyactive = False
                        performop = False
                        SyncLock m_PendingLock
                            ' The command and a cloned copy of its parameters are taken under
                            ' m_PendingLock, so producers can change the pending slot while this
                            ' pass runs without affecting it.
                            performcmd = m_PendingCommand
                            tmpparams = m_PendingParams.CloneParams
                        End SyncLock


                        ' A request runs only when nothing is active, or when it is an absolute
                        ' volume change replacing an active absolute one. Any other request that
                        ' arrives while something is active is not run, and it is dropped when the
                        ' pending slot is cleared below.
                        If performcmd <> CmdTypes.None Then
                            If m_ActiveCommand = CmdTypes.None Then
                                performop = True
                            ElseIf performcmd = CmdTypes.AbsVol And m_ActiveCommand = CmdTypes.AbsVol Then
                                performop = True
                            End If
                        End If
                        'make sure that we are not in the middle of the process
                        If performop Then
                            ' Clears the failure flag for this request before running it; a failed
                            ' PerformVolumeCommand sets it again.
                            m_AnyFailed = False

                            SetupCommandState(performcmd, False, "")

                            ' A message ID is requested only when real-time is available and the
                            ' UDP object exists. Otherwise newmsgid stays 0, and
                            ' PerformVolumeAdjust marks every real-time row as failed.
                            If m_RealTimeAvail Then
                                If Not myUDPComm Is Nothing Then
                                    newmsgid = myUDPComm.ComputeMsgID

                                End If
                            End If
                            If Not PerformVolumeCommand(anyactive, performcmd, tmpparams, newmsgid) Then
                                m_AnyFailed = True
                            End If
                            ' Queued real-time work makes this request the active one under its
                            ' message ID. The active MACs are copied into m_WorkingMacs, the set
                            ' the sending thread walks, and BufferData is switched on in the UDP
                            ' object.
                            If (anyactive) Then
                                m_ActiveCommand = performcmd
                                m_ActiveMessage = newmsgid
                                If m_ActiveMacs.Count > 0 Then
                                    m_WorkingMacs = New HashSet(Of String)(m_ActiveMacs)
                                    myUDPComm.BufferData = True
                                End If

                            End If
                        End If


                        SyncLock m_PendingLock
                            ' The slot is cleared only when it still holds exactly the request
                            ' taken above. A different request written during this pass stays in
                            ' the slot for a later pass.
                            If m_PendingCommand = performcmd AndAlso _
                                m_PendingParams.ParamsAreEqual(tmpparams) Then
                                m_PendingCommand = CmdTypes.None
                                m_PendingParams.InitVolumeParams()
                            End If
                        End SyncLock
                        ' Wakes ProcessRealTimeCommands to start sending for the newly active
                        ' command.
                        If anyactive Then
                            m_SendSignal.Set()
                        End If

                        ' With nothing active and nothing pending, the command is finished. The UI
                        ' state returns to None with this command's error message and failure
                        ' result, and m_DoneSignal is set for whoever waits on completion.
                        If m_ActiveCommand = CmdTypes.None AndAlso m_PendingCommand = CmdTypes.None Then
                            commandend = GetCommandErrorMsg(performcmd)
                            SetupCommandState(CmdTypes.None, m_AnyFailed, commandend)
                            m_AnyFailed = False

                            m_DoneSignal.Set()
                        End If


                    End SyncLock


                End If
            Loop
        Catch ex As Threading.ThreadInterruptedException
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Worker loop that sends UDP packets for the active command. Each pass waits according to
    ''' CheckForDoneCommand, snapshots the active command and m_WorkingMacs under m_ActiveLock, and
    ''' for each MAC builds the next packets from its record in m_VolCommands. It sends them outside
    ''' the lock with a short pause between packets. A MAC drops out of m_WorkingMacs when it has no
    ''' channels, no remaining work, five used attempts or an exception.
    ''' </summary>
    Private Sub ProcessRealTimeCommands()
        Dim cmdmacs As HashSet(Of String)
        Dim retmsgid, WaitTime, numwork, lastmsgid As Integer
        Dim unFinal, unAdj As Boolean
        Dim tryip As String
        Dim trystr, trykey As String
        Dim work As Boolean
        Dim hascmd As Boolean
        Dim vollist As List(Of Integer)
        Dim changelist As List(Of Boolean)
        Dim finalizeval As VolFinalizeFlags
        Dim voldata As Dictionary(Of Integer, VolumeParams)
        Dim cmd As clsVolCommand
        Dim chnnum As Integer
        Dim trypage, tryrec As Boolean
        Dim finalparams As VolumeParams
        Dim workingcmd As CmdTypes
        Dim trydev As Integer
        Dim waitsigs(1) As WaitHandle
        Try
            trystr = ""
            tryip = ""
            work = True
            cmdmacs = New HashSet(Of String)

            waitsigs(0) = m_ClosingSignal
            waitsigs(1) = m_SendSignal


            Do While Not m_Closing
                unAdj = False
                cmdmacs.Clear()
                numwork = 0
                workingcmd = CmdTypes.None
                ' The first pass skips CheckForDoneCommand and is treated as idle, so the thread
                ' first blocks until a command is sent or closing starts.
                If work Then
                    unAdj = True
                    work = False
                Else
                    CheckForDoneCommand(unAdj, numwork)
                End If
                ' When CheckForDoneCommand reports idle, lastmsgid is reset and the wait has no
                ' timeout. With no working devices or no known message, the wait is one
                ' RESEND_TIME interval. When numwork equals lastmsgid it is also one interval. In
                ' every other case the loop goes straight to the next round of sends.
                If unAdj Then
                    lastmsgid = 0
                    WaitHandle.WaitAny(waitsigs)
                ElseIf numwork = 0 Or lastmsgid = 0 Then
                    WaitHandle.WaitAny(waitsigs, RESEND_TIME, False)
                ElseIf numwork = lastmsgid Then
                    WaitHandle.WaitAny(waitsigs, RESEND_TIME, False)
                End If


                ' Takes copies of the active command, message ID and working MACs, so the loop
                ' below can remove MACs from m_WorkingMacs while it walks its own copy.
                SyncLock m_ActiveLock
                    If Not m_Closing Then
                        workingcmd = m_ActiveCommand
                        lastmsgid = m_ActiveMessage
                        If m_WorkingMacs.Count > 0 Then
                            cmdmacs = New HashSet(Of String)(m_WorkingMacs)
                        End If
                    End If
                End SyncLock
                If workingcmd <> CmdTypes.None Then
                    If cmdmacs.Count > 0 Then
                        For Each trystr In cmdmacs
                            Try
                                'send a volume command
                                cmd = Nothing
                                voldata = Nothing
                                vollist = Nothing
                                changelist = Nothing
                                unFinal = False
                                hascmd = False
                                SyncLock m_ActiveLock
                                    ' A MAC counts as having work only if its record exists and
                                    ' its ChannelFlags list is present and non-empty; otherwise it
                                    ' leaves the working set at once.
                                    If m_VolCommands.ContainsKey(trystr) Then
                                        cmd = m_VolCommands(trystr)

                                        changelist = cmd.ChannelFlags
                                        If Not changelist Is Nothing Then
                                            If changelist.Count > 0 Then
                                                hascmd = True

                                            End If
                                        End If
                                    End If
                                    If Not hascmd Then
                                        m_WorkingMacs.Remove(trystr)

                                    Else
                                        ' Device type, address, optional volume kinds, message ID
                                        ' and finalize flag are copied while the lock is held, so
                                        ' the sends after the lock is released use a consistent
                                        ' snapshot.
                                        trydev = cmd.DevType
                                        tryip = cmd.IPAddr

                                        trypage = cmd.HasPageVol
                                        tryrec = cmd.HasExtVols

                                        retmsgid = cmd.MessageID
                                        finalizeval = cmd.FinalizeFlag
                                        WaitTime = cmd.NumAttempts
                                        ' Each record gets at most five send rounds. With attempts
                                        ' 0 through 4 the packets are rebuilt and the count goes
                                        ' up by one. Once it reaches 5, unFinal stays False and
                                        ' the MAC leaves the working set.
                                        If WaitTime < 5 Then
                                            Select Case workingcmd
                                                Case CmdTypes.AbsVol, CmdTypes.StepVol
                                                    ' For volume changes, the channels still needing an
                                                    ' update map to the parameters to send; an empty or
                                                    ' missing result means nothing is left to adjust for
                                                    ' this device.
                                                    voldata = GetParamsForAdjustment(cmd)
                                                    If Not voldata Is Nothing Then
                                                        If voldata.Count > 0 Then
                                                            unFinal = True
                                                        End If
                                                    End If


                                                Case CmdTypes.Commit, CmdTypes.Cancel
                                                    ' For commit or cancel, the channels still to be
                                                    ' finalized are derived from the record's channel
                                                    ' flags.
                                                    vollist = GetChannelsForFinalize(changelist)
                                                    If Not vollist Is Nothing Then
                                                        If vollist.Count > 0 Then
                                                            unFinal = True
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                        If unFinal Then
                                            WaitTime += 1
                                            m_VolCommands(trystr).NumAttempts = WaitTime
                                        Else
                                            m_WorkingMacs.Remove(trystr)
                                        End If

                                    End If
                                End SyncLock
                                ' The packets are sent after m_ActiveLock is released, so the lock
                                ' is not held during the sends and the pauses between them.
                                If unFinal Then
                                    trykey = String.Empty
                                    ' Each send uses the device's stored key if m_ActiveKeys holds
                                    ' one for this MAC, and an empty string otherwise.
                                    If Not m_ActiveKeys Is Nothing Then
                                        If Me.m_ActiveKeys.ContainsKey(trystr) Then
                                            trykey = Me.m_ActiveKeys.Item(trystr)
                                        End If
                                    End If
                                    Select Case workingcmd
                                        Case CmdTypes.AbsVol, CmdTypes.StepVol
                                            If Not voldata Is Nothing Then
                                                For Each chnnum In voldata.Keys
                                                    finalparams = voldata(chnnum)
                                                    ' Sends one real-time volume packet per channel,
                                                    ' each with the command's message ID and the
                                                    ' per-channel parameters.
                                                    myUDPComm.SetVolumeRealTime(trystr, trydev, tryip, trykey, retmsgid, chnnum, finalparams, trypage, tryrec)
                                                    ' This pauses 15 milliseconds
                                                    ' between packets to the same device.
                                                    Threading.Thread.Sleep(15)
                                                Next
                                            End If
                                        Case CmdTypes.Commit, CmdTypes.Cancel
                                            If Not vollist Is Nothing Then
                                                For Each chnnum In vollist
                                                    ' Sends one finalize packet per channel with the
                                                    ' record's finalize flag, with the same pause as the
                                                    ' volume packets.
                                                    myUDPComm.SetVolumeFinalize(trystr, trydev, tryip, trykey, retmsgid, chnnum, finalizeval)
                                                    Threading.Thread.Sleep(15)
                                                Next
                                            End If

                                    End Select
                                End If
                            Catch ex As Exception
                                ' A device that throws during preparation or sending is taken out
                                ' of the working set, so it is not retried on later passes.
                                If Len(trystr) > 0 Then
                                    SyncLock m_ActiveLock
                                        m_WorkingMacs.Remove(trystr)
                                    End SyncLock
                                End If
                                Trace.WriteLine(ex.ToString)

                            End Try

                        Next
                    End If

                End If
            Loop
        Catch ex As Threading.ThreadInterruptedException
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            ' Other exceptions are traced and end the loop. Interrupt and abort exceptions are
            ' caught silently above, so those two ways of stopping the thread leave no trace
            ' output.
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub
End Class
