Option Explicit On
Option Infer Off

Imports System.Threading
Imports VIP102BTool.VoipComm
Imports VIP102BTool.VoipComm.CommEnums
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Window to perform unit volume settings.
''' </summary>
''' <remarks></remarks>
Partial Friend Class frmVolume
    Inherits System.Windows.Forms.Form

#Region "Controls"
#End Region

#Region "Local variables, constants, enums, and delegates"
    'Local ListView control column indices

    'Local for ListView and GUI

    'Local flags and locks

    'GUI adjustment object


    'Local command management variables

#End Region

#Region "Events"

    ''' <summary>
    ''' Handles tracker updates for external transmit.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks></remarks>
    Private Sub tbExtXmt_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbExtXmt.ValueChanged
        Try
            'Update label for tracker
            UpdateSliderInfo(Me.tbExtXmt, Me.lblExtXmtValue)

            ' The label is updated even while clicks are ignored. Setting Value from code then
            ' keeps the label in sync without sending a command.
            If ((Not m_IgnoreClicks)) Then
                Dim ParamsObj As VolumeParams
                'Request the specified Absolute volume change
                ParamsObj = New VolumeParams
                ' Only the external transmit flag is set, so the request changes that volume type
                ' alone.
                ParamsObj.ExtXmtFlag = VolUseFlags.AbsVol
                ParamsObj.ExtXmtVol = Me.tbExtXmt.Value
                StartPendingCommand(CmdTypes.AbsVol, ParamsObj, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles tracker updates for input.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks></remarks>
    Private Sub tbInput_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbInput.ValueChanged
        Try
            'Update label for tracker
            UpdateSliderInfo(Me.tbInput, Me.lblInputValue)

            ' The label is updated even while clicks are ignored. Setting Value from code then
            ' keeps the label in sync without sending a command.
            If ((Not m_IgnoreClicks)) Then
                Dim ParamsObj As VolumeParams
                'Request the specified Absolute volume change
                ParamsObj = New VolumeParams
                ParamsObj.InputFlag = VolUseFlags.AbsVol
                ParamsObj.InputVol = Me.tbInput.Value
                StartPendingCommand(CmdTypes.AbsVol, ParamsObj, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles tracker updates for output.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks></remarks>
    Private Sub tbOutput_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbOutput.ValueChanged
        Try
            'Update label for tracker
            UpdateSliderInfo(Me.tbOutput, Me.lblOutputValue)

            ' The label is updated even while clicks are ignored. Setting Value from code then
            ' keeps the label in sync without sending a command.
            If ((Not m_IgnoreClicks)) Then
                Dim ParamsObj As VolumeParams
                'Request the specified Absolute volume change
                ParamsObj = New VolumeParams
                ParamsObj.OutputFlag = VolUseFlags.AbsVol
                ParamsObj.OutputVol = Me.tbOutput.Value
                StartPendingCommand(CmdTypes.AbsVol, ParamsObj, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles tracker updates for page.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks></remarks>
    Private Sub tbPage_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPage.ValueChanged
        Try
            'Update label for tracker
            UpdateSliderInfo(Me.tbPage, Me.lblPageValue)

            ' The label is updated even while clicks are ignored. Setting Value from code then
            ' keeps the label in sync without sending a command.
            If ((Not m_IgnoreClicks)) Then
                Dim ParamsObj As VolumeParams
                'Request the specified Absolute volume change
                ParamsObj = New VolumeParams
                ParamsObj.PageFlag = VolUseFlags.AbsVol
                ParamsObj.PageVol = Me.tbPage.Value
                StartPendingCommand(CmdTypes.AbsVol, ParamsObj, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the selection mode.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks>Changing one RadioButton in a group also raises this event
    ''' for the others in the group, so only the checked one is processed.</remarks>
    Private Sub SelectModeCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSingle.CheckedChanged, rbMultiple.CheckedChanged
        Try
            If ((Not m_IgnoreClicks)) Then
                'Only process single event
                If (CType(sender, RadioButton).Checked) Then
                    SetupSelectMode(False)
                Else
                    'Unchecked, don't process
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles user moving mouse over status labels.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks></remarks>
    Private Sub Status_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblUnchanged.MouseEnter, lblWorking.MouseEnter, lblAdjPending.MouseEnter, lblAdjActive.MouseEnter, lblFinalComplete.MouseEnter, lblFinalPending.MouseEnter
        Try
            If (m_AllowStatusHover) Then
                Dim iStatus As Integer
                Dim strDesc As String
                Dim lblSender As System.Windows.Forms.Label
                'Get the text and state that we want to display
                lblSender = CType(sender, System.Windows.Forms.Label)
                ' The label Tag holds the state number; a Tag that does not start with a number
                ' gives 0.
                iStatus = CInt(Val(lblSender.Tag))
                strDesc = lblSender.Text
                ' A state not listed here leaves only the label text in the footer.
                Select Case iStatus
                    Case CInt(clsVolStates.VolStates.Unchanged) : strDesc &= vbNewLine & "Adjustments have not been requested"
                    Case CInt(clsVolStates.VolStates.Working) : strDesc &= vbNewLine & "Adjustments are being attempted"
                    Case CInt(clsVolStates.VolStates.AdjPending) : strDesc &= vbNewLine & "Adjustments have been requested, but are not yet active on the device"
                    Case CInt(clsVolStates.VolStates.AdjActive) : strDesc &= vbNewLine & "Adjustments are active on the device, but have not been finalized"
                    ' Both states share the same description.
                    Case CInt(clsVolStates.VolStates.FinalCancel),
                         CInt(clsVolStates.VolStates.FinalCommit) : strDesc &= vbNewLine & "Adjustments will be finalized once the device is updated or reset"
                    Case CInt(clsVolStates.VolStates.FinalComplete) : strDesc &= vbNewLine & "Adjustments have been made and finalized on the device"
                End Select

                'Copy to footer and completely show it
                lblStatusDesc.Text = strDesc
                lblStatusDesc.ForeColor = STATUS_FORE_COLOR
                ' The footer takes the hovered label's background so its color matches that legend
                ' entry.
                lblStatusDesc.BackColor = lblSender.BackColor
                lblStatusDesc.BringToFront()
                lblStatusDesc.Visible = True
                'Start to look for mouse leaving area
                TimerHover.Enabled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks for mouse leaving legend area.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks></remarks>
    Private Sub gbLegend_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gbLegend.MouseLeave
        Try
            'Hide status description
            HideStatusDesc()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks for mouse leaving legend area.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks>When the Leave event happens, the mouse location
    ''' does not get updated yet.  So the function handling that
    ''' event will not have the mouse out of the area.  Because
    ''' of that, check for mouse leaving here.</remarks>
    Private Sub TimerHover_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerHover.Tick
        Try
            Dim pMouse As Drawing.Point
            'Check for mouse out of the legend area
            pMouse = Me.gbLegend.PointToClient(Cursor.Position)
            If (Not Me.gbLegend.ClientRectangle.Contains(pMouse)) Then
                'Hide status description
                HideStatusDesc()
            End If

        Catch ex As Exception
            'Ignore, will try again on next timer
        End Try
    End Sub

    ''' <summary>
    ''' Processes generic volume related commands.
    ''' </summary>
    ''' <param name="sender">Sending object</param>
    ''' <param name="e">Any event arguments</param>
    ''' <remarks></remarks>
    Private Sub TimerCommand_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCommand.Tick
        ' The timer is disabled first so each arming releases the pending thread only once. The
        ' command processing must enable the timer again for another run.
        Try
            'Start processing or next run should be set in process command
            TimerCommand.Enabled = False
            'Set signal to let pending thread go
            m_PendingSignal.Set()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

#Region "Support functions"

    ''' <summary>
    ''' Hides the status description footer area.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HideStatusDesc()
        Try
            'Stop watching for mouse leaving legend area
            TimerHover.Enabled = False
            'Completely hide status footer
            Me.lblStatusDesc.Text = ""
            Me.lblStatusDesc.ForeColor = STATUS_FORE_COLOR
            ' The background is set back to the legend color so no status color is left on the
            ' hidden footer.
            Me.lblStatusDesc.BackColor = Me.gbLegend.BackColor
            Me.lblStatusDesc.Visible = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Compress and align panels for the available volume types and sizes them
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AdjustSliderLocations()
        Try
            Dim iPanelCount As Integer
            Dim iPanelBottom As Integer
            Dim iTotalHeight As Integer
            iPanelCount = 0
            iTotalHeight = 0

            'accumulate actual panel sizes and total them
            If (m_AnyInput) Then
                iPanelCount += 1
                iTotalHeight += PanelInput.Height
            End If
            If (m_AnyOutput) Then
                iPanelCount += 1
                iTotalHeight += PanelOutput.Height
            End If
            If (m_AnyPage) Then
                iPanelCount += 1
                iTotalHeight += PanelPage.Height
            End If
            If (m_AnyExtRec) Then
                iPanelCount += 1
                iTotalHeight += PanelExtRec.Height
            End If
            If (m_AnyExtXmt) Then
                iPanelCount += 1
                iTotalHeight += PanelExtXmt.Height
            End If

            'If we actually have panels, resize and align them
            If ((iPanelCount > 0) And (iPanelCount < 5)) Then
                ' Stacking starts from the input panel's current top, which marks the upper edge
                ' of the usable area.
                iPanelBottom = Me.PanelInput.Top
                'Get available vertical height in group box
                Dim iAvailHeight As Integer
                iAvailHeight = Me.gbAbsolute.Height - iPanelBottom

                'Compute the space needed for gaps between panels
                iTotalHeight += iPanelCount - 1
                'If we have more space, distribute it evenly to top and bottom
                If (iAvailHeight > iTotalHeight) Then
                    Dim iExcess As Integer
                    ' Half the spare height goes above the stack, which centers it. With 200
                    ' available and 122 needed, the stack moves down (200 - 122) \ 2 = 39 pixels.
                    iExcess = (iAvailHeight - iTotalHeight) \ 2
                    iPanelBottom += iExcess

                    'Set the top of each active panel to the running position and adjust the position
                    If (m_AnyInput) Then
                        PanelInput.Top = iPanelBottom
                        iPanelBottom += PanelInput.Height + 1
                    End If
                    If (m_AnyOutput) Then
                        PanelOutput.Top = iPanelBottom
                        iPanelBottom += PanelOutput.Height + 1
                    End If
                    If (m_AnyPage) Then
                        PanelPage.Top = iPanelBottom
                        iPanelBottom += PanelPage.Height + 1
                    End If
                    If (m_AnyExtRec) Then
                        PanelExtRec.Top = iPanelBottom
                        iPanelBottom += PanelExtRec.Height + 1
                    End If
                    If (m_AnyExtXmt) Then
                        PanelExtXmt.Top = iPanelBottom
                        iPanelBottom += PanelExtXmt.Height + 1
                    End If
                Else
                    'Just leave them where they are since there is no room left
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets controls to visible or invisible based on current device configuration
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AdjustVisibleControls()
        Try
            'Get auto-scaled slider size
            Dim iSliderWidth As Integer
            ' The default column width of 60 is scaled to the current display, so sliders and
            ' columns keep their proportions at any DPI.
            iSliderWidth = m_Scaler.ScaleWidthByCurrent(DEF_VOL_COLUMN_WIDTH)

            'Make controls invisible that are not needed
            chInputVol.Width = If(m_AnyInput, iSliderWidth, 0)
            chOutputVol.Width = If(m_AnyOutput, iSliderWidth, 0)
            chPageVol.Width = If(m_AnyPage, iSliderWidth, 0)
            chExtRecVol.Width = If(m_AnyExtRec, iSliderWidth, 0)
            chExtXmtVol.Width = If(m_AnyExtXmt, iSliderWidth, 0)

            ' When external volumes are listed, the input and output headers are prefixed so they
            ' can be told apart from the external columns.
            If (m_AnyExtRec Or m_AnyExtXmt) Then
                chInputVol.Text = If(m_AllGlobalPage, "Call In", "Aud In")
                chOutputVol.Text = If(m_AllGlobalPage, "Call Out", "Aud Out")
            Else
                chInputVol.Text = "Input"
                chOutputVol.Text = "Output"
            End If

            'Set text to call or audio based on feature
            If (m_AllGlobalPage) Then
                Me.lblInput.Text = "Call Input"
                Me.lblOutput.Text = "Call Output"
                ' In global page mode the sample button stays hidden whatever m_RealTimeAvail
                ' says.
                Me.cmdSample.Visible = False
            Else
                Me.lblInput.Text = "Audio Input"
                Me.lblOutput.Text = "Audio Output"
                Me.cmdSample.Visible = m_RealTimeAvail
            End If

            'If we hid a slider, share it with the name columns
            If (Not m_AnyPage Or Not m_AnyExtRec Or Not m_AnyExtXmt) Then
                Dim iSharedSpace As Integer
                ' Each name column gets half a slider width. For example, a scaled width of 75
                ' gives 37 to each, since integer division drops the remainder.
                iSharedSpace = iSliderWidth \ 2
                chDevice.Width += iSharedSpace
                chDesc.Width += iSharedSpace
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Determines if a specified volume type is allowed based on input criteria.
    ''' </summary>
    ''' <param name="DevType">Target device type</param>
    ''' <param name="FeatSet">Currently configured feature set</param>
    ''' <param name="VersObj">Current firmware version</param>
    ''' <param name="Channel">Channel number to be checked</param>
    ''' <param name="OneWayFlag">Flag if selected channel(s) are set to one-way</param>
    ''' <param name="LineOutFlag">Flag if selected channel(s) are set to line-out WAN</param>
    ''' <param name="VolType">Volume type to be checked</param>
    ''' <returns>True if allowed by given criteria, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function AllowVolumeType(ByVal DevType As Integer,
                                     ByVal FeatSet As FeatureSet, ByVal VersObj As Version, ByVal Channel As Integer,
                                     ByVal OneWayFlag As Boolean, ByVal LineOutFlag As Boolean,
                                     ByVal VolType As VolumeTypes) As Boolean
        AllowVolumeType = False

        Try
            If (DEVINFO(DevType).HasVolume(FeatSet, VersObj, VolType)) Then
                AllowVolumeType = True

                'Check channel restrictions for these volume types
                If ((VolType = VolumeTypes.RecVol) Or (VolType = VolumeTypes.ExtRecVol)) Then
                    ' Each restriction is checked only while the type is still allowed, so once it
                    ' is refused it stays refused.
                    If (AllowVolumeType) Then
                        'Don't allow on page-only channels listed in the feature set
                        If ((FeatSet IsNot Nothing) AndAlso (DEVINFO(DevType).PageOnlyChans.HasFeature(FeatSet, VersObj))) Then
                            If (FeatSet.GetFeatStringValues(FeatureTypes.GB_PageOnlyChans).Contains(Channel)) Then
                                AllowVolumeType = False
                            End If
                        End If
                    End If

                    If (AllowVolumeType) Then
                        If ((LineOutFlag) AndAlso (DEVINFO(DevType).AllowLineOutToggle(FeatSet, VersObj))) Then
                            'Do not allow change on a line-out channel
                            AllowVolumeType = False
                        End If
                    End If

                    If (AllowVolumeType) Then
                        If ((OneWayFlag) AndAlso (DEVINFO(DevType).AllowOneWayToggle(VersObj))) Then
                            'Do not allow change on a one-way channel
                            AllowVolumeType = False
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Checks the list view to determine if there are any changed entries.
    ''' </summary>
    ''' <returns>True if any changed entries, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function AnyChangedInList() As Boolean
        AnyChangedInList = False
        Dim blAnyChanges As Boolean

        Try
            Dim lvItem As ListViewItem

            'Marshal to GUI thread if needed
            If (Me.lv1.InvokeRequired) Then
                'This will recurse back here in the correct thread
                AnyChangedInList = Me.lv1.Invoke(New AnyChangedInListDelegate(AddressOf AnyChangedInList))
                Exit Function
            End If

            'Quickly iterate items to find any modified entries
            'Also, stop grid update in progress so we don't get erratic data
            SyncLock m_ListLock
                blAnyChanges = False

                For Each lvItem In Me.lv1.Items
                    ' A "1" in the modified column counts as a change without comparing volumes.
                    ' Otherwise the item's volumes are checked.
                    If (lvItem.SubItems(ColModified).Text = "1") Then
                        blAnyChanges = True
                        Exit For
                    ElseIf (ListItemVolChanged(lvItem)) Then
                        blAnyChanges = True
                        Exit For
                    Else
                        'No changes in this item, try next one
                    End If
                Next
            End SyncLock

            'Set return value
            Return blAnyChanges

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' After an exception this returns True only if a change was found before the failure.
            Return blAnyChanges
        End Try

    End Function

    ''' <summary>
    ''' Checks the list view to determine if there are any checked entries.
    ''' </summary>
    ''' <returns>True if any checked entries, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function AnyCheckedItems() As Boolean
        Try
            Dim blAnyChecked As Boolean
            Dim lvItem As ListViewItem

            blAnyChecked = False
            'Iterate items, any checked will exit the loop
            For Each lvItem In Me.lv1.Items
                If (lvItem.Checked) Then
                    blAnyChecked = True
                    Exit For
                End If
            Next

            'Set return value
            Return blAnyChecked

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks if there are any working commands.
    ''' </summary>
    ''' <returns>True if any pending or active commands, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function AnyWorkingCommands() As Boolean
        AnyWorkingCommands = False

        Try
            ' The pending command is tested before the active one. Either one not being None means
            ' work is still in progress.
            If (m_PendingCommand <> CmdTypes.None) Then
                AnyWorkingCommands = True
            ElseIf (m_ActiveCommand <> CmdTypes.None) Then
                AnyWorkingCommands = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Asks which close option to use after Commit and Cancel failures.
    ''' </summary>
    ''' <param name="LastCmd">Last command that failed</param>
    ''' <returns>Dialog result: Yes to continue to close, No to stay open</returns>
    ''' <remarks></remarks>
    Private Function AskCloseOnFailure(ByVal LastCmd As CmdTypes) As MsgBoxResult
        ' The default is No (stay open). A LastCmd other than Commit or Cancel, or an exception,
        ' returns No without asking.
        AskCloseOnFailure = MsgBoxResult.No

        Try
            'Marshal to GUI thread if needed
            If (Me.InvokeRequired) Then
                'This will recurse back here in the correct thread
                AskCloseOnFailure = CType(Invoke(New AskCloseOnFailureDelegate(AddressOf AskCloseOnFailure), New Object() {LastCmd}), MsgBoxResult)
                Exit Function
            ElseIf (LastCmd = CmdTypes.Commit) Then
                'Commit case
                AskCloseOnFailure = MsgBox("All adjustments could not be fully committed.  Additional pending actions may be required.  Do you want to continue to close the Volume Adjustments screen?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Continue Close")
            ElseIf (LastCmd = CmdTypes.Cancel) Then
                'Cancel case
                AskCloseOnFailure = MsgBox("All adjustments could not be fully canceled.  Additional pending actions may be required.  Do you want to continue to close the Volume Adjustments screen?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Continue Close")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Attempts to perform relative step volume requests.
    ''' </summary>
    ''' <param name="DecreaseVol">True if we want to decrease volume, False otherwise</param>
    ''' <returns>True if the step volume command could be started, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function AttemptStepVolume(ByVal DecreaseVol As Boolean) As Boolean
        AttemptStepVolume = True

        Try
            ' With no volume type checked, nothing is sent and False is returned.
            If (lvVolType.CheckedItems.Count = 0) Then
                'Nothing selected for volume changes
                AttemptStepVolume = False
            Else
                Dim intSteps As Integer
                Dim objItem As ListViewItem
                Dim VolType As VolumeTypes
                Dim blAnyStep As Boolean
                Dim ParamsObj As VolumeParams

                'Init loop variables and do initial group setup
                blAnyStep = False
                intSteps = 0
                If (cboIncrement.SelectedIndex >= 0) Then
                    ' Val reads the leading number of the item text and gives 0 when there is
                    ' none, which then falls back to the default of 3.
                    intSteps = CInt(Val(cboIncrement.SelectedItem.ToString))
                End If
                'If no valid steps, set to default step
                If (intSteps = 0) Then
                    intSteps = 3
                End If

                'Save last used step increment
                m_LastIncrement = intSteps
                'If we want it down, make it negative
                If (DecreaseVol) Then intSteps = -intSteps

                'Setup and clear the type cache for last command execution
                If (m_LastStepTypes Is Nothing) Then
                    m_LastStepTypes = New HashSet(Of VolumeTypes)
                Else
                    m_LastStepTypes.Clear()
                End If

                'Build the parameters for getting step volume changes
                ParamsObj = New VolumeParams
                'Add the items
                For Each objItem In Me.lvVolType.Items
                    'Process based on what volume types are checked
                    If (objItem.Checked) Then
                        'Get the volume type for the item and assign it
                        VolType = CType(objItem.Tag, VolumeTypes)
                        Select Case VolType
                            Case VolumeTypes.RecVol
                                blAnyStep = True
                                ParamsObj.InputFlag = VolUseFlags.StepVol
                                ParamsObj.InputVol = intSteps
                                'Save what type is being adjusted
                                m_LastStepTypes.Add(VolType)
                            Case VolumeTypes.XmtVol
                                blAnyStep = True
                                ParamsObj.OutputFlag = VolUseFlags.StepVol
                                ParamsObj.OutputVol = intSteps
                                'Save what type is being adjusted
                                m_LastStepTypes.Add(VolType)
                            Case VolumeTypes.PageVol
                                blAnyStep = True
                                ParamsObj.PageFlag = VolUseFlags.StepVol
                                ParamsObj.PageVol = intSteps
                                'Save what type is being adjusted
                                m_LastStepTypes.Add(VolType)
                            Case VolumeTypes.ExtRecVol
                                blAnyStep = True
                                ParamsObj.ExtRecFlag = VolUseFlags.StepVol
                                ParamsObj.ExtRecVol = intSteps
                                'Save what type is being adjusted
                                m_LastStepTypes.Add(VolType)
                            Case VolumeTypes.ExtXmtVol
                                blAnyStep = True
                                ParamsObj.ExtXmtFlag = VolUseFlags.StepVol
                                ParamsObj.ExtXmtVol = intSteps
                                'Save what type is being adjusted
                                m_LastStepTypes.Add(VolType)
                            Case Else
                                'Ignore
                        End Select
                    End If
                Next

                'Process step volume
                If (Not blAnyStep) Then
                    'Nothing to do
                    AttemptStepVolume = False
                Else
                    'Some volume could be changed, start pending command
                    If (Not StartPendingCommand(CmdTypes.StepVol, ParamsObj, False)) Then
                        AttemptStepVolume = False
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' Builds the image list for the device list.
    ''' </summary>
    ''' <returns>True if image lists could be built, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function BuildImageList() As Boolean
        Dim KeepList As ImageList = Nothing
        Dim ColorList As ImageList = Nothing

        Try
            BuildImageList = True
            'No images hookup if no stand-alone sample support
            If m_RealTimeAvail Then
                'Build the full color image list
                ColorList = New ImageList With {.ColorDepth = ColorDepth.Depth32Bit, .TransparentColor = Color.Transparent}
                ' Images are added in index order 0 to 2, and items refer to them by these
                ' indices, so the order must be the same for both sizes.
                If (m_Scaler.UseLargeImages) Then
                    ColorList.ImageSize = New Size(32, 32)
                    ColorList.Images.Add(My.Resources.BlankIconLarge)                   '0
                    ColorList.Images.Add(My.Resources.SpeakerYellowLarge)               '1
                    ColorList.Images.Add(My.Resources.SpeakerRedLarge)                  '2
                Else
                    ColorList.ImageSize = New Size(16, 16)
                    ColorList.Images.Add(My.Resources.BlankIconSmall)                   '0
                    ColorList.Images.Add(My.Resources.SpeakerYellowSmall)               '1
                    ColorList.Images.Add(My.Resources.SpeakerRedSmall)                  '2
                End If

                'Scale the images for the current display
                KeepList = m_Scaler.ScaleImageListByCurrent(ColorList, True, True)
            End If

        Catch ex As Exception
            BuildImageList = False
            Trace.WriteLine(ex.ToString)
        Finally
            'Set the image lists if we got it
            lv1.SmallImageList = KeepList
        End Try
    End Function

    ''' <summary>
    ''' Creates a formatted key for the dictionary or finding entries in the ListView.
    ''' </summary>
    ''' <param name="MacNum">String containing the unit MAC number to use as part of the key, not case sensitive</param>
    ''' <param name="Channel">Channel number to use as part of the key</param>
    ''' <returns>String in the proper key format</returns>
    ''' <remarks></remarks>
    Private Function BuildItemKey(ByVal MacNum As String, ByVal Channel As Integer) As String
        BuildItemKey = ""
        Try
            ' An empty MAC or a negative channel gives an empty key. Otherwise, for example, "AB"
            ' and channel 3 give "AB;3".
            If ((Len(MacNum) > 0) And (Channel >= 0)) Then
                BuildItemKey = MacNum & ";" & CStr(Channel)
            End If

        Catch ex As Exception
            Return (BuildItemKey)
        End Try
    End Function

    ''' <summary>
    ''' Changes the background color of a specified column of the listview item and sets the appropriate contrasting forecolor.
    ''' </summary>
    ''' <param name="lvItem">Specifies the ListView item containing the column to change colors</param>
    ''' <param name="Column">Specifies the column number to change colors</param>
    ''' <param name="NewColor">Specifies the background color to change to</param>
    ''' <remarks></remarks>
    Private Sub ChangeItemColor(ByVal lvItem As ListViewItem, ByVal Column As Integer, ByVal NewColor As System.Drawing.Color)
        Try
            ' A missing item is ignored and no color is changed.
            If (lvItem IsNot Nothing) Then
                'Set background to current item color
                lvItem.SubItems(Column).BackColor = NewColor
                ' The default window background gets the system text color. Any other background
                ' gets black text.
                If (NewColor = SystemColors.Window) Then
                    lvItem.SubItems(Column).ForeColor = SystemColors.WindowText
                Else
                    lvItem.SubItems(Column).ForeColor = Color.Black
                End If
            Else
                'Ignore sub-item color change, probably timing related
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
