' Handles the volume form's side of device replies and database saves. When a volume response
' arrives, ProcessVolResp holds m_ActiveLock and matches the reply to the pending per-MAC command
' in m_VolCommands. It then updates the matching list row through ListUpdateArgs, records
' per-channel states in VOL_STATES, and sets m_SendSignal once m_WorkingMacs is empty.
' SaveChangesToDB walks every list row on the UI thread inside one multi-transaction, saving each
' channel through its own SaveVolumeItems transaction or flagging its box for reset.
' RefreshAfterSave applies the collected row updates, and the main form learns which boxes need an
' update or reset, only after that outer transaction ends. The remaining methods keep status text,
' button images and enabled controls in step with the active command.
Imports Nortavio.Common
Imports VIP102BTool.clsVolStates
Imports VoipDataAccess
Imports VoipDeviceInfo

Partial Friend Class frmVolume
    Inherits System.Windows.Forms.Form

#Region "Private Methods"
    ''' <summary>
    ''' A reply changes a row only when a command is active, its MAC has an entry in m_VolCommands
    ''' and that entry's flag for the channel is still set. If the reply's message ID differs from
    ''' m_ActiveMessage or from the command's own ID, it only marks the row modified, and only
    ''' during an absolute or step adjustment. A matching reply becomes a row update by command type
    ''' and then clears its channel flag, so the last reply for a MAC retires that MAC.
    ''' </summary>
    Private Sub ProcessVolResp(sender As Object, e As VoipComm.VolRespEventArgs)
        Try
            If e.VolResp Is Nothing Then Exit Sub
            Dim MacNum As String = e.VolResp.MacNum
            Dim MsgID As Integer = e.VolResp.MessageID
            Dim ChanNum As Integer = e.VolResp.Channel
            Dim HasPageVolume As Boolean = e.VolResp.HasPageVol
            Dim HasExtVols As Boolean = e.VolResp.HasExtVols
            Dim ItemKey As String
            Dim RespFinished As Boolean
            Dim Vols As VoipComm.VolumeValues
            Dim VolState As VolStates
            Dim VCmd As clsVolCommand
            Dim LocalActive As CmdTypes
            Dim CurUpdateArgs As ListUpdateArgs
            Dim CurListItem As ListViewItem
            Dim AllConfirmed As Boolean

            Dim StartVol As Integer
            Dim PageIncluded As Boolean
            Dim ExtRecIncluded As Boolean
            Dim ExtXmtIncluded As Boolean
            Dim WorkingChanFlags As List(Of Boolean) = Nothing

            'We'll always process the volume response, regardless of whether we were the ones
            'who sent the command.
            Vols = New VoipComm.VolumeValues
            ' These are copied before the validity checks; the Commit and Cancel branches may
            ' overwrite the page and external values with list-column values before they reach the
            ' row.
            Vols.InputVol = e.VolResp.InputVol
            Vols.OutputVol = e.VolResp.OutputVol
            Vols.PageVol = e.VolResp.PageVol
            Vols.ExtRecVol = e.VolResp.ExtRecVol
            Vols.ExtXmtVol = e.VolResp.ExtXmtVol

            ' Any one of these drops the reply: an empty MAC, a negative channel, or a message ID
            ' of zero or less.
            If Len(MacNum) = 0 Or ChanNum < 0 Or MsgID <= 0 Then Exit Sub
            ItemKey = BuildItemKey(MacNum, ChanNum)

            ' Every exit below happens inside the lock, which Exit Sub still releases; in this
            ' method the active command, m_VolCommands and m_WorkingMacs are read and changed only
            ' while it is held.
            SyncLock m_ActiveLock
                LocalActive = m_ActiveCommand
                If LocalActive = CmdTypes.None Then Exit Sub
                If Not m_VolCommands.ContainsKey(MacNum) Then Exit Sub
                CurUpdateArgs = Nothing

                VCmd = m_VolCommands(MacNum)

                ' A cleared flag means this channel already answered or was never part of the
                ' command, so a repeated reply for it is ignored.
                If Not VCmd.GetChannelFlag(ChanNum) Then Exit Sub

                ' Both IDs must equal the reply's ID; if either differs, the reply is treated as
                ' belonging to another message.
                If m_ActiveMessage <> MsgID Or VCmd.MessageID <> MsgID Then
                    'Response not for the correct message.  Could be the ACK for an
                    'increment or final and/or decrement command, and the response for
                    'the change volume command should be processed as a change.
                    If LocalActive = CmdTypes.AbsVol Or LocalActive = CmdTypes.StepVol Then
                        ' Only the modified flag is set and no volumes or colors change, and the
                        ' channel flag stays set, so the reply to the current message is still
                        ' awaited.
                        CurUpdateArgs = New ListUpdateArgs
                        CurUpdateArgs.WaitForDone = False
                        CurUpdateArgs.UseModifiedStr("1")
                        UpdateListByKey(ItemKey, CurUpdateArgs)
                    End If
                Else
                    'The Response should match the current command.

                    Select Case LocalActive
                        Case CmdTypes.AbsVol, CmdTypes.StepVol
                            ' The row state starts as AdjPending and becomes AdjActive when any
                            ' requested volume is confirmed, but falls back to AdjPending at the
                            ' end if any requested volume failed.
                            CurUpdateArgs = New ListUpdateArgs
                            CurUpdateArgs.UseVolState(VolStates.AdjPending)

                            Dim AbsVol As Boolean = (LocalActive = CmdTypes.AbsVol)

                            ' A volume is checked only when the command asked for it and the
                            ' channel supports it. For a step command any reported value counts as
                            ' success. For an absolute command the reported value must equal the
                            ' target, so a target of 10 answered with 8 paints the cell in
                            ' FAILURE_COLOR and sets m_AnyFailed.
                            If VCmd.InputFlag <> 0 AndAlso VCmd.IsVolumeAllowed(ChanNum, DeviceEnums.VolumeTypes.RecVol) Then
                                'Input volume is one of those being changed that is supported by the channel.
                                'So set the modified flag for the row.
                                CurUpdateArgs.UseModifiedStr("1")

                                If Not AbsVol Or VCmd.InputVol = Vols.InputVol Then
                                    'We'll update the list with the current volume value and change the color

                                    CurUpdateArgs.UseVolState(VolStates.AdjActive)
                                    CurUpdateArgs.UseInputColor(CHANGE_COLOR)
                                    CurUpdateArgs.UseInputVol(Vols.InputVol)
                                Else
                                    CurUpdateArgs.UseInputColor(FAILURE_COLOR)
                                    ' AllConfirmed is set only on a failure, and it later forces
                                    ' the row back to AdjPending.
                                    AllConfirmed = True
                                    m_AnyFailed = True
                                End If
                            End If

                            If VCmd.OutputFlag <> 0 AndAlso VCmd.IsVolumeAllowed(ChanNum, DeviceEnums.VolumeTypes.XmtVol) Then
                                'Output volume is one of those being changed that is supported by the channel.
                                'So set the modified flag for the row.
                                CurUpdateArgs.UseModifiedStr("1")

                                If Not AbsVol Or VCmd.OutputVol = Vols.OutputVol Then
                                    'We'll update the list with the current volume value and change the color

                                    CurUpdateArgs.UseVolState(VolStates.AdjActive)
                                    CurUpdateArgs.UseOutputColor(CHANGE_COLOR)
                                    CurUpdateArgs.UseOutputVol(Vols.OutputVol)
                                Else
                                    CurUpdateArgs.UseOutputColor(FAILURE_COLOR)
                                    AllConfirmed = True
                                    m_AnyFailed = True
                                End If

                            End If

                            If VCmd.PageFlag <> 0 AndAlso VCmd.IsVolumeAllowed(ChanNum, DeviceEnums.VolumeTypes.PageVol) Then
                                'Page volume is one of those being changed that is supported by the channel.
                                'So set the modified flag for the row.
                                CurUpdateArgs.UseModifiedStr("1")

                                ' Page volume also fails when the reply says the device has no
                                ' page volume, even on a step command.
                                If HasPageVolume And (Not AbsVol Or VCmd.PageVol = Vols.PageVol) Then
                                    'We'll update the list with the current volume value and change the color

                                    CurUpdateArgs.UseVolState(VolStates.AdjActive)
                                    CurUpdateArgs.UsePageColor(CHANGE_COLOR)
                                    CurUpdateArgs.UsePageVol(Vols.PageVol)
                                Else
                                    CurUpdateArgs.UsePageColor(FAILURE_COLOR)
                                    AllConfirmed = True
                                    m_AnyFailed = True
                                End If
                            End If

                            If VCmd.ExtRecFlag <> 0 AndAlso VCmd.IsVolumeAllowed(ChanNum, DeviceEnums.VolumeTypes.ExtRecVol) Then
                                'External receive volume is one of those being changed that is supported by the channel.
                                'So set the modified flag for the row.
                                CurUpdateArgs.UseModifiedStr("1")

                                ' Like page volume, both external volumes fail whenever the reply
                                ' reports no external volumes, whatever the command type.
                                If HasExtVols And (Not AbsVol Or VCmd.ExtRecVol = Vols.ExtRecVol) Then
                                    'We'll update the list with the current volume value and change the color

                                    CurUpdateArgs.UseVolState(VolStates.AdjActive)
                                    CurUpdateArgs.UseExtRecColor(CHANGE_COLOR)
                                    CurUpdateArgs.UseExtRecVol(Vols.ExtRecVol)
                                Else
                                    CurUpdateArgs.UseExtRecColor(FAILURE_COLOR)
                                    AllConfirmed = True
                                    m_AnyFailed = True
                                End If
                            End If

                            If VCmd.ExtXmtFlag <> 0 AndAlso VCmd.IsVolumeAllowed(ChanNum, DeviceEnums.VolumeTypes.ExtXmtVol) Then
                                'External transmit volume is one of those being changed that is supported by the channel.
                                'So set the modified flag for the row.
                                CurUpdateArgs.UseModifiedStr("1")

                                If HasExtVols And (Not AbsVol Or VCmd.ExtXmtVol = Vols.ExtXmtVol) Then
                                    'We'll update the list with the current volume value and change the color

                                    CurUpdateArgs.UseVolState(VolStates.AdjActive)
                                    CurUpdateArgs.UseExtXmtColor(CHANGE_COLOR)
                                    CurUpdateArgs.UseExtXmtVol(Vols.ExtXmtVol)
                                Else
                                    CurUpdateArgs.UseExtXmtColor(FAILURE_COLOR)
                                    AllConfirmed = True
                                    m_AnyFailed = True
                                End If
                            End If

                            ' Example: input confirmed but output rejected first sets AdjActive,
                            ' then this returns the row to AdjPending, while the input cell still
                            ' shows the confirmed value.
                            If AllConfirmed Then CurUpdateArgs.UseVolState(VolStates.AdjPending)
                            ' Only step replies ask for slider matching, since only they accept
                            ' whatever value the device reports.
                            If LocalActive = CmdTypes.StepVol Then CurUpdateArgs.TryMatchSliders = True
                        Case CmdTypes.Commit
                            ' The state defaults to FinalComplete and becomes FinalCommit when a
                            ' page or external volume taken from the list differs from its
                            ' original column value.
                            VolState = VolStates.FinalComplete
                            CurListItem = m_ListTracker.GetItem(ItemKey)
                            If Not CurListItem Is Nothing Then
                                PageIncluded = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.PageVol)
                                If HasPageVolume Then
                                    ' When the device reports a page volume of 0 while the row
                                    ' does not include page volume but the device has external
                                    ' volumes, the output volume is used for page instead.
                                    If Not PageIncluded And HasExtVols And (Vols.PageVol = 0) Then
                                        Vols.PageVol = Vols.OutputVol
                                    End If
                                Else
                                    ' When the device lacks page volume, a row that includes page
                                    ' volume supplies its own page column, compared with the
                                    ' original in column 16; otherwise output volume stands in for
                                    ' page. Example: list page 12 against original 9 gives
                                    ' FinalCommit.
                                    If Not PageIncluded Then
                                        Vols.PageVol = Vols.OutputVol
                                    Else
                                        Vols.PageVol = CInt(Val(CurListItem.SubItems(chPageVol.Index).Text))
                                        StartVol = CInt(Val(CurListItem.SubItems(16).Text))
                                        If Vols.PageVol <> StartVol Then VolState = VolStates.FinalCommit
                                    End If
                                End If
                                ' When the reply has no external volumes, each one the row
                                ' includes is taken from the list and compared with its original
                                ' column in the same way.
                                If Not HasExtVols Then
                                    ExtRecIncluded = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.ExtRecVol)
                                    ExtXmtIncluded = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.ExtXmtVol)

                                    If ExtRecIncluded Then
                                        Vols.ExtRecVol = CInt(Val(CurListItem.SubItems(chExtRecVol.Index).Text))
                                        StartVol = CInt(Val(CurListItem.SubItems(ColExtRecOrig).Text))
                                        If Vols.ExtRecVol <> StartVol Then VolState = VolStates.FinalCommit
                                    End If
                                    If ExtXmtIncluded Then

                                        Vols.ExtXmtVol = CInt(Val(CurListItem.SubItems(chExtXmtVol.Index).Text))
                                        StartVol = CInt(Val(CurListItem.SubItems(ColExtXmtOrig).Text))
                                        If Vols.ExtXmtVol <> StartVol Then VolState = VolStates.FinalCommit
                                    End If
                                End If
                            End If
                            ' The args are built with finalized text "1"; a FinalCommit then gets
                            ' "0" instead and CopyToOrig turned off, so that row is not shown as
                            ' finalized.
                            CurUpdateArgs = GetFinalizedUpdateArgs(VolState, "1", Vols)
                            'It's possible that a final commit will end up here.
                            If VolState = VolStates.FinalCommit Then
                                'A final commit will never be final if we get here.
                                CurUpdateArgs.UseFinalizedStr("0")
                                CurUpdateArgs.CopyToOrig = False
                            End If
                            ' The per-channel state table is updated as well as the row, and
                            ' SaveChangesToDB later reads that state back through
                            ' VOL_STATES.GetVolState.
                            VOL_STATES.SetVolState(MacNum, ChanNum, VolState)
                        Case CmdTypes.Cancel
                            ' Cancel takes values from the row's original columns. Page volume
                            ' comes from column 16 when the device has none, or when the device
                            ' reports 0 for a row without page volume but with external volumes.
                            ' Both external volumes come from their original columns when the
                            ' device has none.
                            CurListItem = m_ListTracker.GetItem(ItemKey)
                            If Not CurListItem Is Nothing Then
                                If Not HasPageVolume Then
                                    'Need to set the page volume to the original page volume
                                    Vols.PageVol = CInt(Val(CurListItem.SubItems(16).Text))
                                Else
                                    PageIncluded = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.PageVol)
                                    'Sometimes, we might get a page volume that isn't valid
                                    'from the VM-102 with the VM-102.  If the PM-15 isn't allowed
                                    'and the page volume in the response is 0, and we are
                                    'simulating the page with the ext rec vol, then set the
                                    'page vol to the initial value to keep the state consistent
                                    'with the value in the HasPagevolume flag.
                                    If Not PageIncluded And HasExtVols And (Vols.PageVol = 0) Then
                                        Vols.PageVol = CInt(Val(CurListItem.SubItems(16).Text))
                                    End If
                                End If
                                If Not HasExtVols Then
                                    Vols.ExtRecVol = CInt(Val(CurListItem.SubItems(ColExtRecOrig).Text))
                                    Vols.ExtXmtVol = CInt(Val(CurListItem.SubItems(ColExtXmtOrig).Text))
                                End If
                            End If
                            ' A channel left in FinalCancel, which SaveChangesToDB records for
                            ' cancelled rows, returns to Unchanged once the device replies; any
                            ' other stored state is kept as it is.
                            VolState = VOL_STATES.GetVolState(MacNum, ChanNum)
                            If VolState = VolStates.FinalCancel Then
                                VolState = VolStates.Unchanged
                                VOL_STATES.SetVolState(MacNum, ChanNum, VolState)
                            End If
                            CurUpdateArgs = GetFinalizedUpdateArgs(VolState, "1", Vols)
                    End Select
                    ' All three command branches end here, with WaitForDone off before the row is
                    ' updated by its key.
                    CurUpdateArgs.WaitForDone = False
                    UpdateListByKey(ItemKey, CurUpdateArgs)
                    RespFinished = True
                    ' This channel's flag is cleared first, so the Contains(True) test below sees
                    ' only channels still waiting; a missing or empty flag list counts as
                    ' finished.
                    VCmd.SetChannelFlag(ChanNum, False)
                    WorkingChanFlags = VCmd.ChannelFlags
                    If Not WorkingChanFlags Is Nothing AndAlso WorkingChanFlags.Count > 0 AndAlso WorkingChanFlags.Contains(True) Then
                        RespFinished = False
                    End If

                    ' The last reply for a MAC clears its message data and removes the MAC from
                    ' m_WorkingMacs; while other channels of the same MAC are still waiting, it
                    ' stays listed.
                    If RespFinished Then
                        'All responses are handled already.
                        m_VolCommands(MacNum).ClearMessageData()
                        m_WorkingMacs.Remove(MacNum)
                    Else
                        m_VolCommands(MacNum).SetChannelFlag(ChanNum, False)
                    End If

                    ' m_SendSignal is set only when no MAC is still waiting, so whatever waits on
                    ' it resumes after the final reply of the whole batch.
                    If m_WorkingMacs.Count = 0 Then
                        m_SendSignal.Set()
                    End If
                End If

            End SyncLock


        Catch ex As Exception
            ' Any failure, including one inside the list update, is only traced; flags and working
            ' MACs stay as they were at the point of failure.
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Applies the row updates collected by SaveChangesToDB and stores each saved state in
    ''' VOL_STATES. Each row has its own Try, so one bad row does not stop the rest. EndUpdate in
    ''' Finally pairs with BeginUpdate, even when the list is null or empty.
    ''' </summary>
    Private Sub RefreshAfterSave(SavedArgsList As List(Of DataSaveArgs))
        Try
            lv1.BeginUpdate()
            If Not SavedArgsList Is Nothing AndAlso SavedArgsList.Count > 0 Then
                For Each ChanArgs In SavedArgsList
                    Try
                        UpdateListByItem(ChanArgs.ListItem, ChanArgs.UpdateArgs)
                        VOL_STATES.SetVolState(ChanArgs.MacNum, ChanArgs.Channel, ChanArgs.VolState)
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString())
                    End Try
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            lv1.EndUpdate()
        End Try

    End Sub

    Private Sub SampleFormClosed(sender As Object, e As FormClosedEventArgs)
        Try
            ' The handler is unhooked before disposing, and the field is cleared under
            ' m_SampleLock, so code taking the same lock sees either a live form or Nothing.
            SyncLock m_SampleLock
                RemoveHandler m_SampleForm.FormClosed, AddressOf SampleFormClosed
                m_SampleForm.Dispose()
                m_SampleForm = Nothing
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' This runs even if disposal throws, and re-enables the sample button only when the
            ' field was actually cleared.
            cmdSample.Enabled = (m_SampleForm Is Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each list row's pending volumes to the database for a commit, or flags its box for
    ''' reset on a cancel. Any row or transaction step that fails makes the result False, while the
    ''' remaining rows are still processed. AllChanges decides whether rows already marked modified
    ''' are included; without it such rows are left untouched.
    ''' </summary>
    Private Function SaveChangesToDB(LocalActive As CmdTypes, AllChanges As Boolean) As Boolean
        Dim retBool As Boolean
        Dim MacStr As String
        Dim ChanNum As Integer

        Dim HasInput As Boolean
        Dim HasOutput As Boolean
        Dim HasPage As Boolean
        Dim HasExtRec As Boolean
        Dim HasExtXmt As Boolean
        Dim ModifyRequired As Boolean
        Dim FinalizeRequired As Boolean
        Dim CancelRequired As Boolean
        Dim AlreadyFinalized As Boolean
        Dim SavedToDB As Boolean
        Dim NeedsUpdate As Boolean
        Dim ListRefreshNeeded As Boolean
        Dim CurState As VolStates
        Dim Vols As VoipComm.VolumeValues
        Dim CurListItem As ListViewItem
        Dim SaveEach As DataSaveArgs
        Dim UpdateArgs As ListUpdateArgs
        Dim ResetMacsSent As HashSet(Of String)
        Dim UpdateMacsSent As HashSet(Of String)
        Dim SavedList As List(Of DataSaveArgs)
        Dim DbVols As Dictionary(Of DeviceEnums.VolumeTypes, Integer)

        Try
            retBool = True

            ' The method runs itself again on the UI thread through Invoke, because it reads and
            ' updates the list view and the cursor; the result object from Invoke is converted
            ' back to Boolean.
            If InvokeRequired Then
                If Not Invoke(New SaveChangesToDBDelegate(AddressOf SaveChangesToDB), LocalActive, AllChanges) Then retBool = False
                Return retBool
            End If

            ' The HashSets collapse several channels of one box into a single MAC entry for the
            ' main form.
            ResetMacsSent = New HashSet(Of String)
            UpdateMacsSent = New HashSet(Of String)
            SavedList = New List(Of DataSaveArgs)
            DbVols = New Dictionary(Of DeviceEnums.VolumeTypes, Integer)

            ' All per-row work runs inside this multi-transaction; if it cannot start, no row is
            ' read or saved.
            If Not dbAccess.Transaction_MultiBegin() Then
                retBool = False
                Return retBool
            End If
            Try
                Me.Cursor = Cursors.WaitCursor
                ' One Vols object is reused for every row, so all five volumes are reset at the
                ' top of each pass.
                Vols = New VoipComm.VolumeValues
                For Each CurListItem In lv1.Items
                    Try
                        MacStr = ""
                        ChanNum = 0
                        FinalizeRequired = False
                        CancelRequired = False
                        ModifyRequired = False
                        AlreadyFinalized = False
                        NeedsUpdate = False
                        ' ListRefreshNeeded defaults to True and is cleared only for a modified
                        ' row when AllChanges is False, which leaves that row exactly as it is.
                        ListRefreshNeeded = True
                        Vols.InitVolumeValues()
                        Vols.InputVol = 0
                        Vols.OutputVol = 0
                        Vols.PageVol = 0
                        Vols.ExtRecVol = 0
                        Vols.ExtXmtVol = 0
                        CurState = VolStates.Unchanged

                        'We'll find out which volumes have changed.
                        MacStr = CurListItem.SubItems(ColMac).Text
                        ' The channel number comes from the Tag of the channel cell, not from its
                        ' text.
                        ChanNum = CInt(CurListItem.SubItems(chChannel.Index).Tag)
                        HasInput = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.RecVol)
                        HasOutput = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.XmtVol)
                        HasPage = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.PageVol)
                        HasExtRec = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.ExtRecVol)
                        HasExtXmt = ItemHasVolume(CurListItem, DeviceEnums.VolumeTypes.ExtXmtVol)
                        ' DbVols is cleared for each row, and each volume type is added at most
                        ' once below, so Add never meets an existing key.
                        DbVols.Clear()
                        ' A row with no MAC or a negative channel makes the whole result False but
                        ' does not stop the loop.
                        If Len(MacStr) = 0 Or ChanNum < 0 Then
                            retBool = False
                            Continue For
                        ElseIf CurListItem.SubItems(ColFinalized).Text = "1" Then
                            'The device has already confirmed the change, so it only needs to be saved.
                            FinalizeRequired = True
                            AlreadyFinalized = True
                        Else
                            'We'll see if any of the possible volumes still need to be modified, finalized, or canceled
                            If CurListItem.SubItems(ColModified).Text = "1" Then
                                'Item has already been modified, but hasn't yet been committed or canceled.
                                If AllChanges Then ModifyRequired = True Else ListRefreshNeeded = False
                            ElseIf ListItemVolChanged(CurListItem) Then
                                ModifyRequired = True
                            End If
                            ' ModifyRequired turns into a finalize on Commit or a cancel on
                            ' Cancel; under any other command the row is neither saved nor
                            ' refreshed.
                            If ModifyRequired Then
                                If LocalActive = CmdTypes.Commit Then
                                    FinalizeRequired = True
                                ElseIf LocalActive = CmdTypes.Cancel Then
                                    CancelRequired = True
                                End If
                            ElseIf ListRefreshNeeded Then
                                'Make sure the volume state in the volume table matches
                                'what's in the list.
                                UpdateArgs = New ListUpdateArgs
                                ' Unmodified rows are resynced to the state stored in VOL_STATES
                                ' and lose any highlight by returning to the window color.
                                UpdateArgs.UseVolState(VOL_STATES.GetVolState(MacStr, ChanNum))
                                UpdateArgs.UseAllItemColor(SystemColors.Window)
                                UpdateListByItem(CurListItem, UpdateArgs)
                            End If
                        End If


                        If FinalizeRequired Then
                            ' A row the device already finalized is saved without flagging its box
                            ' for an update, while a row finalized only here is flagged.
                            NeedsUpdate = Not AlreadyFinalized
                            ' Included volumes come from the row's current cells and go into
                            ' DbVols for saving. Excluded ones take their original column values
                            ' and are not saved, but they still feed the row update.
                            If HasInput Then
                                Vols.InputVol = CInt(Val(CurListItem.SubItems(chInputVol.Index).Text))
                                DbVols.Add(DeviceEnums.VolumeTypes.RecVol, Vols.InputVol)
                            Else
                                Vols.InputVol = CInt(Val(CurListItem.SubItems(ColInputOrig).Text))
                            End If
                            If HasOutput Then
                                Vols.OutputVol = CInt(Val(CurListItem.SubItems(chOutputVol.Index).Text))
                                DbVols.Add(DeviceEnums.VolumeTypes.XmtVol, Vols.OutputVol)
                            Else
                                Vols.OutputVol = CInt(Val(CurListItem.SubItems(ColOutputOrig).Text))
                            End If
                            If HasPage Then
                                Vols.PageVol = CInt(Val(CurListItem.SubItems(chPageVol.Index).Text))
                                DbVols.Add(DeviceEnums.VolumeTypes.PageVol, Vols.PageVol)
                            Else
                                ' Without its own page volume, the row starts from the original in
                                ' column 16. When output volume is included, that output value is
                                ' also saved as page volume. Example: a row with output 14 and no
                                ' page volume saves both XmtVol and PageVol as 14.
                                Vols.PageVol = CInt(Val(CurListItem.SubItems(16).Text))
                                If HasOutput Then
                                    'We'll simulate a page volume with the outpt volume.
                                    HasPage = True
                                    Vols.PageVol = Vols.OutputVol
                                    DbVols.Add(DeviceEnums.VolumeTypes.PageVol, Vols.PageVol)
                                End If
                            End If


                            If HasExtRec Then
                                Vols.ExtRecVol = CInt(Val(CurListItem.SubItems(chExtRecVol.Index).Text))
                                DbVols.Add(DeviceEnums.VolumeTypes.ExtRecVol, Vols.ExtRecVol)
                            Else
                                Vols.ExtRecVol = CInt(Val(CurListItem.SubItems(ColExtRecOrig).Text))
                            End If
                            If HasExtXmt Then
                                Vols.ExtXmtVol = CInt(Val(CurListItem.SubItems(chExtXmtVol.Index).Text))
                                DbVols.Add(DeviceEnums.VolumeTypes.ExtXmtVol, Vols.ExtXmtVol)
                            Else
                                Vols.ExtXmtVol = CInt(Val(CurListItem.SubItems(ColExtXmtOrig).Text))
                            End If
                            ' Each row gets its own inner transaction; a failed row is skipped,
                            ' adds nothing to SavedList and makes the result False.
                            If Not SaveVolumeItems(MacStr, ChanNum, DbVols, NeedsUpdate) Then
                                retBool = False
                                Continue For
                            End If
                            SavedToDB = True
                            If NeedsUpdate Then UpdateMacsSent.Add(MacStr)
                            If LocalActive = CmdTypes.Commit Then
                                ' On a commit, a row the device already confirmed becomes
                                ' FinalComplete and any other row becomes FinalCommit; under any
                                ' other command the stored state is kept.
                                CurState = If(AlreadyFinalized, VolStates.FinalComplete, VolStates.FinalCommit)
                            Else
                                CurState = VOL_STATES.GetVolState(MacStr, ChanNum)
                            End If
                            ' The finalized text here is "0", unlike the "1" ProcessVolResp uses
                            ' for a completed reply. The update is queued rather than applied, so
                            ' the list changes only after the outer transaction ends.
                            UpdateArgs = GetFinalizedUpdateArgs(CurState, "0", Vols)
                            SaveEach = New DataSaveArgs With {.MacNum = MacStr, .Channel = ChanNum, .VolState = CurState, .ListItem = CurListItem, .UpdateArgs = UpdateArgs}
                            SavedList.Add(SaveEach)

                        ElseIf CancelRequired Then
                            ' Cancelling flags the whole box for a reset instead of writing
                            ' volumes. The row is queued with FinalCancel, which ProcessVolResp
                            ' turns back into Unchanged when the device replies.
                            If Not dbAccess.Boxes_SetResetRequired(True, MacStr) Then
                                retBool = False
                                Continue For
                            End If
                            ResetMacsSent.Add(MacStr)
                            UpdateArgs = GetCancelUpdateArgs(VolStates.FinalCancel)
                            SaveEach = New DataSaveArgs With {.MacNum = MacStr, .Channel = ChanNum, .VolState = VolStates.FinalCancel, .ListItem = CurListItem, .UpdateArgs = UpdateArgs}
                            SavedList.Add(SaveEach)
                        End If

                    Catch ex As Exception
                        retBool = False
                        Trace.WriteLine(ex.ToString())
                    End Try
                Next
            Catch ex As Exception
                retBool = False
                Trace.WriteLine(ex.ToString())
            Finally
                ' The queued row updates and the main form's reset and update MAC lists are
                ' applied only when the multi-transaction ends successfully; otherwise they are
                ' dropped and the result is False. The cursor is restored in either case.
                If Not dbAccess.Transaction_MultiEnd() Then
                    retBool = False
                Else
                    If SavedToDB Then m_AnyDataSaved = True
                    RefreshAfterSave(SavedList)
                    With frmMaine.DefInstance
                        .SetListResetRequired(True, ResetMacsSent.ToList())
                        .SetListUpdateRequired(True, UpdateMacsSent.ToList())
                    End With
                End If
                Me.Cursor = Cursors.Default
            End Try

            Return retBool

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Saves one channel's volumes, and optionally flags its box for an update, inside a single
    ''' transaction. Any failed step rolls back both, and only a successful commit returns True.
    ''' </summary>
    Private Function SaveVolumeItems(MacNum As String, Channel As Integer, VolumeItems As Dictionary(Of DeviceEnums.VolumeTypes, Integer), NeedsUpdate As Boolean) As Boolean
        Dim TranMessage As String = ""
        Dim retBool As Boolean

        Try
            retBool = True
            If Not dbAccess.Transaction_Begin(TranMessage) Then
                retBool = False
            Else
                If retBool Then
                    If Not dbAccess.Channels_SetVolumes(MacNum, Channel, VolumeItems) Then retBool = False
                End If
                If retBool Then
                    If NeedsUpdate Then
                        If Not dbAccess.Boxes_SetUpdateRequired(True, MacNum) Then retBool = False
                    End If
                End If
                If Not retBool Then
                    dbAccess.Transaction_Rollback()
                Else
                    If Not dbAccess.Transaction_Commit() Then retBool = False
                End If
            End If


            Return retBool
        Catch ex As Exception
            retBool = False
            ' On an exception, the rollback is given TranMessage as Transaction_Begin left it.
            dbAccess.Transaction_Rollback(TranMessage)
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This can be called from any thread. Off the UI thread it queues itself with BeginInvoke and
    ''' returns without waiting, so the text appears later.
    ''' </summary>
    Private Sub SetStatusMsg(msgStr As String, msgColor As Color)

        Try
            If StatusStrip1.InvokeRequired Then
                StatusStrip1.BeginInvoke(New SetStatusMsgDelegate(AddressOf SetStatusMsg), msgStr, msgColor)
                Exit Sub
            End If
            ' Blank or missing text is shown as a single space rather than as an empty label.
            StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
            StatusLabelMsg.ForeColor = msgColor

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Picks the large or small set of button and speaker images according to
    ''' m_Scaler.UseLargeImages. The speaker icon is converted to a bitmap, and the label is aligned
    ''' with the picture box after the box sizes itself to the image.
    ''' </summary>
    Private Sub SetupButtonImages()

        Try
            If m_Scaler.UseLargeImages Then
                cmdVolumeUp.Image = My.Resources.PlusLarge
                cmdVolumeDown.Image = My.Resources.MinusLarge
                cmdInputSet.Image = My.Resources.VertRefreshLarge
                cmdOutputSet.Image = My.Resources.VertRefreshLarge
                cmdPageSet.Image = My.Resources.VertRefreshLarge
                cmdExtRecSet.Image = My.Resources.VertRefreshLarge
                cmdExtXmtSet.Image = My.Resources.VertRefreshLarge
                pbRealTime.SizeMode = PictureBoxSizeMode.AutoSize
                pbRealTime.Image = My.Resources.SpeakerYellowLarge.ToBitmap()
                lblRealTime.Top = pbRealTime.Top
            Else
                cmdVolumeUp.Image = My.Resources.PlusSmall
                cmdVolumeDown.Image = My.Resources.MinusSmall
                cmdInputSet.Image = My.Resources.VertRefreshSmall
                cmdOutputSet.Image = My.Resources.VertRefreshSmall
                cmdPageSet.Image = My.Resources.VertRefreshSmall
                cmdExtRecSet.Image = My.Resources.VertRefreshSmall
                cmdExtXmtSet.Image = My.Resources.VertRefreshSmall
                pbRealTime.SizeMode = PictureBoxSizeMode.AutoSize
                pbRealTime.Image = My.Resources.SpeakerYellowSmall.ToBitmap()
                lblRealTime.Top = pbRealTime.Top
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Enables the controls that fit the given command and shows its status text. Unlike
    ''' SetStatusMsg, it marshals with Invoke and waits, so the controls are set by the time the
    ''' call returns.
    ''' </summary>
    Private Sub SetupCommandState(CmdType As CmdTypes, ShowError As Boolean, ErrorMsg As String)
        Dim WorkMsg As String

        Try
            If InvokeRequired Then
                Invoke(New SetupCommandStateDelegate(AddressOf SetupCommandState), CmdType, ShowError, ErrorMsg)
                Exit Sub
            End If
            ' The mode group is usable only when no command is active and m_SingleOnly is off; the
            ' absolute group stays usable during an absolute adjustment as well as when idle.
            gbMode.Enabled = (CmdType = CmdTypes.None And Not m_SingleOnly)

            gbAbsolute.Enabled = (CmdType = CmdTypes.None Or CmdType = CmdTypes.AbsVol)

            ' An error is shown only when ShowError is set and the message is non-empty. Otherwise
            ' the status shows the work message for the command, which is blank for None and so
            ' appears as a single space.
            If ShowError And Len(ErrorMsg) > 0 Then
                SetStatusMsg(ErrorMsg, FAIL_COLOR)
            Else
                Select Case CmdType
                    Case CmdTypes.AbsVol
                        WorkMsg = "Performing absolute adjustment..."
                    Case CmdTypes.StepVol
                        WorkMsg = "Performing incremental adjustment.  Please wait..."
                    Case CmdTypes.Commit
                        WorkMsg = "Committing volume adjustments.  Please wait..."
                    Case CmdTypes.Cancel
                        WorkMsg = "Canceling volume adjustments.  Please wait..."
                    Case Else
                        WorkMsg = ""
                End Select
                SetStatusMsg(WorkMsg, WORK_COLOR)
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub
#End Region

End Class
