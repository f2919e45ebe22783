' Code for the volume form that turns a volume command into per-channel parameter sets, prepares
' the sliders, legend and increment list, and sets list check states. It also detects edited
' volumes and queues cancel or commit work. Cancel and commit walk every list view row and read
' its MAC, channel and flag columns. For each row that qualifies, they reset the shared
' clsVolCommand kept in m_VolCommands under that MAC, flag the row's channel on it and add the MAC
' once to m_ActiveMacs. The row is then repainted in the Working state; rows that do not qualify
' are repainted from the state stored in VOL_STATES.
Option Strict On
Option Explicit On

Imports VoipDeviceInfo
Imports VIP102BTool.VoipComm
Imports VoipDeviceInfo.DeviceEnums
Imports System.Windows.Forms

Partial Friend Class frmVolume
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns a dictionary keyed by channel index. Each entry holds only the volume types that the
    ''' command does not mark Ignore and that IsVolumeAllowed permits on that channel. A null
    ''' command, an empty flag list or an exception gives an empty dictionary. A command with every
    ''' type set to Ignore also gives an empty dictionary, because no channel ever sets bAdd.
    ''' </summary>
    Private Function GetParamsForAdjustment(ByVal cmdItem As clsVolCommand) As Dictionary(Of Int32, VolumeParams)
        Dim lRet As New Dictionary(Of Int32, VolumeParams)
        Try
            If cmdItem Is Nothing Then
                Exit Try
            End If

            ' Starts True and drops to False as soon as any channel is unflagged or any requested
            ' volume type is refused on any channel; it decides whether the per-channel result can
            ' be collapsed into one general entry.
            Dim bAllFlagged As Boolean = True
            Dim lFlange As List(Of Boolean) = cmdItem.ChannelFlags
            If lFlange Is Nothing OrElse lFlange.Count <= 0 Then
                Exit Try
            End If

            Dim bAdd As Boolean
            For i = 0 To (lFlange.Count - 1)
                ' Reset for each channel so a channel is added only when at least one of its
                ' requested volume types survives the checks below.
                bAdd = False
                If Not lFlange(i) Then
                    'get out of here, this command isn't selected for this channel
                    bAllFlagged = False
                    Continue For
                End If

                ' A fresh parameter object per channel, so types that were skipped keep
                ' VolumeParams' own defaults rather than values from a previous channel.
                Dim myParams As New VolumeParams

                'Check each parameter type to see if we can include it
                If cmdItem.InputFlag <> CommEnums.VolUseFlags.Ignore Then
                    ' The same check pattern repeats for each of the five volume types: copy the
                    ' flag and level only when allowed, otherwise mark the command as not fully
                    ' applicable.
                    If cmdItem.IsVolumeAllowed(i, VolumeTypes.RecVol) Then
                        bAdd = True
                        myParams.InputFlag = cmdItem.InputFlag
                        myParams.InputVol = cmdItem.InputVol
                    Else
                        bAllFlagged = False
                    End If
                End If

                If cmdItem.OutputFlag <> CommEnums.VolUseFlags.Ignore Then
                    If cmdItem.IsVolumeAllowed(i, VolumeTypes.XmtVol) Then
                        bAdd = True
                        myParams.OutputFlag = cmdItem.OutputFlag
                        myParams.OutputVol = cmdItem.OutputVol
                    Else
                        bAllFlagged = False
                    End If
                End If

                If cmdItem.PageFlag <> CommEnums.VolUseFlags.Ignore Then
                    If cmdItem.IsVolumeAllowed(i, VolumeTypes.PageVol) Then
                        bAdd = True
                        myParams.PageFlag = cmdItem.PageFlag
                        myParams.PageVol = cmdItem.PageVol
                    Else
                        bAllFlagged = False
                    End If
                End If

                If cmdItem.ExtRecFlag <> CommEnums.VolUseFlags.Ignore Then
                    If cmdItem.IsVolumeAllowed(i, VolumeTypes.ExtRecVol) Then
                        bAdd = True
                        myParams.ExtRecFlag = cmdItem.ExtRecFlag
                        myParams.ExtRecVol = cmdItem.ExtRecVol
                    Else
                        bAllFlagged = False
                    End If
                End If

                If cmdItem.ExtXmtFlag <> CommEnums.VolUseFlags.Ignore Then
                    If cmdItem.IsVolumeAllowed(i, VolumeTypes.ExtXmtVol) Then
                        bAdd = True
                        myParams.ExtXmtFlag = cmdItem.ExtXmtFlag
                        myParams.ExtXmtVol = cmdItem.ExtXmtVol
                    Else
                        bAllFlagged = False
                    End If
                End If

                If bAdd Then
                    lRet.Add(i, myParams)
                End If
            Next

            ' Example: two channels, both flagged, with input and output requested and allowed on
            ' both gives two entries and a matching count, so they are replaced by a single key-99
            ' entry. If channel 1 refuses output, bAllFlagged is False and the result stays {0:
            ' input+output, 1: input}. A one-channel device always keeps its key-0 entry because
            ' of the Count > 1 test.
            If bAllFlagged And lFlange.Count > 1 AndAlso lFlange.Count = lRet.Count Then
                'no selective update was used, send a general command to completely flagged device
                lRet.Clear()
                Dim cParams As VolumeParams = cmdItem.CloneParams
                lRet.Add(99, cParams)
            End If


        Catch ex As Exception
            ' Clearing on failure keeps callers from acting on a partly built dictionary.
            Trace.WriteLine(ex.ToString)
            lRet.Clear()
        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' Returns False if any setup step throws; the controls set before the failure keep their new
    ''' values.
    ''' </summary>
    Private Function InitFormControls() As Boolean
        Dim lRet As Boolean
        Try
            lRet = True
            Me.TimerCommand.Interval = CMD_TIME_SLIDER
            Me.TimerHover.Interval = HOVER_TIME

            Me.lblStatusDesc.Text = ""
            Me.lblStatusDesc.Visible = False
            ' The status label is hidden and takes the incremental group box's size and position,
            ' so when shown it covers that box.
            Me.lblStatusDesc.Size = Me.gbIncremental.Size
            Me.lblStatusDesc.Location = Me.gbIncremental.Location

            ' The legend labels take the same colors that GetStateColor gives the list rows, so
            ' the legend matches the rows.
            Me.lblUnchanged.BackColor = GetStateColor(clsVolStates.VolStates.Unchanged)
            Me.lblWorking.BackColor = GetStateColor(clsVolStates.VolStates.Working)
            Me.lblAdjPending.BackColor = GetStateColor(clsVolStates.VolStates.AdjPending)
            Me.lblAdjActive.BackColor = GetStateColor(clsVolStates.VolStates.AdjActive)
            Me.lblFinalPending.BackColor = GetStateColor(clsVolStates.VolStates.FinalCommit)
            Me.lblFinalComplete.BackColor = GetStateColor(clsVolStates.VolStates.FinalComplete)

            Me.lblUnchanged.ForeColor = STATUS_FORE_COLOR
            Me.lblWorking.ForeColor = STATUS_FORE_COLOR
            Me.lblAdjPending.ForeColor = STATUS_FORE_COLOR
            Me.lblAdjActive.ForeColor = STATUS_FORE_COLOR
            Me.lblFinalPending.ForeColor = STATUS_FORE_COLOR
            Me.lblFinalComplete.ForeColor = STATUS_FORE_COLOR

            ' Each legend label carries the state it shows in its Tag.
            Me.lblUnchanged.Tag = clsVolStates.VolStates.Unchanged
            Me.lblWorking.Tag = clsVolStates.VolStates.Working
            Me.lblAdjPending.Tag = clsVolStates.VolStates.AdjPending
            Me.lblAdjActive.Tag = clsVolStates.VolStates.AdjActive
            Me.lblFinalPending.Tag = clsVolStates.VolStates.FinalCommit
            Me.lblFinalComplete.Tag = clsVolStates.VolStates.FinalComplete

            'Set up the sliders with their value limits
            Me.tbInput.Minimum = -48
            ' Every slider gets the same range of -48 to 28 and starts at 0; UpdateSliderInfo then
            ' refreshes the paired value label.
            Me.tbInput.Maximum = 28
            Me.tbInput.Value = 0
            UpdateSliderInfo(Me.tbInput, Me.lblInputValue)
            Me.tbOutput.Minimum = -48
            Me.tbOutput.Maximum = 28
            Me.tbOutput.Value = 0
            UpdateSliderInfo(Me.tbOutput, Me.lblOutputValue)

            Me.tbPage.Minimum = -48
            Me.tbPage.Maximum = 28
            Me.tbPage.Value = 0
            UpdateSliderInfo(Me.tbPage, Me.lblPageValue)

            Me.tbExtRec.Minimum = -48
            Me.tbExtRec.Maximum = 28
            Me.tbExtRec.Value = 0
            UpdateSliderInfo(Me.tbExtRec, Me.lblExtRecValue)

            Me.tbExtXmt.Minimum = -48
            Me.tbExtXmt.Maximum = 28
            Me.tbExtXmt.Value = 0
            UpdateSliderInfo(Me.tbExtXmt, Me.lblExtXmtValue)

            ' The combo holds increments 1 to 5. If m_LastIncrement is 1 to 5 it is reselected; if
            ' it is 0 or less, 3 is chosen.
            cboIncrement.Items.Clear()
            'reused for all commands, but make it show the increment amount
            For i = 1 To 5
                ' Items.Add returns the index of the new entry, which is what SelectedIndex needs.
                Dim iNext As Integer = Me.cboIncrement.Items.Add(i)
                If m_LastIncrement > 0 Then
                    'use the last value the user set
                    If i = m_LastIncrement Then
                        Me.cboIncrement.SelectedIndex = iNext
                    End If
                Else
                    'first time, show default
                    If i = 3 Then
                        Me.cboIncrement.SelectedIndex = iNext
                    End If
                End If
            Next

            ' Fallback when m_LastIncrement is above 5: nothing matched, so the first entry
            ' (increment 1) is selected.
            If Me.cboIncrement.SelectedIndex < 0 Then
                Me.cboIncrement.SelectedIndex = 0
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            lRet = False
        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' Saves m_IgnoreClicks, forces it True while checks change here and restores it in Finally,
    ''' even after an exception. The code handles three cases: a one-row list in single-only mode is
    ''' checked; on first init only the row matching SingleMac and SingleChannel is checked;
    ''' otherwise every row is unchecked.
    ''' </summary>
    Private Function InitItemChecks(ByVal FirstInit As Boolean) As Boolean
        Dim lRet As Boolean
        Dim status As Boolean
        Dim iChan As Integer
        Dim iCount As Integer
        Try
            lRet = True
            status = m_IgnoreClicks
            m_IgnoreClicks = True

            'clear selections
            Me.lv1.SelectedItems.Clear()

            iCount = Me.lv1.Items.Count()
            For Each item As ListViewItem In Me.lv1.Items
                ' This test comes first, so a one-row single-only list is checked on every call,
                ' not only the first.
                If m_SingleOnly And iCount = 1 Then
                    'if only one device was specified then ignore single device
                    item.Checked = True
                ElseIf FirstInit Then
                    ' When no single device and channel were given, first init leaves every row
                    ' unchanged.
                    If Not (m_SingleDevice And SingleChannel >= 0) Then
                        'if not set to single then don't check the item
                        Continue For
                    End If
                    Dim thisMac As String = item.SubItems.Item(ColMac).Text
                    ' The channel number is read from the channel subitem's Tag, not its displayed
                    ' text.
                    iChan = CInt(item.SubItems.Item(Me.chChannel.Index).Tag)

                    ' Stops at the first matching row, so at most one row is checked this way.
                    If thisMac = SingleMac And iChan = SingleChannel Then
                        item.Checked = True
                        item.EnsureVisible()
                        Exit For
                    End If
                Else
                    If item.Checked Then
                        item.Checked = False
                    End If
                End If
            Next
        Catch ex As Exception
            lRet = False
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = status
        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' A type counts as present only when its allow column reads exactly "1"; any other text, or a
    ''' type not listed, returns False.
    ''' </summary>
    Private Function ItemHasVolume(ByVal lvItem As ListViewItem, ByVal VolType As VolumeTypes) As Boolean
        Dim bRet As Boolean

        Select Case VolType
            Case VolumeTypes.RecVol
                bRet = lvItem.SubItems.Item(ColAllowInput).Text = "1"
            Case VolumeTypes.XmtVol
                bRet = lvItem.SubItems.Item(ColAllowOutput).Text = "1"
            Case VolumeTypes.PageVol
                bRet = lvItem.SubItems.Item(ColAllowPage).Text = "1"
            Case VolumeTypes.ExtRecVol
                bRet = lvItem.SubItems.Item(ColAllowExtRec).Text = "1"
            Case VolumeTypes.ExtXmtVol
                bRet = lvItem.SubItems.Item(ColAllowExtXmt).Text = "1"
        End Select

        Return bRet
    End Function

    ''' <summary>
    ''' Compares each allowed volume type's current column with its original column and stops at the
    ''' first difference through the newbRet guard. Val reads the leading number, so non-numeric
    ''' text counts as 0; for example, a current input of "5" against an original of "0" returns
    ''' True without checking the other types. On exception it returns whatever was found before the
    ''' failure.
    ''' </summary>
    Private Function ListItemVolChanged(ByRef lvItem As ListViewItem) As Boolean
        Dim bRet As Boolean = False
        Dim newbRet As Boolean = False
        Try
            Dim newVol As Integer
            Dim origVol As Integer

            If Not newbRet AndAlso ItemHasVolume(lvItem, VolumeTypes.RecVol) Then
                newVol = CInt(Val(lvItem.SubItems.Item(Me.chInputVol.Index).Text))
                origVol = CInt(Val(lvItem.SubItems.Item(ColInputOrig).Text))
                If newVol <> origVol Then
                    newbRet = True
                End If
            End If

            If Not newbRet AndAlso ItemHasVolume(lvItem, VolumeTypes.XmtVol) Then
                newVol = CInt(Val(lvItem.SubItems.Item(Me.chOutputVol.Index).Text))
                origVol = CInt(Val(lvItem.SubItems.Item(ColOutputOrig).Text))
                If newVol <> origVol Then
                    newbRet = True
                End If
            End If

            If Not newbRet AndAlso ItemHasVolume(lvItem, VolumeTypes.PageVol) Then
                newVol = CInt(Val(lvItem.SubItems.Item(Me.chPageVol.Index).Text))
                origVol = CInt(Val(lvItem.SubItems.Item(ColPageOrig).Text))
                If newVol <> origVol Then
                    newbRet = True
                End If
            End If

            If Not newbRet AndAlso ItemHasVolume(lvItem, VolumeTypes.ExtRecVol) Then
                newVol = CInt(Val(lvItem.SubItems.Item(Me.chExtRecVol.Index).Text))
                origVol = CInt(Val(lvItem.SubItems.Item(ColExtRecOrig).Text))
                If newVol <> origVol Then
                    newbRet = True
                End If
            End If

            If Not newbRet AndAlso ItemHasVolume(lvItem, VolumeTypes.ExtXmtVol) Then
                newVol = CInt(Val(lvItem.SubItems.Item(Me.chExtXmtVol.Index).Text))
                origVol = CInt(Val(lvItem.SubItems.Item(ColExtXmtOrig).Text))
                If newVol <> origVol Then
                    newbRet = True
                End If
            End If

            bRet = newbRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            bRet = newbRet
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' For rows whose Tag is True and whose modified column is "1", this method resets the MAC's
    ''' command with the InitFromFile flag, flags the row's channel and queues the MAC. AnyActive
    ''' reports whether any row was queued. It returns False if any such row lacks a MAC, a channel,
    ''' a positive message ID or a prepared command, or if a row throws; the remaining rows are
    ''' still processed.
    ''' </summary>
    Private Function PerformCancel(ByRef AnyActive As Boolean, ByVal MessageID As Integer) As Boolean
        Dim lRet As Boolean
        Dim ResetID As Integer = MessageID
        Try
            lRet = True
            AnyActive = False

            Me.lv1.BeginUpdate()
            For Each lvItem As ListViewItem In Me.lv1.Items
                Try
                    Dim mac As String = ""
                    Dim iChan As Integer = 0
                    Dim bNext As Boolean = True
                    Dim bModified As Boolean = False
                    ' Tag holds the row's checked flag here rather than ListViewItem.Checked; a
                    ' Nothing Tag converts to False.
                    Dim isChecked As Boolean = CBool(lvItem.Tag)
                    mac = lvItem.SubItems.Item(ColMac).Text
                    iChan = CInt(lvItem.SubItems.Item(Me.chChannel.Index).Tag)

                    If isChecked Then
                        If lvItem.SubItems.Item(ColModified).Text = "1" Then
                            If Len(mac) = 0 Or iChan < 0 Then
                                'not enough info
                                bNext = False
                            ElseIf ResetID <= 0 Then
                                'no item code
                                bNext = False
                            ElseIf Not m_VolCommands.ContainsKey(mac) Then
                                'no volcommand object ready - init failure
                                bNext = False
                            Else
                                ' Several rows can share a MAC, and each flags its own channel on
                                ' the same command object.
                                AnyActive = True
                                bModified = True
                                Dim volCommand As clsVolCommand = m_VolCommands.Item(mac)
                                volCommand.MessageID = ResetID
                                volCommand.InitVolumeParams()
                                volCommand.FinalizeFlag = CommEnums.VolFinalizeFlags.InitFromFile
                                volCommand.NumAttempts = 0
                                volCommand.SetChannelFlag(iChan, True)
                                m_VolCommands.Item(mac) = volCommand

                                ' m_ActiveMacs keeps each MAC only once, however many of its
                                ' channels are queued.
                                If Not m_ActiveMacs.Contains(mac) Then
                                    m_ActiveMacs.Add(mac)
                                End If
                            End If
                        End If
                    End If

                    ' A failed row is left as it was drawn; only rows that passed are repainted.
                    If Not bNext Then
                        lRet = False
                    Else
                        'update item color
                        If bModified Then
                            Dim lv As ListUpdateArgs = New ListUpdateArgs()
                            lv.UseVolState(clsVolStates.VolStates.Working)
                            lv.UseAllChangedColor(CHANGE_COLOR)
                            UpdateListByItem(lvItem, lv)
                        Else
                            ' Rows that are not queued are redrawn with the colors of their stored
                            ' state, as chosen by GetCancelUpdateArgs.
                            Dim vs As clsVolStates.VolStates = modVIPTool.VOL_STATES.GetVolState(mac, iChan)
                            Dim lv As ListUpdateArgs = Me.GetCancelUpdateArgs(vs)
                            UpdateListByItem(lvItem, lv)
                        End If
                    End If

                Catch ex As Exception
                    lRet = False
                    Trace.WriteLine(ex.ToString)
                End Try
            Next
        Catch ex As Exception
            lRet = False
            Trace.WriteLine(ex.ToString)
            ' The early return still runs Finally, so EndUpdate always pairs with BeginUpdate;
            ' lRet is False here, so SetupInfoChanged is skipped.
            Return False
        Finally
            Me.lv1.EndUpdate()
            ' The setup is marked unchanged only when every row succeeded and nothing was queued.
            If lRet And Not AnyActive Then
                SetupInfoChanged(False)
            End If
        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' Without real-time access, changes go straight to the database and the list is not touched;
    ''' AnyActive stays False, so a successful save also clears the changed state. With real-time
    ''' access, every row is examined whatever its Tag, and only rows with the modified flag are
    ''' queued, using the SaveToFile flag. Returns False on any missing key data or row error.
    ''' </summary>
    Private Function PerformCommit(ByRef AnyActive As Boolean, ByVal MessageID As Integer) As Boolean
        Dim lRet As Boolean
        Dim ResetID As Integer = MessageID
        Dim bStartedUpdate As Boolean
        Try
            lRet = True
            AnyActive = False
            ' Tracks whether BeginUpdate ran, so Finally calls EndUpdate only in the real-time
            ' path.
            bStartedUpdate = False

            If Not m_RealTimeAvail Then
                If Not SaveChangesToDB(frmVolume.CmdTypes.Commit, True) Then
                    lRet = False
                End If
            Else
                Me.lv1.BeginUpdate()
                bStartedUpdate = True

                For Each lvItem As ListViewItem In Me.lv1.Items
                    Try
                        Dim mac As String = ""
                        Dim iChan As Integer = 0
                        Dim bActive As Boolean = False
                        Dim bModified As Boolean = False

                        mac = lvItem.SubItems.Item(ColMac).Text
                        iChan = CInt(lvItem.SubItems.Item(Me.chChannel.Index).Tag)
                        ' The order matters: the modified flag wins over finalized, and finalized
                        ' wins over a volume edit. Finalized or edited rows only set AnyActive and
                        ' are neither queued nor repainted.
                        If lvItem.SubItems.Item(ColModified).Text = "1" Then
                            'changes flagged as finalize must be marked as unchanged 
                            'if not finalized, then work it (reset)
                            AnyActive = True
                            bActive = True

                        ElseIf lvItem.SubItems.Item(ColFinalized).Text = "1" Then
                            'already finalized, moving to unchanged
                            AnyActive = True
                        ElseIf ListItemVolChanged(lvItem) Then
                            'user has changed to some value different from original 
                            AnyActive = True
                        Else
                            'leave unchanged
                            Dim lv As ListUpdateArgs = New ListUpdateArgs()
                            ' Untouched rows get their stored state with the window background
                            ' color, which clears any change highlight.
                            lv.UseVolState(modVIPTool.VOL_STATES.GetVolState(mac, iChan))
                            lv.UseAllItemColor(SystemColors.Window)
                            UpdateListByItem(lvItem, lv)
                        End If

                        ' A row that fails the key checks sets lRet to False but is not repainted,
                        ' and the loop goes on to the next row.
                        If bActive Then
                            'Check that DB Key info is available
                            If Len(mac) = 0 Or iChan < 0 Then
                                'not enough info
                                lRet = False
                            ElseIf ResetID <= 0 Then
                                'no item code
                                lRet = False
                            ElseIf Not m_VolCommands.ContainsKey(mac) Then
                                'no volcommand object ready - init failure
                                lRet = False
                            Else
                                'if this is flagged as already finalized then this 
                                '   will go right to the done list in the timer
                                Dim volCommand As clsVolCommand = m_VolCommands.Item(mac)
                                volCommand.MessageID = ResetID
                                volCommand.InitVolumeParams()
                                volCommand.FinalizeFlag = CommEnums.VolFinalizeFlags.SaveToFile
                                volCommand.NumAttempts = 0
                                volCommand.SetChannelFlag(iChan, True)
                                m_VolCommands.Item(mac) = volCommand
                                If Not m_ActiveMacs.Contains(mac) Then
                                    m_ActiveMacs.Add(mac)
                                End If

                                '   this list will be moved to the  
                                '   active list in the timer
                                Dim lv As ListUpdateArgs = New ListUpdateArgs()
                                lv.UseVolState(clsVolStates.VolStates.Working)
                                lv.UseAllChangedColor(CHANGE_COLOR)
                                UpdateListByItem(lvItem, lv)
                            End If
                        End If

                    Catch ex As Exception
                        ' A per-row exception is logged and counted as a failure without stopping
                        ' the other rows.
                        lRet = False
                        Trace.WriteLine(ex.ToString)
                    End Try
                Next
            End If
        Catch ex As Exception
            lRet = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If bStartedUpdate Then
                Me.lv1.EndUpdate()
            End If
            ' As in cancel, the setup is marked unchanged only when every step succeeded and no
            ' row became active.
            If lRet And Not AnyActive Then
                SetupInfoChanged(False)
            End If
        End Try
        Return lRet
    End Function

End Class
