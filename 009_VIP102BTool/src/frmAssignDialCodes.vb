' Lists every valid device channel with its current dial code and lets the user check channels and
' assign them new, consecutive or first-free dial codes. The start button validates the first code
' and method, copies each checked row into an AssignCodeItem, and runs AssignDialCodes on a
' background thread through a delegate's BeginInvoke. AssignComplete runs when that work ends. The
' worker draws candidate codes from the shared counter m_CodeCounter via GetNextDialCode and
' commits one database transaction per channel inside one multi-part transaction. It posts row and
' message updates back to the form through the Update* methods, which marshal onto the UI thread.
' The flags m_AreAssigning and m_StopPressed tie the UI state to the worker: SetEnvironmentStart,
' SetEnvironmentStop and SetEnvironmentNormal must run in that order for each run.
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Imports Nortavio.Common.Utility
Imports VoipDataAccess.DataItems

Friend Class frmAssignDialCodes
    Inherits Form

#Region " Data Definitions "

    ''' <summary>
    ''' Subitem indexes of each list row; FillList adds subitems in exactly this order, and
    ''' cmdAssign_Click, cmdAllBlank_Click and the Update* methods read them back by these indexes,
    ''' so the two must change together.
    ''' </summary>
    Private Const BoxCol As Integer = 0
    Private Const ChanCol As Integer = 1
    Private Const CIDCol As Integer = 2
    Private Const CodeCol As Integer = 3
    Private Const MacCol As Integer = 4
    Private Const TypeCol As Integer = 5
    Private Const VersCol As Integer = 6
    Private Const CIDFlagCol As Integer = 7

    ''' <summary>
    ''' Both fonts are built from the list's own font in the load handler; the bold one marks codes
    ''' produced or failed by the last run, and the regular one resets them before a new run.
    ''' </summary>
    Private m_NormalFont As Font = Nothing
    Private m_ResultFont As Font = Nothing

    ''' <summary>
    ''' Remembers the last column sort so FillList can reapply it after rebuilding the rows.
    ''' </summary>
    Private m_ListSorter As clsListViewSorter

    ''' <summary>
    ''' Next numeric candidate for a dial code. AssignDialCodes seeds it from the first code the
    ''' user typed, GetNextDialCode advances it, and AssignComplete reads it afterwards to tell
    ''' whether the code range was exhausted.
    ''' </summary>
    Private m_CodeCounter As Long = 0
    ''' <summary>
    ''' Set by the Stop button on the UI thread and polled by the worker loops between channels, so
    ''' a channel already in progress still finishes.
    ''' </summary>
    Private m_StopPressed As Boolean = False
    ''' <summary>
    ''' True from SetEnvironmentStart until SetEnvironmentNormal, which runs only when the user
    ''' presses Continue; until then closing, the selection buttons, column sorting and key entry
    ''' are blocked.
    ''' </summary>
    Private m_AreAssigning As Boolean = False

    ''' <summary>
    ''' Starts at 1 so that 0, the default used in cboMethod_SelectedIndexChanged, matches no method
    ''' and leaves the note empty.
    ''' </summary>
    Private Enum MethodTypes
        FirstAvail = 1
        Sequential
        Extended
    End Enum

    ''' <summary>
    ''' Snapshot of one checked row, taken on the UI thread so the worker never reads list subitems;
    ''' lvItem is kept only so results can be posted back to that row.
    ''' </summary>
    Private Class AssignCodeItem
        Public Property MacNum As String = ""
        Public Property Channel As Integer = 0
        Public Property DevType As Integer = 0
        Public Property VersObj As Version = Nothing
        Public Property AllowCID As Boolean = False
        Public Property lvItem As ListViewItem = Nothing
    End Class

    ''' <summary>
    ''' Signature used both to launch AssignDialCodes asynchronously and to call EndInvoke in
    ''' AssignComplete, where the three ByRef outcome flags are read back.
    ''' </summary>
    Private Delegate Function AssignDialCodesDelegate(ByVal ItemsToAssign As List(Of AssignCodeItem), _
                                                      ByVal ListItemNames As HashSet(Of String), _
                                                      ByVal DialCode As String, _
                                                      ByVal MethodType As MethodTypes, _
                                                      ByVal UseForCIDNumber As Boolean, _
                                                      ByRef CommitFail As Boolean, _
                                                      ByRef AnyAssigned As Boolean, _
                                                      ByRef AnyCacheError As Boolean) As Boolean
    ''' <summary>
    ''' These delegates let FillList, SetEnvironmentStop and the Update* methods re-invoke
    ''' themselves on the UI thread when called from the worker.
    ''' </summary>
    Private Delegate Function FillListDelegate(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean
    Private Delegate Sub SetEnvStopDelegate()
    Private Delegate Sub UpdateItemCodeDelegate(ByVal lvItem As ListViewItem, ByVal DialCode As String, ByVal ItemColor As Color, ByVal ItemFont As Font)
    Private Delegate Sub UpdateItemColorDelegate(ByVal lvItem As ListViewItem, ByVal ItemColor As Color, ByVal ItemFont As Font)
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As Color)

#End Region


    ''' <summary>
    ''' Raised to True by AssignComplete once any channel got a committed code, so the caller can
    ''' tell that the data changed.
    ''' </summary>
    Public Property AnyCodesAssigned As Boolean = False


#Region " Form Methods and Event Handlers "

    ''' <summary>
    ''' Scales the list view's column widths by the same factor Windows Forms uses to scale the
    ''' form, so columns stay in proportion on high-DPI displays.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(lv1, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the fonts and sorter before FillList runs, because FillList uses both; the Finally
    ''' block sets up the normal button state even when loading failed, enabling the action buttons
    ''' only if rows were added.
    ''' </summary>
    Private Sub frmAssignDialCodes_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            Me.Icon = My.Resources.BoxGray   ' Set form's icon

            'Initialize list sorter.
            m_ListSorter = New clsListViewSorter

            'Initialize normal item font.
            m_NormalFont = New Drawing.Font(lv1.Font, FontStyle.Regular)

            'Initialize result item font.
            m_ResultFont = New Drawing.Font(lv1.Font, FontStyle.Bold)

            'Set maximum text length for first dial code textbox.
            txtDialCode.MaxLength = CURRENT_CODE_LENGTH

            'Set initial visibility on settings.
            chkCIDNumber.Visible = CanAssignToCIDNumber()

            'Fill methods combobox.
            cboMethod.Items.Clear()
            ' Each combo entry stores the MethodTypes value as its ItemVal, which
            ' cboMethod_SelectedIndexChanged and cmdAssign_Click cast back to MethodTypes.
            cboMethod.Items.Add(New clsItemForList(CType(MethodTypes.FirstAvail, Integer), "First Available"))
            cboMethod.Items.Add(New clsItemForList(CType(MethodTypes.Sequential, Integer), "Sequential"))
            cboMethod.Items.Add(New clsItemForList(CType(MethodTypes.Extended, Integer), "Extended"))
            cboMethod.SelectedIndex = 0 '... this will cause description label to be filled

            'Fill channel list.
            FillList(False, Nothing)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            'Set environment for normal operations.
            SetEnvironmentNormal()

        End Try

    End Sub
    ''' <summary>
    ''' The worker keeps posting to this form's controls, so the form must stay open while
    ''' m_AreAssigning is set; cmdClose_Click applies the same guard.
    ''' </summary>
    Private Sub frmAssignDialCodes_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            'Prevent closing if assign method currently in progress.
            If m_AreAssigning Then
                e.Cancel = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    Private Sub cboMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMethod.SelectedIndexChanged

        Dim strNote As String = ""
        ' Starts as 0, which no Case matches, so with no selection the note label is cleared.
        Dim MethodVal As MethodTypes = CType(0, MethodTypes)

        Try
            If (Me.cboMethod.SelectedItem IsNot Nothing) Then
                MethodVal = CType(CType(Me.cboMethod.SelectedItem, clsItemForList).ItemVal, MethodTypes)
                Select Case MethodVal
                    Case MethodTypes.FirstAvail
                        strNote = "First Available : The first unused dial code that is available will be assigned to each selected item."
                    Case MethodTypes.Sequential
                        strNote = "Sequential : Dial codes will be assigned sequentially to each selected item, even if conflicts are created."
                    Case MethodTypes.Extended
                        strNote = "Extended : Existing codes for all selected items will be completely removed to free up their numbers.  " & _
                                  "The first unused dial code that is available will then be assigned to each item."
                End Select
            End If

            Me.lblNote.Text = strNote

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Selection buttons do nothing during a run; lv1_ItemCheck would also revert the change while
    ''' the list is enabled.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click

        Try
            If (Not m_AreAssigning) Then
                For Each lvItem As ListViewItem In Me.lv1.Items
                    If (Not lvItem.Checked) Then
                        lvItem.Checked = True
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Checks only rows whose dial code column is empty and unchecks all others, so the user can
    ''' give codes to unassigned channels alone.
    ''' </summary>
    Private Sub cmdAllBlank_Click(sender As Object, e As EventArgs) Handles cmdAllBlank.Click

        Try
            If (Not m_AreAssigning) Then
                For Each lvItem As ListViewItem In Me.lv1.Items
                    If (Len(lvItem.SubItems(CodeCol).Text) = 0) Then  'blank item
                        lvItem.Checked = True
                    Else    'non-blank item
                        lvItem.Checked = False
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Validates input, snapshots the checked rows and starts AssignDialCodes on a thread-pool
    ''' thread; each step runs only while Continue is still true, so the first failed check shows
    ''' its message and stops the rest.
    ''' </summary>
    Private Sub cmdAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAssign.Click

        Dim DialCode As String = ""
        Dim [Continue] As Boolean
        Dim UseCID As Boolean
        Dim lvItem As ListViewItem
        Dim DevItem As AssignCodeItem
        Dim Method As MethodTypes
        Dim FailItems As HashSet(Of String)
        Dim AssignItems As List(Of AssignCodeItem)

        Try
            If (Not m_AreAssigning) Then

                [Continue] = True
                UseCID = False
                FailItems = New HashSet(Of String)
                AssignItems = New List(Of AssignCodeItem)

                'Store current "Use for CID Number" setting.  This is captured
                'now instead of later because the controls could be disabled
                'before it is needed.
                If (CanAssignToCIDNumber()) Then
                    ' Only read when CID numbers are supported for the current code length;
                    ' otherwise UseCID stays False and the hidden checkbox is ignored.
                    UseCID = Me.chkCIDNumber.Checked
                End If

                'Validate and retrieve the first code entered by the user.  This
                'will be used to start the assignment.
                If ([Continue]) Then
                    ' The first code must be exactly CURRENT_CODE_LENGTH digits after trimming;
                    ' for a length of 4, "0042" is accepted and later becomes the counter value
                    ' 42, while "42" or "00a2" are rejected.
                    DialCode = Trim(txtDialCode.Text)
                    If (DialCode.Length = 0) Then
                        [Continue] = False
                    ElseIf (DialCode.Length <> CURRENT_CODE_LENGTH) Then
                        [Continue] = False
                    ElseIf (Not AllDigits(DialCode)) Then
                        [Continue] = False
                    End If

                    If (Not [Continue]) Then
                        MsgBox("A valid " & CURRENT_CODE_LENGTH & " digit number must be entered for the first dial code.", MsgBoxStyle.Exclamation, "Dial Code Required")
                        txtDialCode.Focus()
                    End If
                End If

                'Validate and retrieve the current method selection.
                If ([Continue]) Then
                    If (Me.cboMethod.SelectedItem IsNot Nothing) Then
                        Method = CType(CType(Me.cboMethod.SelectedItem, clsItemForList).ItemVal, MethodTypes)
                    Else
                        [Continue] = False
                        MsgBox("A valid method for the assignment must be selected.", MsgBoxStyle.Exclamation, "Method Required")
                    End If
                End If

                'Get list of items to assign codes to.
                If ([Continue]) Then

                    Try
                        lv1.BeginUpdate()
                        Me.Cursor = Cursors.WaitCursor

                        For Each lvItem In Me.lv1.Items
                            ' Index 3 is the dial code column; formatting from an earlier run is
                            ' reset on every row, checked or not, before the new results are
                            ' drawn.
                            lvItem.SubItems(3).ForeColor = SystemColors.WindowText
                            If (m_NormalFont IsNot Nothing) Then lvItem.SubItems(3).Font = m_NormalFont

                            'Build a list of items to be assigned codes.
                            If (lvItem.Checked) Then

                                'Validate and parse item's firmware version.
                                Dim VersObj As Version = Nothing
                                ' Rows whose version text does not parse are silently left out of
                                ' the run, though they stay checked.
                                If (Version.TryParse(lvItem.SubItems(VersCol).Text, VersObj)) Then

                                    'Add item to assignment list.
                                    DevItem = New AssignCodeItem
                                    DevItem.MacNum = lvItem.SubItems(MacCol).Text
                                    ' The channel number comes from the Tag set in FillList,
                                    ' because the visible text of that column is a port label
                                    ' rather than the number.
                                    DevItem.Channel = CInt(lvItem.SubItems(ChanCol).Tag)
                                    DevItem.DevType = CInt(lvItem.SubItems(TypeCol).Text)
                                    DevItem.AllowCID = CBool(lvItem.SubItems(CIDFlagCol).Text)
                                    DevItem.VersObj = VersObj
                                    DevItem.lvItem = lvItem
                                    AssignItems.Add(DevItem)
                                    ' Every attempted row's key goes into FailItems up front; if
                                    ' the final commit fails, FillList re-checks all of these
                                    ' rows.
                                    FailItems.Add(lvItem.Name)

                                End If
                            End If
                        Next

                    Catch ex As Exception
                        [Continue] = False
                        lv1.EndUpdate()
                        Trace.WriteLine(ex.ToString)
                        MsgBox("Errors occurred and dial codes cannot be assigned at this time.", MsgBoxStyle.Exclamation, "Error")

                    Finally
                        lv1.EndUpdate()
                        Me.Cursor = Cursors.Default

                    End Try

                End If

                'Check that at least one item is being assigned codes.
                If ([Continue] AndAlso AssignItems.Count = 0) Then
                    [Continue] = False
                    MsgBox("No channels have been selected to receive a dial code assignment.", MsgBoxStyle.Exclamation, "Channels Required")
                End If

                'Ask for confirmation.
                If ([Continue]) Then
                    ' Runs before SetEnvironmentStart, so declining leaves the form in its normal
                    ' state with nothing changed.
                    If (MsgBox("Dial codes will be assigned to all selected channels.  " & _
                               "Any programmed features that reference the existing dial codes WILL BE REMOVED!  " & _
                               "Do you want to continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.Critical, "Assign Dial Codes") <> MsgBoxResult.Yes) Then
                        [Continue] = False
                    End If
                End If

                'If everything verified, start assignment.
                If ([Continue]) Then
                    Try
                        SetEnvironmentStart()

                        'Assign dial codes in background.
                        Dim AssignChannel As AssignDialCodesDelegate = AddressOf AssignDialCodes
                        ' The three ByRef outcome flags are passed as Nothing here and read back
                        ' through EndInvoke in AssignComplete, which the thread pool calls when
                        ' AssignDialCodes returns.
                        AssignChannel.BeginInvoke(AssignItems, FailItems, DialCode, Method, UseCID, Nothing, Nothing, Nothing, AddressOf AssignComplete, Nothing)

                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                        UpdateMsgText("Dial codes could not be assigned to the selected channels at this time.", FAIL_COLOR)
                        SetEnvironmentStop()

                    End Try
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Disabled during a run and not re-enabled until SetEnvironmentNormal, so this guard mainly
    ''' covers other ways the handler might be reached.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Try
            If (Not m_AreAssigning) Then
                Me.Close()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Only shown after a run has ended; it clears m_AreAssigning and restores the settings panel
    ''' for another run.
    ''' </summary>
    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click

        Try
            SetEnvironmentNormal()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click

        Try
            If (Not m_AreAssigning) Then
                For Each lvItem As ListViewItem In Me.lv1.Items
                    If (lvItem.Checked) Then
                        lvItem.Checked = False
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click

        Try
            ' The worker sees this flag only between channels, so the button is disabled at once
            ' to show the request was taken while the current channel finishes.
            m_StopPressed = True
            cmdStop.Enabled = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick

        Try
            If (Not m_AreAssigning) Then
                ' Column 1 is the port column, which gets different arguments to SortOnColumnClick
                ' than the other columns.
                If (e.Column = 1) Then
                    m_ListSorter.SortOnColumnClick(lv1, e.Column, True, True)
                Else
                    m_ListSorter.SortOnColumnClick(lv1, e.Column, False)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub lv1_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lv1.ItemCheck
        Try
            'Prevent user from changing items while assignment is in progress.
            If (m_AreAssigning And lv1.Enabled) Then
                ' Reverts user check changes during a run; FillList disables the list while it
                ' rebuilds it after a commit failure, and this guard then lets its check states
                ' stand.
                e.NewValue = e.CurrentValue
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    Private Sub txtDialCode_KeyPress(ByVal sender As System.Object, _
                                     ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDialCode.KeyPress
        Dim KeyVal As Integer

        Try
            If (m_AreAssigning) Then
                e.Handled = True
            Else
                KeyVal = AscW(e.KeyChar)
                Allow_Digits_Only(KeyVal)
                ' A KeyVal of 0 after Allow_Digits_Only marks the key as rejected, and setting
                ' Handled swallows it; any error also swallows the key.
                If (KeyVal = 0) Then
                    e.Handled = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True

        End Try

    End Sub

#End Region


#Region " Thread Control Methods "

    ''' <summary>
    ''' Runs on the worker thread when AssignDialCodes returns, so every UI change here goes through
    ''' UpdateMsgText or SetEnvironmentStop, which marshal to the UI thread. If EndInvoke throws,
    ''' all flags stay False and the run is reported as not fully assigned.
    ''' </summary>
    Private Sub AssignComplete(ByVal ar As IAsyncResult)
        Dim CommitFail As Boolean
        Dim AssignmentsMade As Boolean
        Dim AnyCacheError As Boolean
        Dim ReturnVal As Boolean
        Dim MsgStr As String

        Try
            'Retrieve result.
            Try
                ' The AsyncResult gives back the delegate instance that BeginInvoke used, and
                ' EndInvoke on it fills the three ByRef flags in the same order as the delegate's
                ' parameters.
                ReturnVal = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, _
                                  AssignDialCodesDelegate).EndInvoke(CommitFail, AssignmentsMade, AnyCacheError, ar)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            'Set tracking variable so user is notified on exit that changes were made.
            If (AssignmentsMade) Then Me.AnyCodesAssigned = True

            'Update devices that were assigned.
            If (Not CommitFail) Then frmMaine.DefInstance.RefreshDisplay(False, True, True, True)

            'Check for unused relay groups.  This check is done here
            'in the case that 1 or more devices were updated above.
            CheckForEmptyRelayGroups()

            'Build message for user.
            MsgStr = ""
            ' ReturnVal is True only when every channel was assigned; even then a phone-book error
            ' makes the message a failure.
            If (ReturnVal) Then
                'Notify user if there was an error while updating phone book.
                If (AnyCacheError) Then MsgStr = "All dial codes were assigned but errors occurred while updating the phone book." & vbNewLine & vbNewLine & _
                                                 "Please verify the accuracy of all Phone Book entries."
            Else
                ' A commit failure means none of the per-channel work was finalized, so the more
                ' specific limit and phone-book notes are not added.
                If (CommitFail) Then
                    MsgStr = "Commit Failure : Changes to dial codes could not be finalized."
                Else
                    MsgStr = "Dial codes were not assigned to all selected channels."

                    'Check if the upper dial code limit was reached.
                    If (m_CodeCounter.ToString.Length > CURRENT_CODE_LENGTH) Then
                        ' When the counter's digit count exceeds the code length, the range has
                        ' run out; with a length of 4, a counter of 10000 has five digits and
                        ' triggers this note.
                        MsgStr &= vbNewLine & _
                                  "The upper dial code limit may have been reached."
                    End If

                    'Notify user if there was an error while updating phone book.
                    If (AnyCacheError) Then MsgStr &= vbNewLine & vbNewLine & _
                                                      "Please verify the accuracy of all Phone Book entries."
                End If
            End If

            'Display message to the user.
            If (MsgStr.Length > 0) Then
                ' Any non-empty message here is a warning, so it is shown in the failure color;
                ' only the fallback success text uses the good color.
                UpdateMsgText(MsgStr, FAIL_COLOR)

            Else
                MsgStr = "Dial codes were assigned to all selected channels."
                UpdateMsgText(MsgStr, GOOD_COLOR)

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Runs even when building the message failed, so the Stop button is always replaced by
            ' Continue at the end of a run.
            SetEnvironmentStop()

        End Try
    End Sub

    ''' <summary>
    ''' Called on the UI thread just before the worker starts; it clears any earlier stop request
    ''' and hides the settings so they cannot change mid-run.
    ''' </summary>
    Private Sub SetEnvironmentStart()

        Try
            m_AreAssigning = True
            m_StopPressed = False

            Me.cmdClose.Enabled = False
            Me.cmdAll.Enabled = False
            Me.cmdNone.Enabled = False
            Me.cmdAllBlank.Enabled = False
            Me.cmdAssign.Enabled = False
            Me.cmdAssign.Visible = False
            Me.cmdStop.Enabled = True
            Me.cmdStop.Visible = True
            Me.cmdContinue.Enabled = False
            Me.cmdContinue.Visible = False

            UpdateMsgText("", WORK_COLOR)

            Me.gbSettings.Visible = False
            Me.lblMsg.Visible = True
            Me.lblMsg.Refresh()

            lv1.SelectedItems.Clear()
            ' Removing the sorter keeps rows from moving while the worker rewrites the code
            ' column; FillList reapplies the last sort afterwards.
            lv1.ListViewItemSorter = Nothing

            If (lv1.Items.Count > 0) Then lv1.Items(0).EnsureVisible()

            Me.Refresh()
            Me.Cursor = Cursors.WaitCursor

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Reached from the worker thread via AssignComplete, so it re-invokes itself synchronously on
    ''' the UI thread. m_AreAssigning is left set, which keeps the form locked until the user
    ''' presses Continue.
    ''' </summary>
    Private Sub SetEnvironmentStop()

        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetEnvStopDelegate(AddressOf SetEnvironmentStop))
            Else
                Me.lblMsg.Visible = True
                Me.cmdAssign.Enabled = False
                Me.cmdAssign.Visible = False
                Me.cmdStop.Enabled = False
                Me.cmdStop.Visible = False
                Me.cmdContinue.Enabled = True
                Me.cmdContinue.Visible = True
                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub
    Private Sub SetEnvironmentNormal()

        Try
            ' This is the only place m_AreAssigning is cleared, ending the lock that
            ' SetEnvironmentStart began.
            m_AreAssigning = False
            m_StopPressed = False

            Me.cmdClose.Enabled = True

            'Make sure button is only enabled if report is not empty.
            If (lv1.Items.Count = 0) Then
                Me.cmdAll.Enabled = False
                Me.cmdNone.Enabled = False
                Me.cmdAllBlank.Enabled = False
                Me.cmdAssign.Enabled = False
            Else
                Me.cmdAll.Enabled = True
                Me.cmdNone.Enabled = True
                Me.cmdAllBlank.Enabled = True
                Me.cmdAssign.Enabled = True
            End If

            Me.cmdAssign.Visible = True
            Me.cmdStop.Enabled = False
            Me.cmdStop.Visible = False
            Me.cmdContinue.Enabled = False
            Me.cmdContinue.Visible = False

            UpdateMsgText("", WORK_COLOR)

            Me.lblMsg.Visible = False
            Me.gbSettings.Visible = True

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Called from the worker for each processed channel. BeginInvoke queues the change on the UI
    ''' thread without waiting, so the worker keeps going while updates are drawn in order.
    ''' EnsureVisible scrolls the list to follow progress.
    ''' </summary>
    Private Sub UpdateItemCode(ByVal lvItem As ListViewItem, _
                               ByVal DialCode As String, _
                               ByVal ItemColor As Color, _
                               ByVal ItemFont As Font)
        Try
            If Me.lv1.InvokeRequired Then
                Me.lv1.BeginInvoke(New UpdateItemCodeDelegate(AddressOf UpdateItemCode), lvItem, DialCode, ItemColor, ItemFont)
            Else
                If (lvItem IsNot Nothing) Then
                    lvItem.SubItems(CodeCol).Text = DialCode
                    lvItem.SubItems(CodeCol).ForeColor = ItemColor
                    If (ItemFont IsNot Nothing) Then lvItem.SubItems(CodeCol).Font = ItemFont
                    lvItem.EnsureVisible()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Same marshalling as UpdateItemCode but leaves the code text alone; used to mark a channel as
    ''' failed or to reset its color.
    ''' </summary>
    Private Sub UpdateItemColor(ByVal lvItem As ListViewItem, _
                                ByVal ItemColor As Color, _
                                ByVal ItemFont As Font)
        Try
            If Me.lv1.InvokeRequired Then
                Me.lv1.BeginInvoke(New UpdateItemColorDelegate(AddressOf UpdateItemColor), lvItem, ItemColor, ItemFont)
            Else
                If (lvItem IsNot Nothing) Then
                    lvItem.SubItems(CodeCol).ForeColor = ItemColor
                    If (ItemFont IsNot Nothing) Then lvItem.SubItems(CodeCol).Font = ItemFont
                    lvItem.EnsureVisible()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Posts asynchronously when called off the UI thread; SetEnvironmentStart and
    ''' SetEnvironmentNormal call it directly to clear the label.
    ''' </summary>
    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As Color)
        Try
            If Me.lblMsg.InvokeRequired Then
                Me.lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), MsgText, MsgColor)
            Else
                Me.lblMsg.ForeColor = MsgColor
                Me.lblMsg.Text = MsgText
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

#End Region


#Region " Helper Methods "

    ''' <summary>
    ''' Key is the MAC number and channel joined by a comma, for example "ABC" and 3 give "ABC,3".
    ''' It is used as each row's Name and as the FailItems entry, so FillList and cmdAssign_Click
    ''' must build keys the same way.
    ''' </summary>
    Private Function BuildItemKey(ByVal MacNum As String, _
                                  ByVal Channel As Integer) As String
        Try
            Return MacNum & "," & Channel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The Use for CID Number option is offered only when the configured code length is at most 10
    ''' digits.
    ''' </summary>
    Private Function CanAssignToCIDNumber() As Boolean
        If (CURRENT_CODE_LENGTH <= 10) Then
            Return True
        Else
            Return False
        End If
    End Function

    'Clears the existing dial codes of the given items.
    Private Function ClearExistingCodes(ByVal ItemsToAssign As List(Of AssignCodeItem), _
                                        ByRef AnyCleared As Boolean) As Boolean

        ' Used by the Extended method. Each channel with a code gets its own transaction that
        ' clears the code from the channel, code list, lockdown list, static cache and code
        ' translations. Success is a failure flag despite its name: it is set when any channel is
        ' left unfinished, including after a stop, and the function returns its negation.
        Dim Success As Boolean
        Dim TransSuccess As Boolean
        Dim ErrMsg As String = ""
        Dim DevItem As AssignCodeItem
        Dim MacNum As String
        Dim Channel As Integer
        Dim DevType As Integer
        Dim CurCode As String
        Dim CacheUpdate As Boolean
        Dim ItemFinished As Boolean
        Dim ItemSuccess As Boolean
        Dim CacheUpdItems As HashSet(Of String)

        Try
            ' AnyCleared tells AssignDialCodes whether the lists and cache must be synchronized
            ' even if no new code gets assigned.
            Success = False
            AnyCleared = False

            If (ItemsToAssign IsNot Nothing AndAlso ItemsToAssign.Count > 0) Then

                CacheUpdItems = New HashSet(Of String)

                'Loop through all devices and clear out any existing
                'dial codes.  All of these records are being removed
                'so that we have no leftover entries after a new dial
                'code is assigned.
                For Each DevItem In ItemsToAssign
                    Try
                        ErrMsg = ""
                        TransSuccess = True
                        ItemFinished = False
                        CacheUpdate = False
                        ItemSuccess = False

                        'Check if user has pressed the stop button.
                        'If they have, we stop processing any more
                        'devices.
                        If (m_StopPressed) Then Exit For

                        'Get serial and channel.
                        MacNum = DevItem.MacNum
                        ' DevType is copied along with the other values but is not used by the
                        ' clearing steps.
                        Channel = DevItem.Channel
                        DevType = DevItem.DevType

                        'Get existing code for channel.
                        CurCode = dbAccess.Channels_GetDialCode(MacNum, Channel)

                        'If there is no code for this channel, nothing
                        'needs to be done.
                        If (CurCode.Length = 0) Then
                            ' A channel with no code counts as finished, so it does not make the
                            ' function report a failure.
                            ItemFinished = True

                        ElseIf (Not dbAccess.Transaction_Begin(ErrMsg)) Then
                            ' When no transaction could be started, nothing is rolled back, and
                            ' the channel stays unfinished and counts as a failure.
                            TransSuccess = False

                        Else
                            'Clear existing code from channel's program inst.
                            If (TransSuccess AndAlso Not dbAccess.Channels_ClearCode(MacNum, Channel, CurCode)) Then
                                TransSuccess = False
                            End If

                            'Remove code from the code list.
                            If (TransSuccess AndAlso _
                                Not dbAccess.CodeList_DeleteCode(MacNum, _
                                                                 Channel, _
                                                                 CodeListItemTypes.Channel, _
                                                                 CurCode)) Then
                                TransSuccess = False
                            End If

                            'Remove code from lockdown list.
                            If (TransSuccess AndAlso Not dbAccess.Lockdown_DeleteCode(MacNum, Channel, CurCode)) Then
                                TransSuccess = False
                            End If

                            'Delete code from static cache.
                            'If it is found and is deleted, remember the code in order
                            'to flag all affected boxes later.
                            If (TransSuccess) Then
                                ' CacheUpdate reports whether a cache entry was actually removed;
                                ' only then are the boxes that use this code flagged for a cache
                                ' update. The one-item set is cleared and refilled for each
                                ' channel.
                                If (Not dbAccess.StaticCache_DeleteEntry(CurCode, CacheUpdate)) Then
                                    TransSuccess = False
                                ElseIf (CacheUpdate) Then
                                    CacheUpdItems.Clear()
                                    CacheUpdItems.Add(CurCode)
                                    If (Not dbAccess.Boxes_SetUpdateRequiredForStaticCache(CacheUpdItems)) Then
                                        TransSuccess = False
                                    End If
                                End If
                            End If

                            'Remove code from the code translations.
                            If (TransSuccess AndAlso _
                                Not dbAccess.Channels_SyncAfterCodeChange(True, False, CurCode, "", CacheUpdate)) Then
                                TransSuccess = False
                            End If

                            'Commit the database changes.
                            If (Not TransSuccess) Then
                                ' Any failed step rolls back this channel's changes only; channels
                                ' already committed stay cleared.
                                dbAccess.Transaction_Rollback()
                            ElseIf (Not dbAccess.Transaction_Commit()) Then
                                TransSuccess = False
                            Else
                                ErrMsg = ""
                                ItemFinished = True
                                AnyCleared = True
                                ItemSuccess = True
                                ' Clearing the row text at once shows the user that the old code
                                ' is gone before the new codes are assigned.
                                UpdateItemCode(DevItem.lvItem, "", SystemColors.WindowText, Nothing)
                            End If
                        End If

                    Catch ex As Exception
                        ' A thrown error rolls back this channel's transaction and moves on to the
                        ' next channel instead of ending the loop.
                        dbAccess.Transaction_Rollback(ErrMsg)
                        Trace.WriteLine(ex.ToString)

                    Finally
                        ' Runs also on Exit For, so pressing Stop marks the run as failed;
                        ' non-successful rows, including those that had no code, are reset to the
                        ' normal color.
                        If (Not ItemFinished) Then Success = True
                        If (Not ItemSuccess) Then UpdateItemColor(DevItem.lvItem, SystemColors.WindowText, Nothing)

                    End Try

                Next    'DevItem

            End If

            ' Returns True only when every channel either had no code or was cleared and
            ' committed.
            Return Not Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    'Delegate target for assigning dial codes.
    Private Function AssignDialCodes(ByVal ItemsToAssign As List(Of AssignCodeItem), _
                                     ByVal ListItemNames As HashSet(Of String), _
                                     ByVal DialCode As String, _
                                     ByVal MethodType As MethodTypes, _
                                     ByVal UseForCIDNumber As Boolean, _
                                     ByRef CommitFail As Boolean, _
                                     ByRef AnyAssigned As Boolean, _
                                     ByRef AnyCacheError As Boolean) As Boolean

        ' Background worker started by cmdAssign_Click. It seeds m_CodeCounter, optionally clears
        ' existing codes, then gives each channel the next code from GetNextDialCode in its own
        ' transaction, all inside one multi-part transaction ended in the Finally block. After the
        ' loop it synchronizes the code list, lockdown list and static cache. As in
        ' ClearExistingCodes, Success is set on any failure and the return value is its negation.
        Dim Success As Boolean
        Dim TransSuccess As Boolean
        Dim ErrMsg As String = ""
        Dim CurCode As String
        Dim MacNum As String
        Dim Channel As Integer
        Dim DevType As Integer
        Dim CurCID As String
        Dim DevItem As AssignCodeItem
        Dim ItemStopped As Boolean
        Dim ItemSuccess As Boolean
        Dim AllowCIDNum As Boolean
        Dim AnyCleared As Boolean
        Dim SyncUpdate As Boolean
        Dim BoxesUpdate As Boolean
        Dim LockdownBoxesUpdate As Boolean
        Dim CodeListUpdate As Boolean
        Dim LockdownUpdate As Boolean
        Dim StaticCacheUpdate As Boolean
        Dim BoxCacheError As Boolean
        Dim BoxCacheIPAddr As String
        Dim AllowParentType As Boolean
        Dim UseCodeList As Boolean
        Dim UseStaticCache As Boolean
        Dim UseLockdown As Boolean
        Dim EnforceLength As Integer
        Dim DevTypeDict As Dictionary(Of Integer, dbDevType) = Nothing
        Dim VersObj As Version
        Dim FeatureSetDict As Dictionary(Of String, FeatureSet) = Nothing
        Dim FeatureSetObj As FeatureSet
        Dim FeatureList As List(Of DeviceEnums.FeatureTypes)
        Dim ChanDBItem As dbChannel = Nothing
        Dim BoxCacheEntry As dbStaticCache
        Dim SuccessCodes As HashSet(Of String)
        Dim CodeListTypes As HashSet(Of CodeListItemTypes)

        Try
            ' The ByRef flags are reset first because AssignComplete reads them even when an
            ' exception ends this function early.
            Success = False
            CommitFail = False
            AnyAssigned = False
            AnyCacheError = False
            BoxesUpdate = False
            LockdownBoxesUpdate = False

            'Initialize code for assignment.
            m_CodeCounter = CLng(DialCode)

            ' One cache entry object is reused for every channel; its DialCode, Channel, DevType
            ' and IPAddr are overwritten before each StaticCache_UpdateCode call.
            BoxCacheEntry = New dbStaticCache
            BoxCacheEntry.MacNum = "00-00-00-00-00-00"
            SuccessCodes = New HashSet(Of String)

            'Begin transaction and get devices that need assigned.
            If (Not dbAccess.Transaction_MultiBegin()) Then
                ' If the multi-part transaction cannot start, nothing is attempted and the run is
                ' reported as failed without a commit failure.
                Success = True
            Else
                Try
                    'Get device types and feature sets.
                    If (Not dbAccess.DevTypes_GetAll(DevTypeDict)) Then
                        ' Failing to read device types or feature sets marks the run as failed
                        ' with a phone-book error but does not stop it; channels then use no
                        ' feature set, and cache entries resolve their type without the
                        ' device-type table.
                        Success = True
                        AnyCacheError = True
                    End If
                    ' Feature sets are read once for all devices and looked up by MAC number
                    ' inside the loop, instead of one query per channel.
                    FeatureList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VPH)
                    If (FeatureList.Count > 0) AndAlso _
                            Not dbAccess.Features_GetMultiSet(FeatureSetDict, FeatureList, Nothing, False) Then
                        Success = True
                        AnyCacheError = True
                    End If

                    'If doing extended method, remove all existing codes
                    'from the items that are being assigned first.
                    If (MethodType = MethodTypes.Extended) Then
                        UpdateMsgText("Please wait while existing dial codes are removed...", WORK_COLOR)
                        ' Clearing runs first so the numbers it frees can be handed out again by
                        ' GetNextDialCode, which skips codes still in use.
                        ClearExistingCodes(ItemsToAssign, AnyCleared)
                    End If

                    'Loop through all devices and assign new dial codes.
                    UpdateMsgText("Please wait while dial codes are assigned to channels...", WORK_COLOR)
                    If (ItemsToAssign IsNot Nothing AndAlso ItemsToAssign.Count > 0) Then

                        'Check for currently used phonebook management settings.
                        UseCodeList = dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.CodeList)
                        ' Each of these checks whether any box uses that phone-book method;
                        ' methods no box uses are skipped both per channel and during the final
                        ' synchronization.
                        UseStaticCache = dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.StaticCache)
                        UseLockdown = dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.LockdownList)

                        'Loop through all sent items.
                        For Each DevItem In ItemsToAssign
                            Try
                                ' Every per-channel flag is reset at the top because the loop
                                ' variables are shared across iterations and the Finally block
                                ' reads them.
                                ErrMsg = ""
                                CurCode = ""
                                CurCID = ""
                                TransSuccess = True
                                ItemSuccess = False
                                SyncUpdate = False
                                ItemStopped = False
                                AllowCIDNum = False
                                BoxCacheError = False
                                CodeListUpdate = False
                                LockdownUpdate = False
                                StaticCacheUpdate = False
                                FeatureSetObj = Nothing

                                'Check if user has pressed the stop button.
                                'If they have, we stop processing any more
                                'devices.
                                If (m_StopPressed) Then
                                    ' ItemStopped keeps the Finally block from coloring this row
                                    ' as failed, although the stop still makes the run report
                                    ' failure.
                                    ItemStopped = True
                                    Exit For
                                End If

                                'Get device info.
                                MacNum = DevItem.MacNum
                                Channel = DevItem.Channel
                                DevType = DevItem.DevType
                                VersObj = DevItem.VersObj

                                'Get the device's feature set if it was read successfully.
                                If (FeatureSetDict IsNot Nothing AndAlso FeatureSetDict.ContainsKey(MacNum)) Then
                                    ' Left as Nothing when the device's features were not read,
                                    ' which the DEVINFO calls below receive as is.
                                    FeatureSetObj = FeatureSetDict(MacNum)
                                End If

                                'Check if item supports codes as CID numbers.
                                If (DevItem.AllowCID) Then AllowCIDNum = UseForCIDNumber

                                'Assign new code to channel and lookup code.
                                CurCode = GetNextDialCode(CURRENT_CODE_LENGTH, MethodType)
                                ' Reached when GetNextDialCode returns an empty string, for
                                ' example once the counter has more digits than the code length;
                                ' the channel gets no changes and the Finally block marks it
                                ' failed, as happens for every later channel too.
                                If (CurCode.Length <> CURRENT_CODE_LENGTH) Then
                                    'Error : This case should never happen.
                                Else
                                    'Update program instance.
                                    If (Not dbAccess.Channels_GetItem(ChanDBItem, MacNum, Channel)) Then
                                        TransSuccess = False
                                    ElseIf (Not dbAccess.Transaction_Begin(ErrMsg)) Then
                                        TransSuccess = False

                                    Else
                                        'Update new code on device's channel in program instance.
                                        'This function keeps CIDNumber and DialCode in sync.
                                        CurCID = ChanDBItem.DialCode
                                        ' CurCID holds the channel's previous dial code, read
                                        ' before Channels_UpdateCode replaces it; the later steps
                                        ' use it to clean up entries made for the old code.
                                        If (TransSuccess AndAlso Not dbAccess.Channels_UpdateCode(MacNum, Channel, CurCode, AllowCIDNum, True)) Then
                                            TransSuccess = False
                                        End If

                                        'Check if existing dial code has been made redundant
                                        'by the addition of this new dial code.  This can only
                                        'happen if CID numbers do not also include a dial code.
                                        If (TransSuccess AndAlso Not AllowCIDNum AndAlso _
                                                (Len(CurCID) > 0 And CurCID <> CurCode) AndAlso ChanDBItem.CIDNumber = CurCID) Then
                                            ' For example, with an old code of 1234, a CID number
                                            ' of 1234 and a new code of 5678, the CID number is
                                            ' cleared when the new code is not used for CID; it is
                                            ' kept when it differs from the old code.
                                            If (Not dbAccess.Channels_SetCIDNumber(MacNum, Channel, "")) Then
                                                TransSuccess = False
                                            End If
                                        End If

                                        'Flag the device as requiring an update.
                                        If (TransSuccess AndAlso Not SuccessCodes.Contains(MacNum) AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, MacNum)) Then
                                            ' SuccessCodes holds the MAC numbers of devices with a
                                            ' committed channel, so a device with several channels
                                            ' is flagged for update only once per run.
                                            TransSuccess = False
                                        End If

                                        'Update code translations for the old code.
                                        If (TransSuccess AndAlso CurCID <> CurCode AndAlso _
                                            Not dbAccess.Channels_SyncAfterCodeChange(True, False, CurCID, "", SyncUpdate)) Then
                                            ' Translations are synced only when the code really
                                            ' changed; if the counter happened to produce the
                                            ' channel's existing code, this step is skipped.
                                            TransSuccess = False
                                        End If

                                        'Add new code to the code list.
                                        If (TransSuccess) Then
                                            ' Devices whose type is excluded from the code list
                                            ' are skipped here without failing the channel;
                                            ' CodeListUpdate tells whether any box needs to be
                                            ' flagged afterwards.
                                            If (UseCodeList AndAlso Not DEVINFO(DevType).ExcludeFromCodeList AndAlso _
                                                Not dbAccess.CodeList_UpdateDialCode(MacNum, Channel, _
                                                                                     CodeListItemTypes.Channel, DevType, _
                                                                                     CurCode, CurCID, CodeListUpdate)) Then
                                                TransSuccess = False
                                            End If
                                        End If

                                        'Update the dial code in the lockdown list.
                                        If (TransSuccess) Then
                                            ' LockdownUpdate plays the same role for the lockdown
                                            ' list as CodeListUpdate does for the code list.
                                            If (UseLockdown AndAlso Not dbAccess.Lockdown_UpdateDialCode(MacNum, Channel, CurCode, CurCID, LockdownUpdate)) Then
                                                TransSuccess = False
                                            End If
                                        End If

                                        'Add new code to the static cache.
                                        If (TransSuccess) Then
                                            If (UseStaticCache) Then
                                                ' Errors in this block set only BoxCacheError, not
                                                ' TransSuccess, so a failed cache update never rolls
                                                ' back the new code; it is reported as a phone-book
                                                ' error after the commit.
                                                BoxCacheIPAddr = String.Empty

                                                'Get device's IP address on this port.
                                                BoxCacheEntry.DialCode = CurCID
                                                BoxCacheEntry.Channel = Channel
                                                ' The cache entry's device type may be replaced by a
                                                ' parent type, and whether that is allowed depends
                                                ' on the device's feature set and firmware version.
                                                AllowParentType = DEVINFO(DevType).AllowParentTypeByFeature(FeatureSetObj, VersObj)
                                                BoxCacheEntry.DevType = dbAccess.DevTypes_FindParentType(DevType, DevTypeDict, True, AllowParentType)
                                                If Not dbAccess.Devices_GetIPForCache(MacNum, False, BoxCacheIPAddr) Then
                                                    BoxCacheError = True
                                                Else
                                                    BoxCacheEntry.IPAddr = BoxCacheIPAddr

                                                    'Add code to static cache or update existing entry.
                                                    If (Not dbAccess.StaticCache_UpdateCode(CurCode, BoxCacheEntry, StaticCacheUpdate)) Then
                                                        BoxCacheError = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'Commit the database changes.
                                        If Not TransSuccess Then
                                            ' A rollback undoes only this channel; channels
                                            ' already committed stay in the multi-part
                                            ' transaction.
                                            dbAccess.Transaction_Rollback()
                                        ElseIf (Not dbAccess.Transaction_Commit()) Then
                                            TransSuccess = False
                                        Else
                                            'Changes were committed to the database.
                                            ErrMsg = ""
                                            ItemSuccess = True
                                            ' Marking the row with the bold result font in the
                                            ' good color shows the user which channels got a new
                                            ' code.
                                            SuccessCodes.Add(MacNum)
                                            UpdateItemCode(DevItem.lvItem, CurCode, GOOD_COLOR, m_ResultFont)

                                            'Remember which boxes need to be flagged for update.
                                            If (CodeListUpdate) Then BoxesUpdate = True
                                            If (LockdownUpdate) Then LockdownBoxesUpdate = True
                                            ' Box flags and cache errors are recorded only after a
                                            ' successful commit, so a rolled-back channel does not
                                            ' flag boxes.
                                            If (BoxCacheError) Then AnyCacheError = True
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                ' An error rolls back this channel and moves on to the next; the
                                ' Finally block below marks the row failed.
                                dbAccess.Transaction_Rollback(ErrMsg)
                                Trace.WriteLine(ex.ToString)

                            Finally
                                ' Any channel without a committed code, including a stopped one,
                                ' marks the run as failed; only non-stopped rows are drawn in the
                                ' failure color.
                                If (Not ItemSuccess) Then
                                    Success = True
                                    If (Not ItemStopped) Then UpdateItemColor(DevItem.lvItem, FAIL_COLOR, m_ResultFont)
                                End If

                            End Try

                        Next    'DevItem

                    End If

                    'Synchronize settings if any codes were cleared or assigned.
                    UpdateMsgText("Please wait while settings are finalized...", WORK_COLOR)
                    ' Synchronization runs even after a stop, so codes cleared or assigned before
                    ' the stop are still reflected in the lists and the static cache.
                    If (AnyCleared Or SuccessCodes.Count > 0) Then

                        'Update the code list.
                        If (UseCodeList) Then
                            CodeListTypes = New HashSet(Of CodeListItemTypes)
                            CodeListTypes.Add(CodeListItemTypes.Channel)
                            ' An empty first argument and a type set holding only Channel are
                            ' passed, limiting the sync to channel entries.
                            dbAccess.CodeList_Synchronize("", CodeListTypes)
                        End If

                        'Update the lockdown list.
                        If (UseLockdown) Then
                            dbAccess.Lockdown_Synchronize()
                        End If

                        'Rebuild the static cache.
                        If (UseStaticCache) Then
                            ' The static cache is rebuilt as a whole here, in addition to the
                            ' per-channel updates, using the enforced code length; only a build
                            ' failure counts as a cache error.
                            StaticCacheUpdate = False
                            EnforceLength = GetEnforceCodeLength()
                            If (Not dbAccess.StaticCache_Build(StaticCacheUpdate, False, EnforceLength)) Then
                                AnyCacheError = True
                            End If
                        End If
                    End If

                    'Mark updated boxes.
                    If (BoxesUpdate) Then dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList)
                    ' Boxes are flagged per condition once at the end rather than once per
                    ' channel.
                    If (LockdownBoxesUpdate) Then dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.LockdownList)

                Catch ex As Exception
                    Success = True
                    Trace.WriteLine(ex.ToString)

                Finally
                    'Commit the multi-part database changes that were accumulated.
                    If dbAccess.Transaction_MultiEnd() Then
                        ' AnyAssigned becomes True only after the multi-part commit succeeds, so
                        ' AssignComplete reports changes only when they were finalized.
                        If (SuccessCodes.Count > 0) Then AnyAssigned = True

                    Else
                        ' If the final commit fails, the list is rebuilt from the database on the
                        ' UI thread and every attempted row is checked again so the user can
                        ' retry.
                        Success = True
                        CommitFail = True
                        'Refill the list and highlight the items that were not committed.
                        FillList(True, ListItemNames)

                    End If
                End Try
            End If

            Return Not Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    'Delegate target for filling listview.
    Private Function FillList(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean
        ' Rebuilds the whole list from the database. When called from the worker thread after a
        ' commit failure, it re-invokes itself synchronously through Invoke and returns that
        ' call's result. Only channels whose device has no serial cards, or whose station exists
        ' on the configured cards, are listed. Rows named in FailItems are checked and, if they
        ' hold a code, highlighted when CommitFail is set.
        Dim Success As Boolean
        Dim MacNum As String
        Dim BoxName As String
        Dim DevType As Integer
        Dim Channel As Integer
        Dim DialCode As String
        Dim CIDName As String
        Dim ItemKey As String
        Dim lvItem As ListViewItem
        Dim PortNum As String
        Dim VersObj As Version
        Dim SerialCardConfigs As List(Of Integer) = Nothing
        Dim IsValid As Boolean
        Dim AllowCID As Boolean
        Dim FeatureSetObj As FeatureSet
        Dim FeatureList As List(Of DeviceEnums.FeatureTypes)
        Dim FeatureSets As Dictionary(Of String, FeatureSet) = Nothing
        Dim SerialConfigs As Dictionary(Of String, List(Of Integer))
        Dim Ports As List(Of dbChannelInfo) = Nothing
        Dim DBItem As dbChannelInfo

        Try
            'Assume success.
            Success = True

            'Call self with invoke if required.
            If (Me.lv1.InvokeRequired) Then
                ' Invoke blocks the worker until the rebuild is done, so the multi-part
                ' transaction's Finally block finishes only after the list reflects the database.
                If (Not Me.lv1.Invoke(New FillListDelegate(AddressOf FillList), New Object() {CommitFail, FailItems})) Then Success = False
            Else

                Try
                    ' Disabling the list during the rebuild keeps lv1_ItemCheck from reverting
                    ' check states when this runs during an assignment.
                    Me.lv1.Items.Clear()
                    Me.lv1.BeginUpdate()
                    Me.lv1.Enabled = False
                    lv1.ListViewItemSorter = Nothing

                    'Initialize fail items if not called after assignment attempt.
                    If (FailItems Is Nothing) Then FailItems = New HashSet(Of String)

                    'Get list of all channels.
                    If (Not dbAccess.Channels_GetInfo(Ports)) Then
                        ' When reading channels fails, the list stays empty and
                        ' SetEnvironmentNormal will disable the action buttons.
                        Success = False
                    ElseIf (Ports.Count > 0) Then
                        'Initialize list of serial card configs.
                        SerialConfigs = New Dictionary(Of String, List(Of Integer))

                        'Get feature settings.
                        FeatureList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VPH)
                        If (FeatureList.Count > 0) AndAlso _
                                Not dbAccess.Features_GetMultiSet(FeatureSets, FeatureList, Nothing, False) Then
                            Success = False
                        End If

                        'Add the channels of all boxes to the listview.
                        For Each DBItem In Ports
                            ' Flags and the feature set are reset for each channel because the
                            ' variables are shared across iterations.
                            AllowCID = False
                            IsValid = False
                            FeatureSetObj = Nothing

                            'Get port settings.
                            MacNum = DBItem.MacNum
                            BoxName = DBItem.BoxName
                            DevType = DBItem.DevType
                            Channel = DBItem.Channel
                            DialCode = DBItem.DialCode
                            VersObj = DBItem.GetVersion()

                            'If name is empty, then just use the MAC number for display.
                            If (BoxName = "") Then BoxName = MacNum

                            'Check if feature set for this device was read successfully.
                            If (FeatureSets IsNot Nothing AndAlso FeatureSets.ContainsKey(MacNum)) Then
                                FeatureSetObj = FeatureSets(MacNum)
                            End If

                            'Check if the port index is valid.
                            If Not DEVINFO(DevType).HasSerialCards Then
                                ' Channels of devices without serial cards are always listed;
                                ' whether they allow a CID depends on features and firmware.
                                IsValid = True
                                AllowCID = DEVINFO(DevType).AllowChannelCID(FeatureSetObj, VersObj)

                            ElseIf (DEVINFO(DevType).CardInfo IsNot Nothing) Then

                                'Get list of serial card configs if config was
                                'read successfully and not already in the list.
                                If (SerialConfigs.ContainsKey(MacNum)) Then
                                    ' Serial card configs are read once per device and reused for
                                    ' that device's other channels.
                                    SerialCardConfigs = SerialConfigs(MacNum)
                                Else
                                    SerialCardConfigs = New List(Of Integer)
                                    If (dbAccess.SerialCards_GetConfig(MacNum, DevType, SerialCardConfigs)) Then
                                        SerialConfigs.Add(MacNum, SerialCardConfigs)
                                    Else
                                        ' A failed read is not cached, so it is retried for the
                                        ' device's next channel, and this channel is checked with
                                        ' no config.
                                        SerialCardConfigs = Nothing
                                    End If
                                End If

                                'Check that station is allowed.
                                If (DEVINFO(DevType).CardInfo.HasStation(Channel, SerialCardConfigs)) Then
                                    ' A card-based channel allows a CID only when the device
                                    ' allows it by features and version and the channel also has
                                    ' an input on the cards.
                                    IsValid = True

                                    'Check if this device allows CID number through a card that supports it.
                                    If (DEVINFO(DevType).AllowChannelCID(FeatureSetObj, VersObj) AndAlso _
                                            DEVINFO(DevType).CardInfo.HasInput(Channel, SerialCardConfigs)) Then
                                        AllowCID = True
                                    End If
                                End If
                            End If

                            'Add item to listview if it is valid.
                            If (IsValid) Then
                                ' An empty key would mean key building failed, and that channel is
                                ' skipped.
                                ItemKey = BuildItemKey(MacNum, Channel)
                                If (ItemKey.Length > 0) Then
                                    lvItem = New System.Windows.Forms.ListViewItem(BoxName)
                                    lvItem.Name = ItemKey
                                    ' Per-subitem styles are needed so that only the dial code
                                    ' cell changes color and font.
                                    lvItem.UseItemStyleForSubItems = False

                                    'Get the channel's CIDName.
                                    If (AllowCID) Then
                                        CIDName = DBItem.CIDName
                                    Else
                                        CIDName = String.Empty
                                    End If

                                    'Add sub items that are necessary for adding the item.
                                    PortNum = DEVINFO.GetPortIndexString(DevType, Channel, -1)
                                    ' These Add calls must follow the column constants at the top,
                                    ' BoxCol through CIDFlagCol, because other methods read the
                                    ' subitems by those indexes.
                                    lvItem.SubItems.Add(PortNum)                    'Port
                                    ' The channel number goes in Tag because the visible text is a
                                    ' port label; cmdAssign_Click reads it back with CInt.
                                    lvItem.SubItems(ChanCol).Tag = Channel          'channel value stored in tag
                                    lvItem.SubItems.Add(CIDName)                    'CID Name
                                    lvItem.SubItems.Add(DialCode)                   'Dial code
                                    lvItem.SubItems.Add(MacNum)                     'Serial num
                                    lvItem.SubItems.Add(CStr(DevType))              'Dev Type
                                    ' Stored as text and parsed again by Version.TryParse in
                                    ' cmdAssign_Click; a row whose text does not parse cannot be
                                    ' assigned.
                                    lvItem.SubItems.Add(VersObj.ToString)           'firmware version
                                    lvItem.SubItems.Add(CStr(AllowCID))             'CID flag

                                    'Check and highlight items that failed in the last attempt.
                                    If CommitFail AndAlso FailItems.Contains(ItemKey) Then
                                        ' Rows are checked before being added, so the user can
                                        ' retry the same set at once; only rows that already hold
                                        ' a code get the failure highlight.
                                        lvItem.Checked = True
                                        If (DialCode.Length > 0) Then
                                            lvItem.SubItems(CodeCol).ForeColor = FAIL_COLOR
                                            lvItem.SubItems(CodeCol).Font = m_ResultFont
                                        End If
                                    End If

                                    'Add item to listview.
                                    Me.lv1.Items.Add(lvItem)
                                End If
                            End If
                        Next

                    End If

                    'Format columns so that contents is visible.
                    Me.lv1.Columns(3).Width = -2

                    'Sort listview if sorting was done at some point.
                    If (m_ListSorter.DidColumnSort) Then m_ListSorter.SortListView(lv1)

                Catch ex As Exception
                    ' An error leaves any rows added so far in the list and reports failure to the
                    ' caller.
                    Success = False
                    Trace.WriteLine(ex.ToString)

                Finally
                    'Enable listview and make changes visibile.
                    lv1.Enabled = True
                    ' Runs even after an error, so the list never stays disabled or stuck in
                    ' update mode.
                    lv1.EndUpdate()

                End Try
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns the next code of CodeLength digits and advances m_CodeCounter past it; an empty
    ''' string means no code could be made. Sequential takes each counter value as is, while the
    ''' other methods skip values already used as dial codes or in conflict with a code translation.
    ''' For example, with length 4 and the counter at 42, "0042" is tried and the counter becomes
    ''' 43.
    ''' </summary>
    Private Function GetNextDialCode(ByVal CodeLength As Integer, ByVal MethodType As MethodTypes) As String

        Dim DialCode As String = ""
        Dim Done As Boolean
        Dim WorkCode As String

        Try
            ' A negative counter or a length outside 1 to 11 returns an empty string without
            ' touching the counter.
            If (m_CodeCounter >= 0 And CodeLength > 0 And CodeLength <= 11) Then

                While Not Done
                    'Convert code into a string.
                    WorkCode = CStr(m_CodeCounter)

                    'If the value is greater than the length of the code, then
                    'we can no longer generate codes, so exit function.
                    If (WorkCode.Length > CodeLength) Then
                        ' The counter is not advanced here, so every later call also returns an
                        ' empty string; for example, with length 4 the counter stops at 10000.
                        Done = True
                    Else
                        'Increment code for future calls.
                        m_CodeCounter += 1

                        'Add leading zeros, if necessary.
                        If (WorkCode.Length < CodeLength) Then WorkCode = LeadingZeros(WorkCode, CByte(CodeLength))

                        'Make sure the code is not too large to fit in a dial code.
                        If (WorkCode.Length <> CodeLength) Then
                            ' LeadingZeros is relied on to pad the text to CodeLength; any other
                            ' result ends the search with no code.
                            Done = True

                        ElseIf (MethodType = MethodTypes.Sequential) Then
                            ' Sequential returns the value even when it is already in use, which
                            ' is how that method can create conflicts.
                            Done = True
                            DialCode = WorkCode

                            'Double check that this code is not used as a regular dial code.
                        ElseIf (Not dbAccess.DialCodes_Used(WorkCode) AndAlso Not dbAccess.CodeTrans_CodeDoesConflict(WorkCode)) Then
                            ' A used or conflicting value does not end the loop; the counter has
                            ' already been advanced, so the next pass tries the following number
                            ' until a free one is found or the range runs out.
                            Done = True
                            DialCode = WorkCode

                        End If
                    End If
                End While
            End If

            Return DialCode

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""

        End Try

    End Function

#End Region

End Class
