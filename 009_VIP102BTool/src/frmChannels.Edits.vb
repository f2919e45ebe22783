
' Handles the edit-time events of the channel settings form, covering the channel mode radio
' buttons, tab changes, volume bars, the many setting controls and the hunt-group grid. Each event
' handler wraps its work in Try/Catch and writes any exception to Trace instead of letting it
' escape into the UI. The shared m_IgnoreClicks flag separates user edits from programmatic ones:
' while it is set, change events skip SetChangedState and the mode and tab logic, and
' ClearHuntRows sets it around its own cell edits. Leaving the current channel state goes through
' a save first: a mode change calls ApplyChanges, and a tab change is cancelled when
' HandleItemSwitched returns False. The fields m_LastDesc and m_LastCode hold the previous
' description and dial code, which lets the LostFocus handlers tell auto-filled Caller ID fields
' from values the user typed.
Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Releasing the Space key on the Line Out button goes to the same mode handler as a left
    ''' click, so the mode can also be chosen from the keyboard.
    ''' </summary>
    Private Sub rbLineOut_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rbLineOut.KeyUp

        Try
            If e.KeyCode = Keys.Space Then
                HandleChannelModeClicked(sender, VoipDeviceInfo.DeviceEnums.ChannelModes.LineLevel)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub rbLineOut_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rbLineOut.MouseClick

        Try
            ' Only the left button requests a mode change; right and middle clicks fall through
            ' and do nothing.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                HandleChannelModeClicked(sender, VoipDeviceInfo.DeviceEnums.ChannelModes.LineLevel)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' This only refreshes the button's appearance through SetupModeButton. It runs even while
    ''' m_IgnoreClicks is set, so programmatic loads update the look too; the mode change itself
    ''' comes from the click and key handlers.
    ''' </summary>
    Private Sub rbOneWay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOneWay.CheckedChanged

        Try
            SetupModeButton(rbOneWay)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub rbOneWay_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rbOneWay.KeyUp

        Try
            If e.KeyCode = Keys.Space Then
                HandleChannelModeClicked(sender, VoipDeviceInfo.DeviceEnums.ChannelModes.OneWay)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub rbOneWay_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rbOneWay.MouseClick

        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                HandleChannelModeClicked(sender, VoipDeviceInfo.DeviceEnums.ChannelModes.OneWay)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub rbTalkback_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbTalkback.CheckedChanged

        Try
            SetupModeButton(rbTalkback)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub rbTalkback_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rbTalkback.KeyUp

        Try
            If e.KeyCode = Keys.Space Then
                HandleChannelModeClicked(sender, VoipDeviceInfo.DeviceEnums.ChannelModes.Talkback)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub rbTalkback_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rbTalkback.MouseClick

        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                HandleChannelModeClicked(sender, VoipDeviceInfo.DeviceEnums.ChannelModes.Talkback)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shared path for every mode button. It saves the current channel with ApplyChanges(False),
    ''' and only if that succeeds does it ask PerformModeSwitch to change to ChannelMode. A failed
    ''' save stops the switch, so unsaved edits are never carried into another mode.
    ''' </summary>
    Private Sub HandleChannelModeClicked(ByVal sender As Object, ByVal ChannelMode As VoipDeviceInfo.DeviceEnums.ChannelModes)

        Dim ModeSwitched As Boolean

        Try
            ' While data is being loaded programmatically, clicks and keys are ignored completely.
            If Not m_IgnoreClicks Then
                ' Clicking the mode that is already checked does nothing, so reselecting the
                ' current mode neither saves nor switches.
                If Not sender Is Nothing AndAlso TypeOf sender Is RadioButton AndAlso Not DirectCast(sender, RadioButton).Checked Then
                    If ApplyChanges(False) Then
                        If Not PerformModeSwitch(ChannelMode, ModeSwitched) Then
                            ' A False result with ModeSwitched still True shows no message here;
                            ' the error box appears only when the switch really did not happen.
                            If Not ModeSwitched Then
                                ' an error occurred
                                MsgBox("The Channel Mode could not be changed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Cancelling Deselecting keeps the user on the current tab whenever HandleItemSwitched reports
    ''' failure, for example a save that did not go through.
    ''' </summary>
    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting

        Try
            If Not HandleItemSwitched() Then
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

        Try
            ' Reloads the data for the newly selected tab unless the selection change came from
            ' code that set m_IgnoreClicks.
            If Not m_IgnoreClicks Then
                LoadData(False, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbExtRecVol_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbExtRecVol.ValueChanged

        Try
            ' The dirty flag is raised only for user moves, but the value label is refreshed every
            ' time, so programmatic loads still show the correct number.
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbExtRecVol, lblExtRecValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbExtXmtVol_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbExtXmtVol.ValueChanged

        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbExtXmtVol, lblExtXmtValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbPageVol_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbPageVol.ValueChanged

        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbPageVol, lblPageValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbRecVol_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRecVol.ValueChanged

        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbRecVol, lblRecValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbXmtVol_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbXmtVol.ValueChanged

        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbXmtVol, lblXmtValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkAuxInput_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAuxInput.CheckedChanged

        Try
            ' chkAuxInput is also wired to SetInfoChanged, which raises the dirty flag, so this
            ' handler only adjusts the limits.
            If Not m_IgnoreClicks Then
                SetupForAuxInputLimits()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkStealthEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStealthEnable.CheckedChanged

        Try
            If Not m_IgnoreClicks Then
                ' The change is marked before the stealth-related controls are re-enabled or
                ' disabled by SetupStealthModeState.
                SetChangedState(True)
                SetupStealthModeState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkSuperSpeaker_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSuperSpeaker.CheckedChanged

        Try
            ' Runs even during programmatic loads, so the dependent controls follow the checkbox
            ' state; the dirty flag comes from SetInfoChanged, which also handles this event.
            SetupSuperButton()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' One handler for every plain setting control. Any user change to these fields marks the
    ''' channel as changed, and changes made while m_IgnoreClicks is set are ignored.
    ''' </summary>
    Private Sub SetInfoChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDialCode.TextChanged, txtAutoDest.TextChanged, _
                  txtCIDName.TextChanged, txtCIDNumber.TextChanged, cboCodecType.SelectedIndexChanged, txtFwdNoAnswer.TextChanged, txtFwdBusy.TextChanged, _
                  cboNumRings.SelectedIndexChanged, chkVOX.CheckedChanged, chkPrivacyTone.CheckedChanged, txtDesc.TextChanged, cboDNDOverride.SelectedIndexChanged, _
                  chkPreAnnounce.CheckedChanged, txtSecAutoDest.TextChanged, chkIncompleteMsg.CheckedChanged, chkRingbackTone.CheckedChanged, _
                  chkAuxInput.CheckedChanged, cboCallTimer.TextChanged, cboIdleTimeout.TextChanged, cboAccessLevel.SelectedIndexChanged, _
                  chkSuperInput.CheckedChanged, chkSuperSpeaker.CheckedChanged, cboSecAutoDest.TextChanged, cboAutoDest.TextChanged, _
                  cboAccessNight.SelectedIndexChanged, chkVoiceAnnounce.CheckedChanged, chkAutoAnswer.CheckedChanged, txtAutoDTMF.TextChanged, _
                  chkDisableSpeaker.CheckedChanged, chkAnalogFailover.CheckedChanged, cboNoFwdTimeout.SelectedIndexChanged, cboRingTone.SelectedIndexChanged, _
                  chkDTMFTone.CheckedChanged, txtStealthPassword.TextChanged, chkCallQueue.CheckedChanged, chkSecondarySpeaker.CheckedChanged, _
                  cboSwitchActivate.SelectedIndexChanged, cboSwitchKey.SelectedIndexChanged, cboInterKeyTimeout.SelectedIndexChanged, cboFirstKeyTimeout.SelectedIndexChanged, _
                  cboSwitchDeactivate.SelectedIndexChanged, cboRelayDeactivate.SelectedIndexChanged, cboRelayActivate.SelectedIndexChanged, cboRelayKey.SelectedIndexChanged, _
                  cboStartKey.SelectedIndexChanged, txtPassCode.TextChanged

        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub DTMFBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoDTMF.KeyPress

        Dim KeyAscii As Integer

        Try
            ' The key is turned into its character code so the filter helper can check it against
            ' the DTMF set.
            KeyAscii = AscW(e.KeyChar)
            Allow_DTMFChars_Only(KeyAscii, True)
            ' A zero code after the check means the key is not allowed; Handled = True stops the
            ' TextBox from inserting it.
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If the filter throws, the key is rejected rather than accepted.
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' Digit-only filter for every dial-code and number field, including the editable
    ''' auto-destination combos. It uses the same zero-means-reject rule as the DTMF filter.
    ''' </summary>
    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoDest.KeyPress, _
                      txtCIDNumber.KeyPress, txtFwdNoAnswer.KeyPress, txtFwdBusy.KeyPress, txtDialCode.KeyPress, txtSecAutoDest.KeyPress, cboSecAutoDest.KeyPress, _
                      cboAutoDest.KeyPress, txtPassCode.KeyPress

        Dim KeyAscii As Integer

        Try
            KeyAscii = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' Restricts the description and Caller ID name fields to the characters accepted by
    ''' Allow_ToolString_Only.
    ''' </summary>
    Private Sub StringBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCIDName.KeyPress, txtDesc.KeyPress

        Dim KeyAscii As Integer

        Try
            KeyAscii = AscW(e.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    Private Sub txtStealthPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStealthPassword.KeyPress

        Try
            ' Only a typed space is blocked; every other key reaches the password box.
            If e.KeyChar = " "c Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' Normalises the description when the field loses focus. The Caller ID name follows the
    ''' description only while the name is blank or still holds the text that was copied from the
    ''' previous description.
    ''' </summary>
    Private Sub txtDesc_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.LostFocus

        Dim TempDesc As String
        Dim TempName As String
        Dim TempTarget As String

        Try
            TempDesc = FixStringForTool(txtDesc.Text)
            TempName = Trim(txtCIDName.Text)
            ' The Caller ID name takes at most the first 15 characters of the description,
            ' trimmed.
            TempTarget = Trim(Mid(TempDesc, 1, 15))

            ' Comparing with m_LastDesc means an unchanged description leaves the Caller ID name
            ' alone, even if the user edited the name.
            If TempDesc <> m_LastDesc Then
                ' Writing the cleaned text back raises TextChanged, which marks the channel dirty
                ' through SetInfoChanged.
                txtDesc.Text = TempDesc
                Try
                    If m_HasCallerID Then
                        If TempName.Length = 0 Then
                            txtCIDName.Text = TempTarget
                        ElseIf StrComp(TempName, Trim(Mid(m_LastDesc, 1, 15))) = 0 Then
                            txtCIDName.Text = TempTarget
                        End If
                    End If
                Catch ex As Exception

                Finally
                    ' The Finally updates m_LastDesc even if the Caller ID update failed, so the
                    ' next comparison starts from the description now shown.
                    m_LastDesc = TempDesc
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' When a changed dial code is valid, it is copied into the Caller ID number (codes up to 10
    ''' characters) and the Caller ID name (up to 15) where those fields are blank or still hold
    ''' auto-filled values.
    ''' </summary>
    Private Sub txtDialCode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDialCode.LostFocus

        Dim DialNum As String
        Dim CIDNum As String
        Dim CIDName As String
        Dim CIDNumC As String
        Dim IsValid As Boolean

        Try
            IsValid = False

            DialNum = Trim(txtDialCode.Text)
            CIDNum = Trim(txtCIDNumber.Text)
            CIDName = Trim(txtCIDName.Text)

            ' A code is valid only when it has exactly CURRENT_CODE_LENGTH characters and all of
            ' them are digits.
            If (DialNum.Length = CURRENT_CODE_LENGTH) AndAlso AllDigits(DialNum) Then
                IsValid = True
            End If

            If DialNum <> m_LastCode Then

                Try
                    If IsValid And m_HasCallerID Then
                        If DialNum.Length <= 10 Then
                            ' The number is overwritten when it is blank, when it equals the
                            ' previous dial code, or when there was no previous code. Example: the
                            ' last code is "1001", the number box holds "1001" and the new code is
                            ' "1002", so the number becomes "1002".
                            If CIDNum.Length = 0 Then
                                ' put the dial code into the empty box
                                txtCIDNumber.Text = DialNum
                            ElseIf (CIDNum = m_LastCode) Or (m_LastCode.Length = 0) Then
                                ' put the dial code into the Caller ID Number if the number is blank or a default, but not a user-entered value
                                txtCIDNumber.Text = DialNum
                            End If
                        End If

                        If DialNum.Length <= 15 Then
                            ' A blank name is not filled from the dial code; only an existing name
                            ' that looks auto-filled is replaced.
                            If CIDName.Length > 0 Then
                                If CIDName = m_LastCode Then
                                    ' put the dial code into the Caller ID Name used by a default
                                    txtCIDName.Text = DialNum
                                Else
                                    ' The number box is read again because the step above may have
                                    ' just changed it. CIDNum still holds the value from before
                                    ' that step.
                                    CIDNumC = Trim(txtCIDNumber.Text)
                                    ' Example: there was no previous code and both the name and
                                    ' the number were "555". The number was just replaced by the
                                    ' new code, so CIDNumC differs from CIDNum, and the name
                                    ' follows the new code as well.
                                    If (CIDName = CIDNum) And (CIDNumC <> CIDNum) Then
                                        ' put the dial code into the Caller ID Name if the current number is the same as the name, but doesn't match the provided number
                                        txtCIDName.Text = DialNum
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception

                Finally
                    ' The Finally updates m_LastCode even when the code is invalid or the copy
                    ' failed, so the code now in the box becomes the baseline for the next
                    ' auto-fill.
                    m_LastCode = DialNum
                End Try

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' A right-button release on any volume bar opens the reset menu for that bar. The bar is
    ''' passed to mnuResetVolume_Click through the menu item's Tag.
    ''' </summary>
    Private Sub VolumeBar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbRecVol.MouseUp, tbXmtVol.MouseUp, _
                            tbPageVol.MouseUp, tbExtRecVol.MouseUp, tbExtXmtVol.MouseUp

        Dim TempBar As TrackBar

        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' The Tag is cleared first so an unexpected sender cannot leave an older bar to be
                ' reset.
                mnuResetVolume.Tag = Nothing
                If sender Is Nothing OrElse Not TypeOf sender Is TrackBar Then
                    Exit Sub
                Else
                    TempBar = DirectCast(sender, TrackBar)
                    mnuResetVolume.Tag = TempBar
                    ' The menu opens at the mouse's X position, along the bottom edge of the bar.
                    VolumeContextMenu.Show(TempBar, New System.Drawing.Point(e.X, TempBar.Height))
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Resets the bar stored in the menu Tag by VolumeBar_MouseUp, and does nothing when no
    ''' TrackBar is stored there.
    ''' </summary>
    Private Sub mnuResetVolume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuResetVolume.Click

        Dim DefVal As Integer
        Dim TempBar As TrackBar

        Try
            If mnuResetVolume.Tag Is Nothing OrElse Not TypeOf mnuResetVolume.Tag Is TrackBar Then
                Exit Sub
            End If

            TempBar = DirectCast(mnuResetVolume.Tag, TrackBar)

            ' The match is made on control names. Every branch, including Case Else, sets DefVal
            ' to 0.
            Select Case TempBar.Name
                Case tbRecVol.Name
                    DefVal = 0
                Case tbXmtVol.Name
                    DefVal = 0
                Case tbPageVol.Name
                    DefVal = 0
                Case tbExtRecVol.Name
                    DefVal = 0
                Case tbExtXmtVol.Name
                    DefVal = 0
                Case Else
                    DefVal = 0
            End Select

            ' Changing Value raises ValueChanged, which marks the channel dirty and refreshes the
            ' bar's label.
            If TempBar.Value <> DefVal Then
                TempBar.Value = DefVal
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The Tag is always cleared, so a later click on the menu item without a new
            ' right-click does nothing.
            mnuResetVolume.Tag = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Clamps a call timer into the range CALL_TIMER_MIN to CALL_TIMER_MAX. A value below the
    ''' minimum returns CALL_TIMER_MIN, one above the maximum returns CALL_TIMER_MAX, and any value
    ''' in range is returned unchanged.
    ''' </summary>
    Private Function AdjustCallTimer(ByVal CallTimer As Integer) As Integer

        If CallTimer < CALL_TIMER_MIN Then
            CallTimer = CALL_TIMER_MIN
        ElseIf CallTimer > CALL_TIMER_MAX Then
            CallTimer = CALL_TIMER_MAX
        End If

        Return CallTimer

    End Function

    ''' <summary>
    ''' Clamps the idle timeout into the range IDLE_TIMEOUT_MIN to IDLE_TIMEOUT_MAX, following the
    ''' same rule as AdjustCallTimer.
    ''' </summary>
    Private Function AdjustIdleTimeout(ByVal IdleTimeout As Integer) As Integer

        If IdleTimeout < IDLE_TIMEOUT_MIN Then
            IdleTimeout = IDLE_TIMEOUT_MIN
        ElseIf IdleTimeout > IDLE_TIMEOUT_MAX Then
            IdleTimeout = IDLE_TIMEOUT_MAX
        End If

        Return IdleTimeout

    End Function

    ''' <summary>
    ''' Saves the current channel through SaveData and makes sure the user sees at most one failure
    ''' message. The generic box appears only when SaveData failed without showing its own.
    ''' </summary>
    Private Function ApplyChanges(ByVal FromApplyButton As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim MsgShown As Boolean

        Try
            RetVal = SaveData(FromApplyButton, MsgShown)

            If Not RetVal And Not MsgShown Then
                MsgBox("The data for the current channel could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If SaveData throws before returning, RetVal is still at its default of False, so the
            ' caller treats the save as failed.
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Validates the hunt-group grid against MainCode and builds the dbHuntGroup records. It
    ''' returns False at the first invalid cell; by then HuntRecs may already hold the records added
    ''' before that cell.
    ''' </summary>
    Private Function BuildAndCheckHuntRecs(ByVal MainCode As String, ByRef MsgShown As Boolean, ByRef HuntRecs As List(Of VoipDataAccess.DataItems.dbHuntGroup)) As Boolean

        Dim RetVal As Boolean
        Dim ErrVal As String
        Dim CurrMode As Integer
        Dim CurrDial As String
        Dim NewRec As VoipDataAccess.DataItems.dbHuntGroup
        Dim TempCell As DataGridViewCell
        Dim FirstErrCell As DataGridViewCell

        Dim TempIdx As Integer
        Dim IsDup As Boolean
        Dim CurrMode2 As VoipDeviceInfo.DeviceEnums.DayNightModes
        Dim dayDialCodes As HashSet(Of String)
        Dim nightDialCodes As HashSet(Of String)

        ' The generic message is replaced by a specific one when a validation rule fails. It stays
        ' as it is only when an exception occurs.
        RetVal = True
        MsgShown = False
        ErrVal = "The Auto Destinations could not be validated."
        FirstErrCell = Nothing

        Try

            HuntRecs = New List(Of VoipDataAccess.DataItems.dbHuntGroup)

            dayDialCodes = New HashSet(Of String)
            nightDialCodes = New HashSet(Of String)

            ' An empty grid returns True with an empty HuntRecs list.
            If dgHuntGroups.Rows.Count > 0 Then

                For Each currRow As DataGridViewRow In dgHuntGroups.Rows
                    ' Each row is checked in two passes: pass 1 reads the day column and pass 2
                    ' reads the night column.
                    For CurrMode = 1 To 2
                        If CurrMode = 1 Then
                            CurrMode2 = VoipDeviceInfo.DeviceEnums.DayNightModes.DayMode
                            TempCell = currRow.Cells(colDay.Index)
                            ' An empty cell converts to Nothing, and Trim gives back an empty
                            ' string, which the blank check below skips.
                            CurrDial = Trim(CType(TempCell.Value, String))
                        Else
                            CurrMode2 = VoipDeviceInfo.DeviceEnums.DayNightModes.NightMode
                            TempCell = currRow.Cells(colNight.Index)
                            CurrDial = Trim(CType(TempCell.Value, String))
                        End If

                        If Not String.IsNullOrWhiteSpace(CurrDial) Then
                            If CurrDial = MainCode Then
                                RetVal = False
                                FirstErrCell = TempCell
                                ErrVal = "Auto Destination entries cannot match the main Dial Code."
                                ' Exit For leaves only the day/night loop; the check of RetVal
                                ' after that loop then ends the row loop.
                                Exit For
                            End If

                            ' The digit check runs before the length check. Both failures show the
                            ' same message, so "12a4" and "12" are reported alike.
                            If Not AllDigits(CurrDial) Then
                                RetVal = False
                                FirstErrCell = TempCell
                                ErrVal = "Auto Destination entries must be " & CStr(CURRENT_CODE_LENGTH) & " digits or left blank."
                                Exit For
                            End If

                            If CurrDial.Length <> CURRENT_CODE_LENGTH Then
                                RetVal = False
                                FirstErrCell = TempCell
                                ErrVal = "Auto Destination entries must be " & CStr(CURRENT_CODE_LENGTH) & " digits or left blank."
                                Exit For
                            End If

                            ' Day and night codes are tracked in separate sets, so one code may
                            ' appear in both columns.
                            If CurrMode = 1 Then
                                TempIdx = dayDialCodes.Count
                                IsDup = dayDialCodes.Contains(CurrDial)
                            Else
                                TempIdx = nightDialCodes.Count
                                IsDup = nightDialCodes.Contains(CurrDial)
                            End If

                            ' A repeated code within the same column is dropped without any error.
                            If Not IsDup Then
                                NewRec = New VoipDataAccess.DataItems.dbHuntGroup
                                NewRec.MacNum = m_MacNum
                                NewRec.ItemIndex = m_ChannelNum
                                NewRec.ItemMode = CurrMode2
                                NewRec.DialCode = CurrDial
                                ' HuntOrder is the count of distinct codes already kept for this
                                ' mode, so orders start at 0 and have no gaps. Example: day cells
                                ' "1001", "1002", "1001", "1003" give orders 0, 1 and 3 is not
                                ' used: the records are "1001"=0, "1002"=1, "1003"=2.
                                NewRec.HuntOrder = TempIdx

                                HuntRecs.Add(NewRec)

                                If CurrMode = 1 Then
                                    dayDialCodes.Add(CurrDial)
                                Else
                                    nightDialCodes.Add(CurrDial)
                                End If
                            End If
                        End If
                    Next

                    If Not RetVal Then
                        Exit For
                    End If
                Next

            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The message is shown here, in one place, for both rule failures and exceptions.
            ' MsgShown tells the caller not to show a second box.
            If Not RetVal Then
                MsgBox(ErrVal, MsgBoxStyle.Exclamation, "Invalid Data")
                MsgShown = True
                If Not FirstErrCell Is Nothing Then
                    ' When the failure came from a cell, that cell is selected and the grid gets
                    ' focus so the user lands on the bad entry.
                    FirstErrCell.Selected = True
                    dgHuntGroups.Focus()
                End If
            End If
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Shows or hides the VOX info icon and lays out chkVOX around it. It returns False if either
    ''' the database check or the layout step threw.
    ''' </summary>
    Private Function CheckVOXInfoState(ByVal DevType As Integer) As Boolean

        Dim RetVal As Boolean
        Dim UseVOX As Boolean
        Dim SeparationWidth As Integer

        UseVOX = False
        RetVal = True

        Try
            ' The icon is shown only for device types where VoxConflictPossible is True and the
            ' channel has an input set to AudioOnOff.
            If VoxConflictPossible(DevType) Then
                UseVOX = modVIPTool.dbAccess.Inputs_AnyForFunction(m_MacNum, m_ChannelNum, VoipDeviceInfo.DeviceEnums.InputFuncsStnd.AudioOnOff)
            End If
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        ' The layout runs in its own Try, so a failed database query still lays out the checkbox,
        ' without the icon.
        Try
            If UseVOX Then
                pbVOXInfo.Visible = True
                SeparationWidth = m_Scaler.ScaleWidthByCurrent(5)
                ' The checkbox shrinks by the same amount it moves right, so its right edge stays
                ' at m_CheckLeft1 plus the width of chkPreAnnounce. Example: with a preannounce
                ' width of 200, an icon 16 wide and a scaled gap of 5, chkVOX becomes 179 wide and
                ' starts 21 to the right of m_CheckLeft1.
                chkVOX.Width = chkPreAnnounce.Width - pbVOXInfo.Width - SeparationWidth
                chkVOX.Left = m_CheckLeft1 + pbVOXInfo.Width + SeparationWidth
            Else
                pbVOXInfo.Visible = False
                chkVOX.Width = chkPreAnnounce.Width
                chkVOX.Left = m_CheckLeft1
            End If
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Shows the hunt-group warning icon when the channel has a linked input, uses hunt groups, and
    ''' the grid holds more than one distinct day code or more than one distinct night code.
    ''' </summary>
    Private Sub CheckForHuntWarning()

        Dim CodeVal As String
        Dim IsWarning As Boolean
        Dim DayDialCodes As HashSet(Of String)
        Dim DayDialCodes2 As HashSet(Of String)

        IsWarning = False

        Try
            ' The first two conditions are joined with And, so both are always evaluated. The row
            ' count is checked only after both are True.
            If Me.m_HasLinkedInput And Me.m_UseHuntGroups AndAlso dgHuntGroups.Rows.Count > 0 Then

                DayDialCodes = New HashSet(Of String)
                DayDialCodes2 = New HashSet(Of String)

                For Each row As DataGridViewRow In dgHuntGroups.Rows
                    CodeVal = Trim(CType(row.Cells(colDay.Index).Value, String))
                    If Not String.IsNullOrWhiteSpace(CodeVal) Then
                        DayDialCodes.Add(CodeVal)
                    End If

                    CodeVal = Trim(CType(row.Cells(colNight.Index).Value, String))
                    If Not String.IsNullOrWhiteSpace(CodeVal) Then
                        DayDialCodes2.Add(CodeVal)
                    End If

                    ' The scan stops at the first row where either set reaches two distinct codes.
                    ' Repeats of the same code do not raise the warning.
                    If DayDialCodes.Count > 1 Or DayDialCodes2.Count > 1 Then
                        IsWarning = True
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The visibility is set in Finally, so an exception hides the icon unless the warning
            ' was already found.
            pbHuntGroup.Visible = IsWarning
        End Try

    End Sub

    ''' <summary>
    ''' Blanks every day and night cell in the hunt grid. It returns True only if at least one cell
    ''' held a non-blank value, so the caller can tell whether anything was actually cleared.
    ''' </summary>
    Private Function ClearHuntRows() As Boolean

        Dim RetVal As Boolean
        Dim oldIgnore As Boolean

        Try
            oldIgnore = m_IgnoreClicks
            ' Setting m_IgnoreClicks makes the handlers that check it treat these cell edits as
            ' programmatic rather than as user changes.
            m_IgnoreClicks = True

            For Each row As DataGridViewRow In dgHuntGroups.Rows
                If Not String.IsNullOrWhiteSpace(CType(row.Cells(colDay.Index).Value, String)) Then
                    row.Cells(colDay.Index).Value = ""
                    RetVal = True
                End If

                If Not String.IsNullOrWhiteSpace(CType(row.Cells(colNight.Index).Value, String)) Then
                    row.Cells(colNight.Index).Value = ""
                    RetVal = True
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' The previous value is restored rather than set to False, so a caller that had
            ' already set the flag keeps it set.
            m_IgnoreClicks = oldIgnore
        End Try

        Return RetVal

    End Function

End Class
