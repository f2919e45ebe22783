' Handlers and helpers for the time settings form: change tracking, input filtering and filling
' the clock, colour, daylight-saving and UTC offset lists. Control events call
' SetChangedState(True) unless m_IgnoreClicks is set, so code that fills or resets controls sets
' that flag first and restores its earlier value afterwards. Pressing a key in the time server
' text box or the grid's server column runs the character through an IP-only or host-name filter,
' chosen by ServerIPOnly. The clock format list acts as a single-choice list: a selected row gets
' checked, every other checked row is unchecked, and the checked row is coloured green.
' ApplyChanges hands saving to SaveData and reports a failure only when it was not cancelled.
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipShell

Partial Friend Class frmTime
    Inherits System.Windows.Forms.Form

    '
    'Processing Events
    '
    Private Sub lvClockFormat_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvClockFormat.ItemChecked
        ' Unchecking the other items raises this event again for each of them; on those nested
        ' calls e.Item.Checked is False, so they only mark the form changed and reset colours.
        Try
            'Limit selection to one item.

            If Not m_IgnoreClicks Then
                ' Single-choice enforcement runs only for user actions; while m_IgnoreClicks is
                ' set, several items may be checked by code, but they are still recoloured below.
                SetChangedState(True)

                'Uncheck all other items if this item is checked
                If e.Item.Checked AndAlso lvClockFormat.Items.Count > 0 Then
                    For Index = 0 To lvClockFormat.Items.Count - 1
                        If Index <> e.Item.Index AndAlso lvClockFormat.Items(Index).Checked Then
                            lvClockFormat.Items(Index).Checked = False
                        End If
                    Next
                End If
            End If

            'Format item
            If e.Item.Checked Then
                ' Colouring runs on every check change, even with m_IgnoreClicks set, so items
                ' checked or unchecked by code keep the right colours.
                e.Item.BackColor = Color.LightGreen
                e.Item.ForeColor = Color.Black
            Else
                e.Item.BackColor = SystemColors.Window
                e.Item.ForeColor = SystemColors.WindowText
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub lvClockFormat_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvClockFormat.ItemSelectionChanged
        ' Clicking a row selects it, which checks it here; the ItemChecked handler then unchecks
        ' the rest. A row can still be unchecked through its check box, which can leave no format
        ' checked.
        Try
            'Check item, which will be resolved by the checked event
            If e.IsSelected Then
                e.Item.Checked = True
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub lvClockFormat_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lvClockFormat.SelectedIndexChanged
        Try
            ' Clears the selection right after it changes, so the check and the green colours are
            ' the only mark of the choice, and clicking the same row again raises a fresh
            ' selection event.
            lvClockFormat.SelectedItems.Clear()

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub

    Private Sub pbPosixWarn_Click(sender As Object, e As EventArgs) Handles pbPosixWarn.Click
        Try
            Dim strToolTip As String

            ' Shows the warning icon's tooltip on click as well as on hover. Nothing is shown
            ' while no warning text is set.
            strToolTip = ToolTip1.GetToolTip(pbPosixWarn)

            If Not String.IsNullOrWhiteSpace(strToolTip) Then
                ToolTip1.Show(strToolTip, pbPosixWarn)
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub pbServerWarn_Click(sender As Object, e As EventArgs) Handles pbServerWarn.Click
        Try
            Dim strToolTip As String

            ' Same on-click tooltip display as the POSIX warning icon, for the time server
            ' warning.
            strToolTip = ToolTip1.GetToolTip(pbServerWarn)

            If Not String.IsNullOrWhiteSpace(strToolTip) Then
                ToolTip1.Show(strToolTip, pbServerWarn)
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub

    Private Sub SetInfoChanged(sender As Object, e As System.EventArgs) Handles cboMinsOffset.SelectedIndexChanged, chkDST.CheckedChanged, cboHoursOffset.SelectedIndexChanged, cboBoxTimeZone.SelectedIndexChanged, _
             chkFmt24Hour.CheckedChanged, dtp1.ValueChanged, dpNTPErrorRate.DurationChanged, dpNTPRate.DurationChanged, cboClockColor.SelectedIndexChanged, chkDaytimeDaemon.CheckedChanged, _
             chkNTPDaemon.CheckedChanged, dpRS485Interval.DurationChanged, dpBCDInterval.DurationChanged, cboNTPSynchInt.SelectedIndexChanged, dtpStopTime.ValueChanged, cboStopMonth.SelectedIndexChanged, _
             cboStopDay.SelectedIndexChanged, cboStopWeek.SelectedIndexChanged, dtpStartTime.ValueChanged, cboStartMonth.SelectedIndexChanged, cboStartDay.SelectedIndexChanged, cboStartWeek.SelectedIndexChanged
        ' One shared handler for every plain setting control. Filling a combo or setting a value
        ' in code also raises these events, so fill code must set m_IgnoreClicks to keep the form
        ' from being marked changed.
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub

    Private Sub ServerBoxKeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtTimeServer.KeyPress
        Try
            Dim intChar As Integer

            ' The filter call works on the character code; a code left at zero after the call
            ' means the key is rejected. Unlike the grid cell handler, control keys are passed to
            ' the filter here as well.
            intChar = AscW(e.KeyChar)
            If ServerIPOnly Then
                Call Allow_IPDigits_Only(intChar)
            Else
                Call Allow_HostNameChars_Only(intChar, True, False)
            End If

            If intChar = 0 Then
                e.Handled = True
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            ' If the filter throws, the key is discarded, not let through.
            e.Handled = True
        End Try
    End Sub
    Private Sub txtPosix_TextChanged(sender As Object, e As System.EventArgs) Handles txtPosix.TextChanged
        Try
            If Not m_IgnoreClicks Then
                Call SetChangedState(True)
                ' Text edits also refresh the POSIX warning state through SetupRefreshPosix.
                Call SetupRefreshPosix()
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub txtTimeServer_TextChanged(sender As Object, e As System.EventArgs) Handles txtTimeServer.TextChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                ' After each user edit the server warning is rebuilt from the current text.
                Call SetupServerWarning()
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub

    Private Sub dgServers_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgServers.CellBeginEdit
        Try
            ' Detaches the key filter from the last editing control before a new cell edit starts.
            ClearEditControl()

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub dgServers_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgServers.CellValueChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                ' A committed server cell value updates the server warning, just as typing in the
                ' time server text box does.
                Call SetupServerWarning()
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub dgServers_CurrentCellDirtyStateChanged(sender As Object, e As System.EventArgs) Handles dgServers.CurrentCellDirtyStateChanged
        Try
            If Not m_IgnoreClicks Then
                ' Marks the form changed as soon as a cell is edited, before the value is
                ' committed.
                SetChangedState(True)
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub dgServers_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgServers.EditingControlShowing
        Try
            Dim objCell As DataGridViewCell

            ' DataGridView reuses its editing controls between cells, so the old handler must be
            ' removed first; otherwise handlers would stack up or keep filtering keys in other
            ' columns.
            ClearEditControl()
            m_EditCtrl = e.Control

            objCell = dgServers.CurrentCell
            If Not (objCell Is Nothing) Then
                ' Only the server column gets the character filter; other columns take any input.
                If objCell.ColumnIndex = colServer.Index Then
                    'Control specific events
                    AddHandler m_EditCtrl.KeyPress, AddressOf ServerCellKeyPress
                End If
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub dgServers_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles dgServers.KeyDown
        Try
            If e.KeyCode = Keys.Delete Then
                Dim strData As String
                Dim objCell As DataGridViewCell

                If dgServers.SelectedCells.Count > 0 Then
                    'Delete cell value
                    objCell = dgServers.SelectedCells(0)
                    ' The Delete key clears the first selected cell, but only in the server column
                    ' and only when the cell holds non-blank text; setting the value raises
                    ' CellValueChanged, which marks the change.
                    strData = objCell.Value
                    If objCell.ColumnIndex = colServer.Index Then
                        If Not String.IsNullOrWhiteSpace(strData) Then
                            objCell.Value = Nothing
                        End If
                    End If
                End If
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub
    Private Sub dgServers_LostFocus(sender As Object, e As System.EventArgs) Handles dgServers.LostFocus
        Try
            ' Clears the grid highlight when focus leaves so no cell looks selected while another
            ' control is in use.
            dgServers.ClearSelection()

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub

    '
    'Local Procedures
    '
    Private Sub ClearEditControl()
        Try
            If Not (m_EditCtrl Is Nothing) Then
                ' Uses the same handler reference that EditingControlShowing added, so the detach
                ' matches the attach.
                RemoveHandler m_EditCtrl.KeyPress, AddressOf ServerCellKeyPress
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        Finally
            ' The reference is dropped in Finally, so a failed detach still leaves no control
            ' tracked.
            m_EditCtrl = Nothing
        End Try
    End Sub
    Private Sub ServerCellKeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Dim intChar As Integer

            ' Control characters such as backspace skip the filter so normal editing keys keep
            ' working in the cell.
            If Not (Char.IsControl(e.KeyChar)) Then
                intChar = AscW(e.KeyChar)
                If ServerIPOnly Then
                    Call Allow_IPDigits_Only(intChar)
                Else
                    Call Allow_HostNameChars_Only(intChar, True, False)
                End If

                ' A zero code after the filter rejects the key, as in the time server text box.
                If intChar = 0 Then
                    e.Handled = True
                End If
            End If

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub


    '
    'Common Storage Procedures
    '
    Private Function ApplyChanges() As Boolean
        Dim fOK As Boolean
        Dim fCancel As Boolean

        Try
            ' SaveData reports cancellation through fCancel. A cancelled save returns False with
            ' no message; only a failure that was not cancelled shows the error box.
            fOK = SaveData(fCancel)
            If Not fOK And Not fCancel Then
                MsgBox("Modified Time settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            ApplyChanges = fOK

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            ' On an exception the result is whatever SaveData had returned, False if the call
            ' itself threw.
            ApplyChanges = fOK
        End Try
    End Function


    Private Function BuildClockFormatKey(ClockFormat As DeviceEnums.ClockFormats) As String
        ' Key is CLOCK_PREFIX followed by the format's integer value, without padding; format 7
        ' gives CLOCK_PREFIX & "7".
        Return CLOCK_PREFIX & CInt(ClockFormat).ToString
    End Function
    Private Function BuildClockImageKey(ClockFormat As DeviceEnums.ClockFormats) As String
        Dim intIndex As Integer
        Dim strImageKey As String = ""

        ' Image keys are zero-padded to two digits: format 7 gives "ClockFormat07", format 12
        ' gives "ClockFormat12". A negative value gives an empty key, so no image is shown.
        intIndex = ClockFormat

        If intIndex >= 0 Then
            If intIndex < 10 Then
                strImageKey = String.Format("ClockFormat0{0}", intIndex)
            Else
                strImageKey = String.Format("ClockFormat{0}", intIndex)
            End If
        End If

        Return strImageKey
    End Function
    '
    'Fill Non-Hardware Related Lists
    '
    Private Sub ClearAllClockFormat()
        Dim item As ListViewItem
        Dim fWasIgnoring As Boolean

        Try
            ' The earlier flag value is kept so a caller that already suppresses change tracking
            ' stays suppressed after this returns.
            fWasIgnoring = m_IgnoreClicks

            m_IgnoreClicks = True

            For Each item In lvClockFormat.Items
                ' Each uncheck still raises ItemChecked, which restores the default colours; with
                ' the flag set the form is not marked changed.
                If item.Checked Then item.Checked = False
            Next

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        Finally
            m_IgnoreClicks = fWasIgnoring
        End Try
    End Sub
    Private Sub ClearServersGrid()
        Try
            For Each objRow As DataGridViewRow In dgServers.Rows
                ' Only the server column is blanked; the rows stay in place.
                objRow.Cells(Me.colServer.Index).Value = Nothing
            Next

            ' Clears the selection so no blank cell stays highlighted.
            dgServers.ClearSelection()
        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
        End Try
    End Sub

    Private Function FillClockColor(AvailColors As HashSet(Of Integer)) As Boolean
        Dim fAllOK As Boolean
        Dim arrAvailColors As Array
        Dim strColor As String
        Dim intNextColor As DeviceEnums.SignColors

        Try
            fAllOK = True
            ' The combo is emptied first; a null or empty colour set leaves it empty and still
            ' returns True.
            Me.cboClockColor.Items.Clear()

            If Not (AvailColors Is Nothing) AndAlso AvailColors.Count > 0 Then
                ' Colours are added in the enum's declared order, not the order of the set, and
                ' only those the set contains.
                arrAvailColors = [Enum].GetValues(GetType(DeviceEnums.SignColors))
                If arrAvailColors.Length = 0 Then
                    'Should not be possible
                    fAllOK = False
                Else
                    'Fill Color Combo
                    For Each intNextColor In arrAvailColors
                        If AvailColors.Contains(intNextColor) Then
                            strColor = [Enum].GetName(GetType(DeviceEnums.SignColors), intNextColor)
                            If Not String.IsNullOrWhiteSpace(strColor) Then
                                ' Each entry keeps the enum value with its enum name as the
                                ' display text.
                                Me.cboClockColor.Items.Add(New clsItemForList(intNextColor, strColor))
                            End If
                        End If
                    Next
                End If
            End If

            FillClockColor = fAllOK

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            Return False
        End Try
    End Function
    Private Function FillClockFormat(ClockStyle As DeviceEnums.ClockStyles,
                                     Optional CheckedFormat As DeviceEnums.ClockFormats = CType(-1, DeviceEnums.ClockFormats)) As Boolean
        Dim fAllOK As Boolean
        Dim objListItem As ListViewItem

        Try
            fAllOK = True

            ' The tracker list is rebuilt from m_ClockInfo on each call; the result turns False if
            ' any item fails to add or throws, but the remaining formats are still processed.
            m_ListTracker.ClearList()

            If m_ClockInfo IsNot Nothing Then
                For Each objInfo As ClockFormatInfo In m_ClockInfo
                    Try
                        ' Style 0 means no style filter: every supported format is listed.
                        ' Otherwise only formats of the given style are listed.
                        If objInfo.IsSupported AndAlso (ClockStyle = 0 Or ClockStyle = objInfo.ClockStyle) Then
                            ' Formats without a description are skipped, since the description is
                            ' the item's text.
                            If Not String.IsNullOrWhiteSpace(objInfo.Description) Then
                                objListItem = New ListViewItem(objInfo.Description)
                                ' The Tag holds the format value so a checked item can be mapped
                                ' back to its ClockFormat.
                                objListItem.Tag = objInfo.ClockFormat
                                objListItem.Name = BuildClockFormatKey(objInfo.ClockFormat)
                                objListItem.ImageKey = BuildClockImageKey(objInfo.ClockFormat)
                                ' The test is greater than zero, so the default of -1, and also 0,
                                ' leave every item unchecked.
                                If CheckedFormat > 0 AndAlso objInfo.ClockFormat = CheckedFormat Then
                                    objListItem.Checked = True
                                End If

                                If Not m_ListTracker.AddItem(objListItem) Then
                                    fAllOK = False
                                End If
                            End If
                        End If
                    Catch expException As Exception
                        fAllOK = False
                        Trace.WriteLine(expException.ToString)
                    End Try
                Next
            End If

            Return fAllOK

        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            Return False
        Finally
            ' Set in Finally, so the show-all state follows the requested style even if filling
            ' failed.
            m_ShowAllClocks = (ClockStyle = 0)
        End Try
    End Function
    Private Function FillClockStyles(ValidStyles As HashSet(Of DeviceEnums.ClockStyles)) As Boolean
        Dim intIndex As Integer
        Dim strStyle As String
        Dim intPosition As Integer
        Dim intActivePosition As Integer
        Dim fWasIgnoring As Boolean
        Dim ClockStyle As DeviceEnums.ClockStyles
        Dim ActiveStyle As DeviceEnums.ClockStyles
        Dim fAllOK As Boolean

        Try
            fAllOK = True

            'Save
            fWasIgnoring = m_IgnoreClicks
            ' The flag stays set while the combo is rebuilt and its selection is set, so these
            ' programmatic changes are not treated as user edits.
            m_IgnoreClicks = True

            ' The current style is read before the combo is cleared so it can be selected again
            ' after the rebuild.
            ActiveStyle = GetActiveClockStyle()

            Me.cboClockStyle.BeginUpdate()
            Me.cboClockStyle.Items.Clear()
            ' "All Styles" (value 0) is always the first item and is selected when the active
            ' style is not offered again.
            intActivePosition = Me.cboClockStyle.Items.Add(New clsItemForList(0, "All Styles"))

            If Not (ValidStyles Is Nothing) Then
                For intIndex = 1 To 4
                    Select Case intIndex
                        Case 1
                            strStyle = "Standard"
                            ClockStyle = DeviceEnums.ClockStyles.Standard

                        Case 2
                            strStyle = "24 Hour"
                            ClockStyle = DeviceEnums.ClockStyles.TwentyFour

                        Case 3
                            strStyle = "Military"
                            ClockStyle = DeviceEnums.ClockStyles.Military

                        Case 4
                            strStyle = "Other"
                            ClockStyle = DeviceEnums.ClockStyles.Other

                        Case Else
                            strStyle = ""
                            ClockStyle = 0
                    End Select

                    ' Each fixed style is listed only if ValidStyles contains it. A null set
                    ' leaves only "All Styles".
                    If Not String.IsNullOrWhiteSpace(strStyle) AndAlso ValidStyles.Contains(ClockStyle) Then
                        intPosition = Me.cboClockStyle.Items.Add(New clsItemForList(ClockStyle, strStyle))
                        If ActiveStyle = ClockStyle Then
                            intActivePosition = intPosition
                        End If
                    End If
                Next
            End If

        Catch expException As Exception
            fAllOK = False
            Trace.WriteLine(expException.ToString)
        Finally
            ' Finally makes sure EndUpdate runs, a selection is made and the flag is restored even
            ' if filling threw.
            Me.cboClockStyle.EndUpdate()

            If Me.cboClockStyle.Items.Count > 0 Then
                ' Guards against a position outside the list before it is selected.
                If intActivePosition >= 0 And intActivePosition < Me.cboClockStyle.Items.Count Then
                    Me.cboClockStyle.SelectedIndex = intActivePosition
                End If
            End If

            'Restore
            m_IgnoreClicks = fWasIgnoring
        End Try

        FillClockStyles = fAllOK
    End Function

    Private Function FillDstDays() As Boolean
        Dim intDate As Integer
        Dim strDate As String

        Try
            'Local
            Me.cboStartDay.BeginUpdate()
            Me.cboStopDay.BeginUpdate()

            Me.cboStartDay.Items.Clear()
            Me.cboStopDay.Items.Clear()

            ' DayOfWeek runs from Sunday (0) to Saturday (6), so each item's value is that day
            ' number and its text is the English day name.
            For intDate = System.DayOfWeek.Sunday To System.DayOfWeek.Saturday
                strDate = [Enum].GetName(GetType(System.DayOfWeek), intDate)
                Me.cboStartDay.Items.Add(New clsItemForList(intDate, strDate))
                Me.cboStopDay.Items.Add(New clsItemForList(intDate, strDate))
            Next

            ' Both combos start on Sunday. Setting SelectedIndex raises SelectedIndexChanged,
            ' which SetInfoChanged handles, so the caller must set m_IgnoreClicks to avoid marking
            ' the form changed.
            Me.cboStartDay.SelectedIndex = 0
            Me.cboStopDay.SelectedIndex = 0

            FillDstDays = True
        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            Return False
        Finally
            ' EndUpdate runs in Finally so the combos repaint even when filling fails.
            Me.cboStartDay.EndUpdate()
            Me.cboStopDay.EndUpdate()
        End Try
    End Function
    Private Function FillDstMonths() As Boolean
        Dim intMonth As Integer
        Dim strMonth As String

        Try
            'Local
            Me.cboStartMonth.BeginUpdate()
            Me.cboStopMonth.BeginUpdate()

            Me.cboStartMonth.Items.Clear()
            Me.cboStopMonth.Items.Clear()

            ' Items take the MonthsOfYear values from January to December, with each enum name as
            ' text; both combos start on January.
            For intMonth = MonthsOfYear.January To MonthsOfYear.December
                strMonth = [Enum].GetName(GetType(MonthsOfYear), intMonth)
                Me.cboStartMonth.Items.Add(New clsItemForList(intMonth, strMonth))
                Me.cboStopMonth.Items.Add(New clsItemForList(intMonth, strMonth))
            Next

            Me.cboStartMonth.SelectedIndex = 0
            Me.cboStopMonth.SelectedIndex = 0

            FillDstMonths = True
        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            Return False
        Finally
            Me.cboStartMonth.EndUpdate()
            Me.cboStopMonth.EndUpdate()
        End Try
    End Function
    Private Function FillDstWeeks() As Boolean
        Dim intType As Integer
        Dim strName As String
        Dim cboWeek As ComboBox

        Try
            ' The same five entries go into the start and stop week combos, one pass for each.
            For intType = 1 To 2
                If intType = 1 Then
                    cboWeek = cboStartWeek
                Else
                    cboWeek = cboStopWeek
                End If

                cboWeek.BeginUpdate()
                cboWeek.Items.Clear()

                strName = "1st"
                cboWeek.Items.Add(New clsItemForList(1, strName))
                strName = "2nd"
                cboWeek.Items.Add(New clsItemForList(2, strName))
                strName = "3rd"
                cboWeek.Items.Add(New clsItemForList(3, strName))
                strName = "4th"
                cboWeek.Items.Add(New clsItemForList(4, strName))
                strName = "Last"
                ' Value 5 stands for the last occurrence of the day in the month, after the 1st to
                ' 4th entries.
                cboWeek.Items.Add(New clsItemForList(5, strName))

                ' Both combos start on "1st"; as with the other lists, this raises
                ' SelectedIndexChanged.
                cboWeek.SelectedIndex = 0

                cboWeek.EndUpdate()
            Next

            FillDstWeeks = True
        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            Return False
        End Try
    End Function
    Private Function FillHoursOffset() As Boolean
        Dim intHour As Integer
        Dim strDesc As String
        Dim strZone As String
        Dim intIndex As Integer

        Try
            ' m_MissingOffset is reset to -1 each time the list is rebuilt.
            m_MissingOffset = -1
            Me.cboHoursOffset.Items.Clear()

            ' Whole-hour offsets from +14 down to -12 give 27 items, listed from east to west.
            For intHour = 14 To -12 Step -1
                ' The hour is given in minutes: -5 hours becomes FormatTimeOffset(-300), shown as
                ' "( UTC " & text & " )" plus any zone name GetTimeZoneDesc returns.
                strDesc = FormatTimeOffset(intHour * 60)

                strDesc = "( UTC " & strDesc & " )"
                strZone = DeviceInfo.GetTimeZoneDesc(intHour)
                If Len(strZone) > 0 Then
                    strDesc = strDesc & " : " & strZone
                End If

                'Add to combobox
                intIndex = Me.cboHoursOffset.Items.Add(New clsItemForList(intHour, strDesc))
                ' UTC+0 becomes the default selection; this raises SelectedIndexChanged while
                ' later items are still being added.
                If intHour = 0 Then
                    'Set new default position
                    Me.cboHoursOffset.SelectedIndex = intIndex
                End If
            Next intHour

            FillHoursOffset = True
        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            Return False
        End Try
    End Function
    Private Function FillMinsOffset() As Boolean
        Dim intMin As Integer
        Dim strOffset As String
        Dim intIndex As Integer

        Try
            Me.cboMinsOffset.Items.Clear()
            ' Minute adjustments from +59 down to -59 give 119 items.
            For intMin = 59 To -59 Step -1
                If intMin > 0 Then
                    ' Only positive values get a "+" sign; zero shows as "0", and negative values
                    ' already carry "-" from CStr.
                    strOffset = "+" & CStr(intMin)
                Else
                    strOffset = CStr(intMin)
                End If

                intIndex = Me.cboMinsOffset.Items.Add(New clsItemForList(intMin, strOffset))
                ' Zero minutes is the default selection, so the hour offset applies alone until a
                ' minute value is picked.
                If intMin = 0 Then
                    Me.cboMinsOffset.SelectedIndex = intIndex
                End If
            Next intMin

            FillMinsOffset = True
        Catch expException As Exception
            Trace.WriteLine(expException.ToString)
            Return False
        End Try
    End Function

End Class
