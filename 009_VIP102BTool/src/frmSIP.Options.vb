' Manages the SIP options form's field-to-field behaviour, its keystroke filters, and the fill and
' clamp helpers behind its combo boxes and server grid. Leaving the description or phone number
' box copies its value into the caller ID fields, but only while those fields still match the
' previous value. A set of feature gates combines the form's m_Has*, m_UseSIPTrunk and related
' flags to decide which options apply. Handlers that change controls from code set m_IgnoreClicks
' first, so the volume bars' ValueChanged handlers do not mark the form as changed.
Imports Nortavio.VoIP
Imports Nortavio.VoIP.WinTool.clsItemForStrList

Partial Friend Class frmSIP
    Inherits System.Windows.Forms.Form

#Region "Methods"

    ''' <summary>
    ''' Runs when the description box loses focus. m_LastDesc holds the description from the
    ''' previous pass, so the caller ID name can be compared with what it was last given
    ''' automatically.
    ''' </summary>
    Private Sub txtDesc_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.LostFocus
        'look at the description and update other fields if possible
        Try
            ' The caller ID name takes at most the first 15 characters, trimmed. For example,
            ' "Front Lobby Entrance" gives "Front Lobby Ent".
            Dim NewDesc As String = modUtility.FixStringForTool(txtDesc.Text)
            Dim CurCIDName As String = Trim(txtCIDName.Text)
            Dim NewCIDName As String = Trim(Mid(NewDesc, 1, 15))

            ' Nothing happens unless the cleaned text differs from the last seen description, so
            ' tabbing through an unchanged field leaves a hand-edited caller ID name alone.
            If NewDesc <> m_LastDesc Then
                'The device desc changed, so update the display
                txtDesc.Text = NewDesc

                Try
                    ' A manually typed caller ID name counts as changed when it no longer equals
                    ' the 15-character cut of the old description; in that case it is kept.
                    If AllowCallerID() Then
                        'Only change the CallerID information if the AllowCallerID()
                        'method returns True. If we're here then:
                        '  m_HasCallerID = True
                        '  m_HasAdvanced = False
                        '  m_UseSIPTrunk = False

                        If CurCIDName.Length = 0 Then
                            'If there is no CIDName currently, then
                            'set it to the device desc
                            txtCIDName.Text = NewCIDName

                        ElseIf StrComp(CurCIDName, Trim(Mid(m_LastDesc, 1, 15)), CompareMethod.Binary) = 0 Then
                            'If the CIDName has not been changed manually since
                            'the last time we came here, then update the CIDName
                            'automatically.
                            txtCIDName.Text = NewCIDName
                        End If

                    End If
                Catch ex As Exception

                Finally
                    'Update the last device description
                    m_LastDesc = NewDesc
                End Try
            End If
        Catch ex As Exception
            ' Any failure is only traced; the form keeps whatever text the boxes already hold.
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Keeps the caller ID number and name tracking the phone number while the user has not
    ''' overridden them. m_LastPhoneNum is the reference for "still following" and is updated in the
    ''' Finally block, even if an update throws.
    ''' </summary>
    Private Sub txtPhoneNumber_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPhoneNumber.LostFocus
        Try
            Dim NewPhoneNum, CurCIDNumber, CurCIDName, CheckCID As String
            ' Only a non-empty all-digit number counts as dialable. Anything else leaves the
            ' caller ID fields untouched, but it is still stored as the last phone number.
            Dim IsDTMF As Boolean = False
            NewPhoneNum = Trim(txtPhoneNumber.Text)
            CurCIDNumber = Trim(txtCIDNumber.Text)
            CurCIDName = Trim(txtCIDName.Text)
            'Make sure we have a valid phone number
            If NewPhoneNum.Length > 0 Then
                If modUtility.AllDigits(NewPhoneNum) Then
                    IsDTMF = True
                End If
            End If

            ' Compared without case folding. An unchanged number skips every update, so leaving
            ' the field without editing it never overwrites caller ID values.
            If NewPhoneNum <> m_LastPhoneNum Then
                Try
                    ' Uses And, not AndAlso, so AllowCallerID is evaluated even when IsDTMF is
                    ' False; that call has no side effects.
                    If (IsDTMF And AllowCallerID()) Then
                        'Only change the CallerID number if the AllowCallerID()
                        'method returns True. If we're here then:
                        '  m_HasCallerID = True
                        '  m_HasAdvanced = False
                        '  m_UseSIPTrunk = False

                        'The phone number is a valid DTMF string, let's update the Caller ID number
                        If NewPhoneNum.Length <= 10 Then
                            ' The number is copied only when the new value has at most 10 digits.
                            ' A longer number leaves the caller ID number as it was, though the
                            ' name can still take it below.
                            If CurCIDNumber.Length = 0 Then
                                'If there is no Caller ID currently, then
                                'set it to the new phone number
                                txtCIDNumber.Text = NewPhoneNum

                            ElseIf CurCIDNumber = m_LastPhoneNum _
                            Or m_LastPhoneNum.Length = 0 Then
                                'If the caller ID number still follows the phone number then
                                'update it automatically
                                txtCIDNumber.Text = NewPhoneNum
                            End If
                        End If

                        ' The name limit is 15 characters, matching the cut used for the
                        ' description.
                        If NewPhoneNum.Length <= 15 Then
                            If CurCIDName.Length > 0 Then
                                ' An empty name is filled from the description handler, not here.
                                If CurCIDName = m_LastPhoneNum Then
                                    'If the CIDName is the same as the last
                                    'phone number, then update the CIDName
                                    'automatically with this number
                                    txtCIDName.Text = NewPhoneNum

                                Else
                                    'If the CIDName is the same as the CID Number, then
                                    'check to see if the CIDNumber has been changed
                                    CheckCID = Trim(txtCIDNumber.Text)
                                    ' CheckCID re-reads the box after the block above may have
                                    ' changed it. Example: last number "", caller ID number "555",
                                    ' name "555", new number "200". The number becomes "200", so
                                    ' CheckCID differs from "555" and the name follows to "200".
                                    If CurCIDName = CurCIDNumber And CheckCID <> CurCIDNumber Then
                                        'The CIDValue was just changed, so update the
                                        'CIDName to the same value automatically
                                        txtCIDName.Text = NewPhoneNum
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception

                Finally
                    ' Stored in Finally so the next comparison uses this value even if an update
                    ' above threw.
                    m_LastPhoneNum = NewPhoneNum
                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' The helper may zero KeyAscii; a zero result rejects the key by marking it handled. The two
    ''' flags passed differ from the realm box's call.
    ''' </summary>
    Private Sub txtOutboundProxy_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOutboundProxy.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            modUtility.Allow_HostNameChars_Only(KeyAscii, True, False)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On any error the key is discarded rather than let through unchecked.
            e.Handled = True

        End Try
    End Sub

    Private Sub txtRealm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRealm.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' Same filter as the outbound proxy box, but with the third flag set to True.
            modUtility.Allow_HostNameChars_Only(KeyAscii, True, True)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True

        End Try
    End Sub

    ''' <summary>
    ''' Keys pass the general tool-string filter first; a space is then rejected on its own, even if
    ''' that filter allowed it.
    ''' </summary>
    Private Sub txtSecret_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSecret.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            modUtility.Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
                'Make sure the user doesn't use a SPACE in the password...
            ElseIf e.KeyChar = Chr(32) Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True

        End Try
    End Sub

    ''' <summary>
    ''' Shared digit-only filter for every numeric text box and the editable numeric combos. A key
    ''' the helper zeroes is swallowed, and so is any key whose check throws.
    ''' </summary>
    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCIDNumber.KeyPress, _
     txtOptionsTimer.KeyPress, txtPassCode.KeyPress, txtRTPAltPort.KeyPress, txtRTPAudioPort.KeyPress, txtRTPVideoPort.KeyPress, txtSIPPort.KeyPress, _
     txtOutboundPort.KeyPress, txtKeepAlive.KeyPress, cboRTPVideoPayload.KeyPress, cboRingTimeout.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            modUtility.Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True

        End Try
    End Sub

    ''' <summary>
    ''' Value changes made while m_IgnoreClicks is set, such as loads done from code, refresh the
    ''' label without marking the form changed.
    ''' </summary>
    Private Sub tbNightRingOffset_ValueChanged(sender As Object, e As EventArgs) Handles tbNightRingOffset.ValueChanged
        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbNightRingOffset, lblNightRingOffsetValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the night ring offset bar: mark changed unless suppressed, then refresh the
    ''' value label.
    ''' </summary>
    Private Sub tbSIPRecVol_ValueChanged(sender As Object, e As EventArgs) Handles tbSIPRecVol.ValueChanged
        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbSIPRecVol, lblSIPRecValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the transmit volume bar.
    ''' </summary>
    Private Sub tbSIPXmtVol_ValueChanged(sender As Object, e As EventArgs) Handles tbSIPXmtVol.ValueChanged
        Try
            If Not m_IgnoreClicks Then SetChangedState(True)
            SetVolumeLabel(tbSIPXmtVol, lblSIPXmtValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A right-button release opens the reset menu. The clicked bar is stored in the menu item's
    ''' Tag so mnuResetVolume_Click knows which bar to reset.
    ''' </summary>
    Private Sub VolumeBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbNightRingOffset.MouseUp, tbSIPRecVol.MouseUp, tbSIPXmtVol.MouseUp
        Try
            'Add capability to reset a volume control from the right button
            If e.Button = Windows.Forms.MouseButtons.Right Then
                'Add call to show the ResetControls MenuStrip.
                mnuResetVolume.Tag = Nothing

                ' Tag is cleared first, so a sender that is not a TrackBar leaves no bar for the
                ' reset to act on.
                If TypeOf sender Is TrackBar Then
                    Dim thisTB As TrackBar
                    thisTB = CType(sender, TrackBar)
                    mnuResetVolume.Tag = thisTB

                    ' The menu opens at the cursor's x position along the bar's bottom edge, so it
                    ' does not cover the bar.
                    VolumeContextMenu.Show(thisTB, New Point(e.X, thisTB.Height))
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the bar stored in Tag by VolumeBar_MouseUp. Writing Value fires that bar's
    ''' ValueChanged handler, which marks the form changed and updates the label.
    ''' </summary>
    Private Sub mnuResetVolume_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetVolume.Click
        Try
            'Reset a trackbar to it's default value
            If mnuResetVolume.Tag IsNot Nothing AndAlso TypeOf (mnuResetVolume.Tag) Is TrackBar Then
                Dim thisTB As TrackBar
                thisTB = CType(mnuResetVolume.Tag, TrackBar)
                Dim CorrectVol As Integer
                ' Chooses a per-bar reset value by control name; any other bar falls to Case Else.
                Select Case thisTB.Name
                    Case tbSIPRecVol.Name
                        CorrectVol = 0
                    Case tbSIPXmtVol.Name
                        CorrectVol = 0
                    Case tbNightRingOffset.Name
                        CorrectVol = 0
                    Case Else
                        CorrectVol = 0
                End Select
                ' The value is written only when it differs, so resetting a bar already at its
                ' reset value does not mark the form changed.
                If thisTB.Value <> CorrectVol Then
                    thisTB.Value = CorrectVol
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Tag is always cleared, so a later menu click cannot act on a bar from an earlier
            ' right-click.
            mnuResetVolume.Tag = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Clamps a call timer into CALL_TIMER_MIN..CALL_TIMER_MAX, the same bounds FillCallTimer uses
    ''' for the list.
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
    ''' Clamps an idle timeout into the range FillIdleTimeout lists.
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
    ''' Zero or negative means unset and becomes DEF_SIP_KEEP_ALIVE_TIMER, not the minimum. Positive
    ''' values are clamped into the MIN..MAX range.
    ''' </summary>
    Private Function AdjustKeepAliveTimer(ByVal value As Integer) As Integer
        If value <= 0 Then
            value = DEF_SIP_KEEP_ALIVE_TIMER
        ElseIf value < SIP_KEEP_ALIVE_TIMER_MIN Then
            value = SIP_KEEP_ALIVE_TIMER_MIN
        ElseIf value > SIP_KEEP_ALIVE_TIMER_MAX Then
            value = SIP_KEEP_ALIVE_TIMER_MAX
        End If
        Return value
    End Function

    ''' <summary>
    ''' Unlike the keep-alive timer, zero or negative stays 0 rather than being raised to
    ''' SIP_OPTIONS_TIMER_MIN, so 0 remains a separate value from the lowest allowed interval.
    ''' </summary>
    Private Function AdjustOptionsTimer(ByVal value As Integer) As Integer
        If value <= 0 Then
            value = 0
        ElseIf value < SIP_OPTIONS_TIMER_MIN Then
            value = SIP_OPTIONS_TIMER_MIN
        ElseIf value > SIP_OPTIONS_TIMER_MAX Then
            value = SIP_OPTIONS_TIMER_MAX
        End If
        Return value
    End Function

    ''' <summary>
    ''' Zero or negative maps to SIP_RING_TIMEOUT_NONE, matching the "None" entry FillRingTimeout
    ''' puts at the top of the list. Other values are clamped.
    ''' </summary>
    Private Function AdjustRingTimeout(ByVal value As Integer) As Integer
        If value <= 0 Then
            value = SIP_RING_TIMEOUT_NONE
        ElseIf value < SIP_RING_TIMEOUT_MIN Then
            value = SIP_RING_TIMEOUT_MIN
        ElseIf value > SIP_RING_TIMEOUT_MAX Then
            value = SIP_RING_TIMEOUT_MAX
        End If
        Return value
    End Function

    ''' <summary>
    ''' Plain clamp into the RTP video payload range, with no special case for zero.
    ''' </summary>
    Private Function AdjustRTPVideoPayload(ByVal value As Integer) As Integer
        If value < RTP_VIDEO_PAYLOAD_MIN Then
            value = RTP_VIDEO_PAYLOAD_MIN
        ElseIf value > RTP_VIDEO_PAYLOAD_MAX Then
            value = RTP_VIDEO_PAYLOAD_MAX
        End If
        Return value
    End Function

    ''' <summary>
    ''' Caller ID settings apply only when the feature exists, the advanced mode is off and SIP
    ''' trunk mode is off. The two LostFocus handlers depend on this before writing caller ID
    ''' fields.
    ''' </summary>
    Private Function AllowCallerID() As Boolean
        If m_HasCallerID = True _
        And m_HasAdvanced = False _
        And m_UseSIPTrunk = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Call priority ignores trunk mode and is gated only on the feature flag and advanced mode
    ''' being off.
    ''' </summary>
    Private Function AllowCallPriority() As Boolean
        If m_HasCallPriority = True _
        And m_HasAdvanced = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The Or means control timers are blocked only when advanced mode and trunk mode are both on;
    ''' either one alone still allows them.
    ''' </summary>
    Private Function AllowCtrlTimers() As Boolean
        If m_HasCtrlTimers = True _
        And (m_HasAdvanced = False Or m_UseSIPTrunk = False) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same combination as AllowCtrlTimers: busy settings are lost only when advanced and trunk
    ''' modes are both active.
    ''' </summary>
    Private Function AllowFwdBusy() As Boolean
        If m_HasBusyVals = True _
        And (m_HasAdvanced = False Or m_UseSIPTrunk = False) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Needs more than one SIP channel. With a single channel there is nothing to limit, so the
    ''' option stays off even when the feature exists.
    ''' </summary>
    Private Function AllowMaxCalls() As Boolean
        If m_HasMaxCalls = True _
        And m_UseSIPTrunk = False And m_NumSIPChannels > 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Base gate shared by the night ring group, offset and tone checks below.
    ''' </summary>
    Private Function AllowNightRingBasic() As Boolean
        If m_HasNightRingBasic = True _
        And m_HasAdvanced = False _
        And m_UseSIPTrunk = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' AndAlso skips the base check when the group feature is absent. The result is True only when
    ''' both hold.
    ''' </summary>
    Private Function AllowNightRingGroup() As Boolean
        If m_HasNightRingGroup = True _
        AndAlso AllowNightRingBasic() Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The offset needs both its own feature flag and the basic night ring conditions.
    ''' </summary>
    Private Function AllowNightRingOffset() As Boolean
        If m_HasNightRingOffset = True _
        AndAlso AllowNightRingBasic() Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The tone needs both its own feature flag and the basic night ring conditions.
    ''' </summary>
    Private Function AllowNightRingTone() As Boolean
        If m_HasNightRingTone = True _
        AndAlso AllowNightRingBasic() Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The only gate here that needs trunk mode on rather than off; it also requires
    ''' m_SecureSourceActive to be False.
    ''' </summary>
    Private Function AllowTrunkDialCode() As Boolean
        If m_HasTrunkDialCode = True _
        And m_HasAdvanced = False _
        And m_UseSIPTrunk = True _
        And m_SecureSourceActive = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same three conditions as caller ID, applied to the VIP channel feature flag.
    ''' </summary>
    Private Function AllowVIPChannels() As Boolean
        If m_HasVIPChannels = True _
        And m_HasAdvanced = False _
        And m_UseSIPTrunk = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Overload for callers other than the Apply button; passes False for FromApplyButton.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        Return ApplyChanges(False)
    End Function

    ''' <summary>
    ''' Wraps SaveData and shows one generic error message. The message is skipped when NeedsReload
    ''' is True, so a failed save that asks for a reload is not reported as a data error here.
    ''' </summary>
    Private Function ApplyChanges(ByVal FromApplyButton As Boolean) As Boolean
        Dim SendOK, NeedsReload As Boolean
        Try
            SendOK = SaveData(FromApplyButton, NeedsReload)
            If SendOK = False And NeedsReload = False Then
                MsgBox("The current settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            Return SendOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If SaveData itself throws, SendOK still holds its default False, so the caller sees
            ' a failed save without a message box.
            Return SendOK

        End Try
    End Function

    ''' <summary>
    ''' Blanks one grid row's server and resets both its ports to the defaults for the current
    ''' transport. Returns False if the row index is invalid or any cell write throws.
    ''' </summary>
    Private Function ClearServerRow(ByVal RowIndex As Integer) As Boolean
        Dim IgnoreClicks As Boolean
        Try
            'disable the control change events
            IgnoreClicks = m_IgnoreClicks
            ' The previous flag is saved and restored in Finally instead of forced to False, so a
            ' caller that already suppressed change events keeps them suppressed.
            m_IgnoreClicks = True

            Dim UseTLS As Boolean = TlsTransportActive()
            Dim thisRow As DataGridViewRow = dgServers.Rows(RowIndex)
            thisRow.Cells(colServer.Index).Value = ""
            ' The port column gets the default for the active transport and the alternate column
            ' gets the other one. Swapping the TLS state therefore swaps which default lands
            ' where.
            thisRow.Cells(colPort.Index).Value = GetDefaultProxyPort(UseTLS)
            thisRow.Cells(colAlt.Index).Value = GetDefaultProxyPort(Not UseTLS)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            'restore the control change events back to the original state
            m_IgnoreClicks = IgnoreClicks

        End Try
    End Function

    ''' <summary>
    ''' Resets server rows to a blank host and the default ports for the current transport. With
    ''' BackupOnly, rows whose Tag is True are skipped; CreateServerRows marks only the primary row
    ''' that way.
    ''' </summary>
    Private Function ClearServerRows(ByVal BackupOnly As Boolean) As Boolean
        Dim TmpVal As Integer
        Dim OldIgnoreClicks As Boolean
        Dim ServerDataChanged As Boolean
        Try
            'disable the control change events
            OldIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            Dim UseTLS As Boolean = TlsTransportActive()

            'loop through the server grid and reset the server values
            For Each thisRow As DataGridViewRow In dgServers.Rows
                ' Selects every row when BackupOnly is False, and only backup rows when it is
                ' True.
                If Not BackupOnly Or (BackupOnly And Not thisRow.Tag) Then
                    If StrComp(CStr(thisRow.Cells(colServer.Index).Value), String.Empty, CompareMethod.Binary) <> 0 Then
                        thisRow.Cells(colServer.Index).Value = String.Empty
                        ServerDataChanged = True
                    End If

                    Dim CurPort As String = CStr(thisRow.Cells(colPort.Index).Value)
                    TmpVal = GetDefaultProxyPort(UseTLS)
                    ' Cells may hold integers, so both sides are compared as strings. A cell
                    ' already equal to the default is not rewritten and does not count as a
                    ' change.
                    If StrComp(CurPort, TmpVal.ToString, CompareMethod.Binary) <> 0 Then
                        thisRow.Cells(colPort.Index).Value = TmpVal
                        ServerDataChanged = True
                    End If

                    Dim CurAlt As String = CStr(thisRow.Cells(colAlt.Index).Value)
                    TmpVal = GetDefaultProxyPort(Not UseTLS)
                    If StrComp(CurAlt, TmpVal.ToString, CompareMethod.Binary) <> 0 Then
                        thisRow.Cells(colAlt.Index).Value = TmpVal
                        ServerDataChanged = True
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            'restore the control change events back to the original state

            m_IgnoreClicks = OldIgnoreClicks

            ' Runs in Finally after m_IgnoreClicks is restored. Rows cleared before an exception
            ' still mark the form changed, but an unchanged grid does not.
            If ServerDataChanged Then SetChangedState(True)

        End Try
    End Function

    ''' <summary>
    ''' Builds a fixed four-row grid: one visible primary row with Tag True, then three hidden
    ''' backup rows with Tag False. The Tag is how ClearServerRows tells primary rows from backup
    ''' rows.
    ''' </summary>
    Private Function CreateServerRows() As Boolean
        Try
            dgServers.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing

            'do not wrap the header fields
            dgServers.RowHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
            ' The header width is scaled from a base of 100 to the current display scaling, so the
            ' "Primary" and "Backup n" labels fit without wrapping.
            dgServers.RowHeadersWidth = m_Scaler.ScaleWidthByCurrent(100)

            Dim thisRow As New DataGridViewRow

            'create 1 primary row
            thisRow.Tag = True
            thisRow.HeaderCell.Value = "Primary"
            thisRow.CreateCells(dgServers)
            thisRow.Cells(colServer.Index).Value = ""
            ' Starting ports are fixed literals, not taken from GetDefaultProxyPort.
            ' ClearServerRow and ClearServerRows later write the transport-aware defaults.
            thisRow.Cells(colPort.Index).Value = 5060
            thisRow.Cells(colAlt.Index).Value = 5061
            dgServers.Rows.Add(thisRow)

            Dim x As Integer
            'Add three backup rows.
            For x = 1 To 3
                thisRow = New DataGridViewRow
                thisRow.Tag = False
                ' Backup rows start hidden; other code decides when to show them.
                thisRow.Visible = False
                thisRow.HeaderCell.Value = "Backup " & x
                thisRow.CreateCells(dgServers)
                thisRow.Cells(colServer.Index).Value = ""
                thisRow.Cells(colPort.Index).Value = 5060
                thisRow.Cells(colAlt.Index).Value = 5061
                dgServers.Rows.Add(thisRow)
            Next

            ' Clearing the selection keeps the first cell from appearing selected when the form
            ' opens.
            dgServers.ClearSelection()

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each item pairs a SIP response code, used as the value, with its display text. Index 0 is
    ''' the empty entry, so the default selection means no code is chosen.
    ''' </summary>
    Private Function FillBusyMessage() As Boolean
        Try
            cboBusyMessage.BeginUpdate()
            cboBusyMessage.Items.Clear()

            'cboBusyMessage starts with an empty default entry
            cboBusyMessage.Items.Add(New clsItemForStrList("", ""))

            cboBusyMessage.Items.Add(New clsItemForStrList("300", "300 - Multiple Choices"))
            cboBusyMessage.Items.Add(New clsItemForStrList("301", "301 - Moved Permanently"))
            cboBusyMessage.Items.Add(New clsItemForStrList("305", "305 - Use Proxy"))
            cboBusyMessage.Items.Add(New clsItemForStrList("380", "380 - Alternative Service"))

            cboBusyMessage.Items.Add(New clsItemForStrList("400", "400 - Bad Request"))
            cboBusyMessage.Items.Add(New clsItemForStrList("401", "401 - Unauthorized"))
            cboBusyMessage.Items.Add(New clsItemForStrList("403", "403 - Forbidden"))
            cboBusyMessage.Items.Add(New clsItemForStrList("404", "404 - Not Found"))
            cboBusyMessage.Items.Add(New clsItemForStrList("405", "405 - Method Not Allowed"))
            cboBusyMessage.Items.Add(New clsItemForStrList("407", "407 - Proxy Authentication Required"))
            cboBusyMessage.Items.Add(New clsItemForStrList("408", "408 - Request Timeout"))
            cboBusyMessage.Items.Add(New clsItemForStrList("415", "415 - Unsupported Media Type"))
            cboBusyMessage.Items.Add(New clsItemForStrList("416", "416 - Unsupported URI Scheme"))
            cboBusyMessage.Items.Add(New clsItemForStrList("423", "423 - Interval Too Brief"))
            cboBusyMessage.Items.Add(New clsItemForStrList("480", "480 - Temporarily Unavailable"))
            cboBusyMessage.Items.Add(New clsItemForStrList("481", "481 - Call/Transaction Does Not Exist"))
            cboBusyMessage.Items.Add(New clsItemForStrList("486", "486 - Busy Here"))
            cboBusyMessage.Items.Add(New clsItemForStrList("487", "487 - Request Terminated"))

            cboBusyMessage.Items.Add(New clsItemForStrList("500", "500 - Server Internal Error"))
            cboBusyMessage.Items.Add(New clsItemForStrList("503", "503 - Service Unavailable"))

            cboBusyMessage.Items.Add(New clsItemForStrList("603", "603 - Decline"))
            cboBusyMessage.Items.Add(New clsItemForStrList("606", "606 - Not Acceptable"))

            ' Selecting the blank first entry leaves the busy response unset until the user or
            ' loaded data picks one.
            cboBusyMessage.SelectedIndex = 0

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' EndUpdate sits in Finally so the combo is repainted even if adding items throws.
            cboBusyMessage.EndUpdate()
        End Try
    End Function

    Private Function FillCallTimer() As Boolean
        Try
            Dim i As Integer

            cboCallTimer.BeginUpdate()
            cboCallTimer.Items.Clear()
            ' MaxLength is the digit count of the largest value. If the maximum were 600, typing
            ' is limited to 3 characters.
            cboCallTimer.MaxLength = Len(CStr(CALL_TIMER_MAX))

            'Time in seconds = Range From 0 To 600 Increment 15
            For i = CALL_TIMER_MIN To CALL_TIMER_MAX Step CALL_TIMER_STEP
                cboCallTimer.Items.Add(i)
            Next

            ' Implicit conversion sets the edit text to "0".
            cboCallTimer.Text = 0

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            cboCallTimer.EndUpdate()

        End Try
    End Function


    Private Function FillIdleTimeout() As Boolean
        Try
            Dim i As Integer

            cboIdleTimeout.BeginUpdate()
            cboIdleTimeout.Items.Clear()
            ' The typed length is capped at the digit count of IDLE_TIMEOUT_MAX.
            cboIdleTimeout.MaxLength = Len(CStr(IDLE_TIMEOUT_MAX))

            'Time in seconds = Range From 0 To 60 Increment 5
            For i = IDLE_TIMEOUT_MIN To IDLE_TIMEOUT_MAX Step IDLE_TIMEOUT_STEP
                cboIdleTimeout.Items.Add(i)
            Next

            ' Implicit conversion sets the edit text to "0".
            cboIdleTimeout.Text = 0

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            cboIdleTimeout.EndUpdate()

        End Try
    End Function

    ''' <summary>
    ''' Default fill: # and *, then digits 0-9, with no None entry.
    ''' </summary>
    Private Overloads Function FillForDTMF(ByVal cbo As ComboBox) As Boolean
        Return FillForDTMF(cbo, False, True, True, True)
    End Function

    ''' <summary>
    ''' Same as the default fill, but the caller decides whether digits are included.
    ''' FillListsForControl passes False to get only # and *.
    ''' </summary>
    Private Overloads Function FillForDTMF(ByVal cbo As ComboBox, ByVal AllowDigits As Boolean) As Boolean
        Return FillForDTMF(cbo, False, True, True, AllowDigits)
    End Function

    ''' <summary>
    ''' A null combo skips everything and returns Boolean's default, False. Items are added in a
    ''' fixed order: None, #, *, then 0-9, and index 0 is selected.
    ''' </summary>
    Private Overloads Function FillForDTMF(ByVal cbo As ComboBox, ByVal AllowNone As Boolean, ByVal AllowPound As Boolean, ByVal AllowStar As Boolean, ByVal AllowDigits As Boolean) As Boolean
        Dim ReturnState As Boolean
        Dim i As Integer

        If cbo IsNot Nothing Then
            Try
                ReturnState = True

                cbo.BeginUpdate()
                cbo.Items.Clear()

                'Add [ None ] if allowed
                If AllowNone Then cbo.Items.Add(New clsItemForStrList("", "None"))

                If AllowPound Then cbo.Items.Add(New clsItemForStrList("#", "#"))
                If AllowStar Then cbo.Items.Add(New clsItemForStrList("*", "*"))


                If AllowDigits Then
                    For i = 0 To 9
                        ' Each digit is passed as both value and display text; the Integer is
                        ' converted to the String the item's constructor takes.
                        cbo.Items.Add(New clsItemForStrList(i, i))
                    Next
                End If

                ' With every Allow flag False the list is empty, and setting SelectedIndex to 0
                ' would throw, so it is skipped.
                If cbo.Items.Count > 0 Then
                    cbo.SelectedIndex = 0
                End If
                Return ReturnState

            Catch ex As Exception
                ReturnState = False
                Trace.WriteLine(ex.ToString)
                Return ReturnState

            Finally
                cbo.EndUpdate()

            End Try
        End If
    End Function

    ''' <summary>
    ''' Fills consecutive integers from MinValue to MaxValue inclusive; 5 to 20 gives 16 items. A
    ''' null combo or a reversed range returns False without touching the combo.
    ''' </summary>
    Private Function FillForNumeric(ByVal cbo As ComboBox, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Boolean
        Dim ReturnState As Boolean
        Dim i As Integer

        ' Uses And, so the range test is also evaluated when cbo is Nothing; it only compares
        ' integers and cannot fail.
        If cbo IsNot Nothing And (MinValue <= MaxValue) Then
            Try
                ReturnState = True
                cbo.BeginUpdate()
                cbo.Items.Clear()

                For i = MinValue To MaxValue
                    cbo.Items.Add(i)
                Next

                If cbo.Items.Count > 0 Then
                    cbo.SelectedIndex = 0
                End If

                Return ReturnState

            Catch ex As Exception
                ReturnState = False
                Trace.WriteLine(ex.ToString)
                Return ReturnState

            Finally
                cbo.EndUpdate()

            End Try
        End If
    End Function

    ''' <summary>
    ''' Every list is filled even after one fails; ReturnState records any failure.
    ''' m_ControlListsFilled becomes True only when all nine fills succeed.
    ''' </summary>
    Private Function FillListsForControl() As Boolean
        Dim ReturnState As Boolean
        Try
            ReturnState = True

            ' Only the start key can be None; the key selectors below carry digits only.
            If Not FillForDTMF(cboStartKey, True, True, True, True) Then ReturnState = False
            If Not FillForDTMF(cboRelayKey, False, False, False, True) Then ReturnState = False
            ' Activate and deactivate codes get # and * only, through the two-argument overload.
            If Not FillForDTMF(cboRelayActivate, False) Then ReturnState = False
            If Not FillForDTMF(cboRelayDeactivate, False) Then ReturnState = False
            If Not FillForDTMF(cboSwitchKey, False, False, False, True) Then ReturnState = False
            If Not FillForDTMF(cboSwitchActivate, False) Then ReturnState = False
            If Not FillForDTMF(cboSwitchDeactivate, False) Then ReturnState = False

            ' The first-key timeout may be 0, while the inter-key timeout starts at 5.
            If Not FillForNumeric(cboFirstKeyTimeout, 0, 60) Then ReturnState = False
            If Not FillForNumeric(cboInterKeyTimeout, 5, 20) Then ReturnState = False

            Return ReturnState
        Catch ex As Exception
            ReturnState = False
            Trace.WriteLine(ex.ToString)
            Return ReturnState
        Finally
            If ReturnState = True Then
                ' Set in Finally, so a thrown exception, which leaves ReturnState False, never
                ' marks the lists as filled.
                m_ControlListsFilled = True
            End If

        End Try
    End Function

    ''' <summary>
    ''' The function name serves as the result variable: True is set up front and changed to False
    ''' only if something throws.
    ''' </summary>
    Private Function FillRingTimeout() As Boolean
        Dim i As Integer
        Try
            FillRingTimeout = True
            cboRingTimeout.BeginUpdate()
            cboRingTimeout.Items.Clear()
            ' "None" sits at index 0, ahead of the numbers, so the item index and the timeout in
            ' seconds differ by the offset this entry adds.
            cboRingTimeout.Items.Add("None")
            cboRingTimeout.MaxLength = CStr(SIP_RING_TIMEOUT_MAX).Length

            'Time in seconds = Range From 5 To 120 Increment 1
            For i = SIP_RING_TIMEOUT_MIN To SIP_RING_TIMEOUT_MAX
                cboRingTimeout.Items.Add(i)
            Next

            ' The initial selection is made after all items exist and before EndUpdate runs.
            SelectRingTimeout(0)

        Catch ex As Exception
            FillRingTimeout = False
            Trace.WriteLine(ex.ToString)

        Finally
            ' EndUpdate is in Finally so the earlier BeginUpdate is always balanced.
            cboRingTimeout.EndUpdate()

        End Try
    End Function

#End Region

End Class
