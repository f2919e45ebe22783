Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

''' <summary>
''' Group membership editor for one device's channels. In single mode it edits one fixed channel and
''' closes on OK or Cancel. Otherwise a channel combo is shown and edits are saved whenever the
''' channel changes. Each save runs in a single transaction.
''' </summary>
Friend Class frmGroupsBox
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row Tag values. TAG_CHANGED marks rows whose auto codes SaveData must write.
    ''' </summary>
    Private Const TAG_NORMAL As String = "0"
    Private Const TAG_CHANGED As String = "1"

    Private COL_DTMF As Integer = 1
    Private COL_SIP As Integer = 2
    ''' <summary>
    ''' Shared across instances, so a form reopened for the same device can return to the last
    ''' channel.
    ''' </summary>
    Private Shared m_LastMacNum As String = ""
    Private Shared m_LastChannel As Integer = 0

    ''' <summary>
    ''' Design sizes and positions are saved in Load so SetDeviceType can restore them on each
    ''' reload.
    ''' </summary>
    Private m_OrigListHeight As Integer
    Private m_OrigSIPTextTop As Integer
    Private m_OrigSIPLabelTop As Integer

    Private m_ShowSingle As Boolean
    Private m_SingleChannel As Integer
    Private m_MacNum As String
    Private m_ChannelNum As Integer
    Private m_NumChannels As Integer
    Private m_DevType As Integer
    Private m_UseAutoDTMF As Boolean
    Private m_UseAutoSIP As Boolean
    Private m_HasScope As Boolean
    Private m_ListTracker As clsListItemTracker
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Starts True so events raised while InitializeComponent builds the controls are ignored.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = True
    Private m_Scaler As GuiScaler = New GuiScaler()

    Public Sub New()

        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' WinForms calls this during autoscaling. Each factor is passed to the scaler, and the
            ' list columns and button images are rescaled to match.
            m_Scaler.AdjustCurrentFactor(factor)
            GuiScaler.ScaleListViewColumns(Me.lv1, factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmGroupsBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True
            m_DevType = -1
            m_NumChannels = 0
            m_UseAutoDTMF = False
            m_UseAutoSIP = False
            m_HasScope = False

            m_OrigListHeight = lv1.Height
            m_OrigSIPTextTop = txtAutoSIP.Top
            m_OrigSIPLabelTop = lblAutoSIP.Top

            m_ListTracker = New clsListItemTracker(lv1)
            ' Upper limits on code length typed into the boxes.
            txtAutoDTMF.MaxLength = 64
            txtAutoSIP.MaxLength = 32
            SetChangedState(False)

            Call LoadData()

            ' load the disabled group icon only
            Me.Icon = My.Resources.BoxGray

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False  ' reset to allow processing
        End Try

    End Sub

    ''' <summary>
    ''' Shared, so it sets the remembered device and channel for every instance of this form.
    ''' </summary>
    Public Shared Sub SetLastChannel(ByVal Mac As String, ByVal Channel As Integer)
        Try
            m_LastMacNum = Mac
            m_LastChannel = Channel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SynchLastChannel()
        ' we'll allow both polycom and vcs config windows to share last channel selected
        Try
            ' Passes this form's remembered device and channel to frmPolycom.
            frmPolycom.SetLastChannel(m_LastMacNum, m_LastChannel)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Public Property ShowSingle() As Boolean
        Get
            Return m_ShowSingle
        End Get
        Set(ByVal Value As Boolean)
            m_ShowSingle = Value
        End Set
    End Property

    Public Property SingleChannel() As Integer
        Get
            Return m_SingleChannel
        End Get
        Set(ByVal Value As Integer)
            m_SingleChannel = Value
        End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            If ApplyChanges() Then
                ' In single mode the form closes only after a successful save. In multi-channel
                ' mode it stays open.
                If m_ShowSingle Then
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' In multi-channel mode the reload discards the edits and ends in the unchanged state.
            If m_ShowSingle Then
                Me.Close()
            Else
                ' Reload all the current settings for this box
                Call LoadGroupSettings(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Dim frm As frmCopySettings

        Try
            ' Pending edits are saved first so the copy works from what is on screen. If the save
            ' fails, nothing is copied.
            If ApplyChanges() Then
                Me.Cursor = Cursors.WaitCursor
                ' pass the current channel and let the copy function figure the rest
                frm = New frmCopySettings()
                frm.CopyType = frmCopySettings.CopyTypes.CopyGroupMems
                frm.MacNum = m_MacNum
                frm.ItemNum = m_ChannelNum
                frm.ShowDialog()
                frm.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Dim i As ListViewItem

        Try
            ' Skipped when every row is already checked. Otherwise each change raises ItemChecked
            ' and marks the form changed, and BeginUpdate holds redraws until all rows are done.
            If lv1.CheckedItems.Count <> lv1.Items.Count Then

                Try
                    lv1.BeginUpdate()
                    For Each i In lv1.Items
                        ToggleItemCheck(i, True)
                    Next i
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    lv1.EndUpdate()
                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Dim i As ListViewItem
        Try
            ' Skipped when nothing is checked. Otherwise each change raises ItemChecked and marks
            ' the form changed, and BeginUpdate holds redraws until all rows are done.
            If lv1.CheckedItems.Count > 0 Then
                Try
                    lv1.BeginUpdate()
                    For Each i In lv1.Items
                        ToggleItemCheck(i, False)
                    Next i
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    lv1.EndUpdate()
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click

        Dim LastPos As Integer

        Try
            If m_ShowSingle = False Then
                LastPos = cboChannel.SelectedIndex
                ' At the last channel nothing happens.
                If LastPos < (cboChannel.Items.Count - 1) Then
                    ' cboChannel_SelectedIndexChanged will handle the rest
                    cboChannel.SelectedIndex = LastPos + 1
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click

        Dim LastPos As Integer

        Try
            If m_ShowSingle = False Then
                LastPos = cboChannel.SelectedIndex
                If LastPos > 0 Then
                    ' cboChannel_SelectedIndexChanged will handle the rest
                    cboChannel.SelectedIndex = LastPos - 1
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClearAll.Click

        Dim RetVal As Boolean, DoCommit As Boolean
        Dim Answer As Integer, ErrMsg As String = ""
        Dim NewDTMF As Boolean, NewMembers As Boolean
        Dim UpdateList As List(Of String) = Nothing

        Try
            ' Note that since someone can actually remove themselves from a group via
            '   the Telos tool this update CAN alter page destination and access code assignments

            RetVal = True   ' assume success
            Answer = MsgBox("Clear Group Membership settings for ALL channels on this device?", CType(MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Clear All Channels")
            If (Answer = MsgBoxResult.Yes) Then
                Me.Cursor = Cursors.WaitCursor
                ' Both deletions, the update flag and the device-condition flags run in one
                ' transaction, which is committed only if every step succeeded.
                If dbAccess.Transaction_Begin(ErrMsg) = False Then
                    RetVal = False
                Else
                    ' Now perform the unclaimed dids updates but don't commit until we are ALL done
                    NewMembers = False          ' assume no change
                    ' The database calls below set these flags only when something was actually
                    ' removed. With nothing to clear, no update is requested.
                    NewDTMF = False             ' assume no change

                    ' 1. See if there are any Auto DTMF and SIP values to update
                    If (RetVal = True) Then
                        ' Either update all non-blank to blank for all channels
                        ' Note that any given group may already be all blank which is OK
                        If (dbAccess.GroupDTMF_DeleteBox(Me.m_MacNum, NewDTMF) = False) Then
                            RetVal = False
                        End If
                    End If
                    ' 2. See if there are any group membership settings to update
                    If (RetVal = True) Then
                        ' Now remove all settings:
                        If (dbAccess.GroupMemList_RemoveBox(Me.m_MacNum, NewMembers) = False) Then
                            RetVal = False
                        End If
                    End If
                    If (RetVal = True) Then
                        ' Set update request if necessary
                        If ((NewMembers = True) Or (NewDTMF = True)) Then
                            If (dbAccess.Boxes_SetUpdateRequired(True, Me.m_MacNum) = False) Then
                                RetVal = False
                            End If
                        End If
                    End If
                    If (RetVal = True) Then
                        If (NewMembers = True) Then
                            ' Membership changes also flag other devices through GroupMemList.
                            ' UpdateList receives them for the main form.
                            If (dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupMemList, UpdateList) = False) Then
                                RetVal = False
                            End If
                        End If
                    End If
                    If (RetVal = False) Then
                        dbAccess.Transaction_Rollback()
                    Else
                        DoCommit = dbAccess.Transaction_Commit()    ' try to commit the changes
                        If (DoCommit = True) Then
                            ' SUCCESS!
                            ' Refresh to lv1 group listing to show changes
                            Me.LoadGroupSettings(True)
                            ' The main form is notified only after a successful commit.
                            If ((NewMembers = True) Or (NewDTMF = True)) Then
                                frmMaine.DefInstance.SetUpdateRequired(True, Me.m_MacNum)
                            End If
                            If (NewMembers = True) Then
                                frmMaine.DefInstance.SetListUpdateRequired(True, UpdateList)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' If there was an error then rollback the changes if possible
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            ' Shown for any failure after the user answered Yes, including a failed begin or an
            ' exception, since DoCommit is True only after a commit. Answer stays 0 if the
            ' exception came before the question.
            If (Answer = MsgBoxResult.Yes And DoCommit = False) Then
                MsgBox("Group membership settings could not be cleared for all channels.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try

    End Sub

    Private Sub cmdClearAuto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClearAuto.Click

        Dim RetVal As Boolean
        Dim ListID As String = "", CurDTMF As String = "", CurSIP As String = ""
        Dim TrackItem As ListViewItem = Nothing

        Try
            ' Gather the current checked/enabled members for this group
            ' More than one can be selected at a time
            If (m_UseAutoDTMF Or m_UseAutoSIP) Then
                ' Clear Auto works only on a single selected row. With none or several selected,
                ' ListID stays empty and the message below is shown.
                If (lv1.SelectedItems.Count = 1) Then
                    ' Get the highlighted group
                    TrackItem = lv1.SelectedItems(0)
                    ListID = TrackItem.Name
                    CurDTMF = TrackItem.SubItems(COL_DTMF).Text
                    CurSIP = TrackItem.SubItems(COL_SIP).Text
                End If
                If (String.IsNullOrWhiteSpace(ListID) = True) Then
                    MsgBox("A group must be selected in order to clear its settings.", MsgBoxStyle.Exclamation, "Group Required")
                Else
                    If (m_UseAutoDTMF = True And String.IsNullOrWhiteSpace(CurDTMF) = False) Then
                        TrackItem.SubItems(COL_DTMF).Text = ""
                        RetVal = True
                    End If

                    If (m_UseAutoSIP = True And String.IsNullOrWhiteSpace(CurSIP) = False) Then
                        TrackItem.SubItems(COL_SIP).Text = ""
                        RetVal = True
                    End If
                    ' The tag and changed state are set before unchecking. Unchecking raises
                    ' lv1_ItemChecked, and only SetChangedState(False) resets tags, so TAG_CHANGED
                    ' survives until SaveData writes the cleared codes.
                    If (RetVal = True) Then
                        ' update the display tag
                        TrackItem.Tag = TAG_CHANGED

                        ' Make sure we load the object before we uncheck whjcih will clear the Tag value
                        SetChangedState(True)
                        ' set highlight to disabled state
                        ToggleItemCheck(TrackItem, False)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSetAuto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSetAuto.Click

        Dim RetVal As Boolean
        Dim ListID As String = "", CurDTMF As String = "", CurSIP As String = ""
        Dim NewDTMF As String = "", NewSIP As String = ""
        Dim TrackItem As ListViewItem = Nothing

        Try
            ' Gather the current checked/enabled members for this group
            ' More than one can be selected at a time
            If (m_UseAutoDTMF Or m_UseAutoSIP) Then
                ' RetVal starts True so each validation below runs only while the previous one
                ' passed. No row changes until every active code is valid.
                RetVal = True
                If (lv1.SelectedItems.Count = 1) Then
                    ' Get the highlighted group
                    TrackItem = lv1.SelectedItems(0)
                    ListID = TrackItem.Name
                    CurDTMF = TrackItem.SubItems(COL_DTMF).Text
                    CurSIP = TrackItem.SubItems(COL_SIP).Text
                End If
                If (String.IsNullOrWhiteSpace(ListID) = True) Then
                    RetVal = False
                    MsgBox("A group must be selected in order to continue.", MsgBoxStyle.Exclamation, "Group Required")
                Else
                    If m_UseAutoDTMF And RetVal = True Then
                        ' The second argument of AllDTMFDigits differs for DTMF and SIP. The two
                        ' messages below list the characters each one accepts.
                        NewDTMF = Trim(txtAutoDTMF.Text)
                        ' verify its validity
                        If (AllDTMFDigits(NewDTMF, True) = False) Then
                            RetVal = False
                            MsgBox("The following characters are allowed for DTMF:  0-9 * # ,", MsgBoxStyle.Exclamation, "Invalid Characters")
                        End If
                    End If

                    If m_UseAutoSIP And RetVal = True Then
                        NewSIP = Trim(txtAutoSIP.Text)
                        ' verify its validity
                        If (AllDTMFDigits(NewSIP, False) = False) Then
                            RetVal = False
                            MsgBox("The following characters are allowed for SIP:  0-9 * #", MsgBoxStyle.Exclamation, "Invalid Characters")
                        End If
                    End If

                    If m_UseAutoDTMF And RetVal = True Then
                        ' The row is tagged only when the text really differs, so setting the same
                        ' code again does not mark the form changed.
                        If (NewDTMF <> CurDTMF) Then
                            TrackItem.SubItems(COL_DTMF).Text = NewDTMF
                            ' update the display tag
                            TrackItem.Tag = TAG_CHANGED
                            SetChangedState(True)
                        End If
                    End If
                    If m_UseAutoSIP And RetVal = True Then
                        If (NewSIP <> CurSIP) Then
                            TrackItem.SubItems(COL_SIP).Text = NewSIP
                            ' update the display tag
                            TrackItem.Tag = TAG_CHANGED
                            SetChangedState(True)
                        End If

                    End If
                    ' The check box follows the codes. A non-blank new code checks the group, and
                    ' blanking a code that was set unchecks it. With auto DTMF only, pressing Set
                    ' Auto with an empty box on a row holding "12" clears the code and unchecks
                    ' the group. A code whose feature is off stays empty, so only the active codes
                    ' decide.
                    If (RetVal = True) Then
                        ' test for clearing or setting the 'checked' state
                        If (String.IsNullOrWhiteSpace(NewDTMF) = False Or _
                            String.IsNullOrWhiteSpace(NewSIP) = False) Then
                            ToggleItemCheck(TrackItem, True)
                        ElseIf (m_UseAutoDTMF And String.IsNullOrWhiteSpace(CurDTMF) = False) Then
                            ToggleItemCheck(TrackItem, False)
                        ElseIf (m_UseAutoSIP And String.IsNullOrWhiteSpace(CurSIP) = False) Then
                            ToggleItemCheck(TrackItem, False)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cboChannel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboChannel.SelectedIndexChanged
        Dim ResetCombo As Boolean
        Dim SaveSucceeded As Boolean, SavedMsgAlreadyShown As Boolean
        Dim TempIgnore As Boolean
        Dim PreviousSelected As Integer
        Try
            ResetCombo = True
            Dim UserAsked As Boolean = False
            PreviousSelected = Me.m_ChannelNum
            If (m_IgnoreClicks = False) Then
                ' Try to save any updates the user has made before loading the new items
                SaveSucceeded = SaveData(SavedMsgAlreadyShown)
                If (SaveSucceeded = False) Then
                    If (SavedMsgAlreadyShown = True) Then
                        ' the current selection cannot be saved and the user opted NOT to continue editing
                        ResetCombo = False
                    Else
                        ' the current selection cannot be saved - ask the user if we should continue anyway
                        UserAsked = True
                        If (MsgBox("The data for Channel " & CStr(PreviousSelected + 1) & " could not be saved.  Do you want to continue?", CType(MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Data Error") <> MsgBoxResult.Yes) Then
                            ' The user does NOT want to continue with this selection - reset the combo 
                            ResetCombo = False
                        End If
                    End If
                End If
                If (ResetCombo = False) Then
                    Try
                        TempIgnore = Me.m_IgnoreClicks
                        Me.m_IgnoreClicks = True
                        ' PreviousSelected is a channel number, not a combo index, so the combo is
                        ' restored by item value. Clicks are ignored meanwhile so this reselection
                        ' does not re-enter the handler and try to save again.
                        If (SelectComboByValue(cboChannel, PreviousSelected) = False) Then
                            ' should never happen
                            ResetCombo = True
                            If (UserAsked = True) Then
                                MsgBox("Unable to restore the previously selected channel at this time.", MsgBoxStyle.Exclamation, "Data Error")
                            End If
                        End If
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        Me.m_IgnoreClicks = TempIgnore
                    End Try
                End If
            End If

            ' defines which lines to display auto DTMF and SIP codes for
            If (Me.m_ShowSingle = False) Then
                ' This also runs while clicks are ignored during setup, so the channel is tracked
                ' even when nothing is saved or loaded.
                Me.m_ChannelNum = GetSelectedChannel()
                m_LastChannel = m_ChannelNum
                SynchLastChannel()
            End If

            ' load the rest of the form data
            If (Me.m_IgnoreClicks = False And ResetCombo = True) Then
                ' When the old channel was restored, this load is skipped so the unsaved edits
                ' stay on screen. m_ChannelNum was set above from the restored selection, so it
                ' still names the edited channel.
                Call LoadGroupSettings(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            SetNavButtonStates()
        End Try
    End Sub

    Private Sub lv1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv1.ItemChecked
        Try
            If (m_IgnoreClicks = False) Then
                ' Checks made while no channel is selected do not mark the form changed.
                If (Me.m_ChannelNum >= 0) Then
                    ' set up that data as modifiable
                    SetChangedState(True)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lv1.KeyPress
        Try
            ' A valid key typed in the list replaces the text box content with that one character
            ' and moves focus there, so typing continues in the box. When both codes are enabled,
            ' keys go to DTMF only.
            If (m_UseAutoDTMF = True) Then
                If (AllDTMFDigits(e.KeyChar, True) = True) Then
                    ' copy the key to the DTMF text box
                    txtAutoDTMF.Text = e.KeyChar
                    txtAutoDTMF.Focus()
                    txtAutoDTMF.SelectionStart = Len(txtAutoDTMF.Text)
                End If
            ElseIf (m_UseAutoSIP = True) Then
                If (AllDTMFDigits(e.KeyChar, False) = True) Then
                    ' copy the key to the SIP text box
                    txtAutoSIP.Text = e.KeyChar
                    txtAutoSIP.Focus()
                    txtAutoSIP.SelectionStart = Len(txtAutoSIP.Text)
                End If
            End If
            ' Every key is marked handled, so the ListView's own type-to-find never moves the
            ' selection.
            e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub lv1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lv1.SelectedIndexChanged
        Try
            ' The code editor is enabled only for exactly one selected row. Otherwise the boxes
            ' are emptied and disabled.
            If (m_UseAutoDTMF Or m_UseAutoSIP) AndAlso lv1.SelectedItems.Count = 1 Then
                ' update the FORM with the current auto DTMF/SIP values
                txtAutoDTMF.Text = lv1.SelectedItems(0).SubItems(COL_DTMF).Text
                txtAutoSIP.Text = lv1.SelectedItems(0).SubItems(COL_SIP).Text
                txtAutoDTMF.Enabled = True
                txtAutoSIP.Enabled = True
                cmdSetAuto.Enabled = True
                cmdClearAuto.Enabled = True
            Else
                txtAutoDTMF.Text = ""
                txtAutoSIP.Text = ""
                txtAutoDTMF.Enabled = False
                txtAutoSIP.Enabled = False
                cmdSetAuto.Enabled = False
                cmdClearAuto.Enabled = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtAutoDTMF_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoDTMF.KeyPress
        Try
            Dim KeyAscii As Int32
            KeyAscii = AscW(e.KeyChar)
            ' A KeyAscii of zero after this call means the character was rejected.
            Call Allow_DTMFChars_Only(KeyAscii, True)
            If (KeyAscii = 0) Then
                ' suppress the keypress
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub txtAutoSIP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoSIP.KeyPress
        Try
            Dim KeyAscii As Int32
            KeyAscii = AscW(e.KeyChar)
            Call Allow_DTMFChars_Only(KeyAscii, False)
            If (KeyAscii = 0) Then
                ' suppress the keypress
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboChannel.KeyDown, cmdClearAll.KeyDown, cmdNext.KeyDown, cmdPrevious.KeyDown, lv1.KeyDown, txtAutoSIP.KeyDown, txtAutoDTMF.KeyDown, cmdNone.KeyDown, cmdAll.KeyDown, cmdSetAuto.KeyDown, cmdClearAuto.KeyDown
        ' block the up/down keys from changing the combo contents when focus has shifted to any other control
        Try
            ' PageUp and PageDown on any of the listed controls step through channels. Changing
            ' SelectedIndex runs cboChannel_SelectedIndexChanged, which saves the current channel
            ' first. Handled stops the control from also acting on the key.
            If (m_ShowSingle = False And (e.KeyCode = Keys.PageUp Or e.KeyCode = Keys.PageDown)) Then
                Dim LastPos As Integer = cboChannel.SelectedIndex
                If (e.KeyCode = Keys.PageUp) Then
                    If (LastPos > 0) Then
                        cboChannel.SelectedIndex = LastPos - 1
                    End If
                Else
                    If LastPos < (cboChannel.Items.Count - 1) Then
                        cboChannel.SelectedIndex = LastPos + 1
                    End If
                End If
                e.Handled = True
                ' for any text box, the cursor should be at the beginning so the next formatting action doesn't alter the format
                If Me.ActiveControl.GetType Is GetType(TextBox) Then
                    CType(Me.ActiveControl, TextBox).SelectionStart = 0
                    CType(Me.ActiveControl, TextBox).SelectionLength = Len(Me.ActiveControl.Text)  ' select all the text in the current field
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when there was nothing to save. The generic error is shown only when SaveData
    ''' has not already shown one.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        Dim RetVal As Boolean
        Dim SavedMsgAlreadyShown As Boolean
        Try
            RetVal = SaveData(SavedMsgAlreadyShown)
            If (RetVal = False And SavedMsgAlreadyShown = False) Then
                MsgBox("The Group Membership settings for this channel could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            ApplyChanges = RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ApplyChanges = RetVal
        End Try
    End Function

    Private Function GetSelectedChannel() As Integer
        Dim RetVal As Integer
        ' Returns -1 when nothing is selected or the item cannot be read. In single mode it
        ' returns the fixed channel.
        RetVal = -1
        Try
            If (m_ShowSingle = True) Then
                RetVal = m_SingleChannel
            Else
                If (cboChannel.SelectedItem IsNot Nothing) Then
                    RetVal = CType(cboChannel.SelectedItem, clsItemForList).ItemVal
                End If
            End If
            GetSelectedChannel = RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            GetSelectedChannel = -1
        End Try
    End Function

    Public Function LoadData() As Boolean
        Dim RetVal As Boolean
        Dim DevVersion As Version
        Dim PageDest As DeviceEnums.HW_PageDest
        Dim IFMode As DeviceEnums.UPIPageModes
        Dim DevSet As FeatureSet = Nothing
        Dim DB_Box As dbBox = Nothing

        Try
            RetVal = True   ' assume success

            ' This BeginUpdate covers the whole load, which is why LoadGroupSettings is called
            ' with False and does not nest its own.
            lv1.BeginUpdate()
            If dbAccess.Boxes_GetItem(DB_Box, Me.m_MacNum) = False Then
                RetVal = False
                m_DevType = -1
                m_NumChannels = 0
                m_UseAutoDTMF = False
                m_UseAutoSIP = False
                m_HasScope = False
            Else
                m_UseAutoDTMF = False
                m_UseAutoSIP = False
                DevVersion = DB_Box.GetVersion
                m_DevType = DB_Box.DevType
                m_NumChannels = DB_Box.Channels
                m_HasScope = DEVINFO(m_DevType).ScopeDefs.HasFeature(DevVersion)
                Dim fts As List(Of DeviceEnums.FeatureTypes) = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.ValGateway)
                ' The list is extended so the feature set read below also carries SIP_AutoDTMF
                ' next to the group features.
                fts.Add(DeviceEnums.FeatureTypes.SIP_AutoDTMF)
                If dbAccess.Features_GetDeviceSet(DevSet, Me.m_MacNum, fts, False) = False Then
                    RetVal = False
                Else
                    If (DEVINFO(m_DevType).PropType = DeviceEnums.PropTypes.UPI) Then
                        PageDest = CType(dbAccess.HWSettings_GetPageDest(Me.m_MacNum), DeviceEnums.HW_PageDest)
                        IFMode = CType(dbAccess.UPIProps_GetIFMode(Me.m_MacNum), DeviceEnums.UPIPageModes)
                    Else
                        ' Devices without UPI properties pass zero for both settings.
                        PageDest = CType(0, DeviceEnums.HW_PageDest)
                        IFMode = CType(0, DeviceEnums.UPIPageModes)
                    End If
                    m_UseAutoDTMF = DEVINFO(m_DevType).UseGroupAutoDTMF(DevSet, DevVersion, PageDest, IFMode)
                    m_UseAutoSIP = DEVINFO(m_DevType).UseGroupAutoSIP(DevSet, DevVersion, IFMode)
                End If
            End If

            ' Order matters here. SetDeviceType needs the auto flags set above and clears the rows
            ' and columns. SetupChannelList sets m_ChannelNum, SetAvailableGroups adds the rows,
            ' and LoadGroupSettings needs both. Every step runs even after an earlier failure, and
            ' the result is False if any one failed.
            If (SetDeviceType() = False) Then
                RetVal = False
            End If

            If (SetupChannelList() = False) Then
                RetVal = False
            End If

            ' Add applicable groups for this VIP
            If (SetAvailableGroups() = False) Then
                RetVal = False
            End If

            ' Insert the settings for this channel from the database
            If (LoadGroupSettings(False) = False) Then
                RetVal = False
            End If

            LoadData = RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False
        Finally
            ' Runs even after a failure, so the group box and buttons are shown only when the
            ' channel combo has entries.
            SetupFormState()

            ' Recorded so that reopening the form for the same device restores the last channel in
            ' SetupChannelList.
            m_LastMacNum = m_MacNum
            SynchLastChannel()
            lv1.EndUpdate()
        End Try
    End Function

    Private Function LoadGroupSettings(ByVal BlockUpdates As Boolean) As Boolean
        Dim RetVal As Boolean
        Dim AutoDTMF As String, AutoSIP As String, GroupID As String
        Dim SaveIgnore As Boolean
        Dim TrackItem As ListViewItem
        Dim ChannelDTMF As List(Of dbGroupDTMF) = Nothing
        Dim GroupMemberList As Dictionary(Of String, dbGroupMember) = Nothing

        Try
            RetVal = True   ' assume success
            ' The caller's ignore state is restored in Finally, so callers such as cmdCancel_Click
            ' keep their own setting once this returns.
            SaveIgnore = m_IgnoreClicks
            m_IgnoreClicks = True

            If (BlockUpdates = True) Then
                lv1.BeginUpdate()
            End If
            ' Insert the settings for this channel from the database
            ' First clear all the CHECKED and AUTODTMF values - we'll fill them in
            If lv1.Items.Count > 0 Then
                ' Every row is reset first so values from the previous channel never carry over to
                ' this one.
                For Each TrackItem In lv1.Items
                    TrackItem.Checked = False
                    TrackItem.Tag = TAG_NORMAL
                    TrackItem.SubItems(COL_DTMF).Text = ""
                    TrackItem.SubItems(COL_SIP).Text = ""
                Next
                ' Now set the CHECKED items in the group listing for the channel
                If (dbAccess.GroupMemList_GetLoadedByBox(Me.m_MacNum, GroupMemberList) = False) Then
                    RetVal = False
                Else
                    ' With no channel selected (-1), all rows stay unchecked.
                    If (GroupMemberList.Count > 0) And (Me.m_ChannelNum >= 0) Then
                        Dim ListEnum As Dictionary(Of String, dbGroupMember).Enumerator = GroupMemberList.GetEnumerator
                        While ListEnum.MoveNext
                            With ListEnum.Current.Value
                                GroupID = .GroupID
                                If (.IsMember(Me.m_ChannelNum) = True) Then
                                    ' Rows are found by GroupID, which SetAvailableGroups stores
                                    ' as the item Name. Groups left out by the scope filter have
                                    ' no row and are skipped.
                                    TrackItem = m_ListTracker.GetItem(GroupID)
                                    ' verify the GroupID appears in the list - it SHOULD, but we're safe this way
                                    If TrackItem IsNot Nothing Then
                                        TrackItem.Checked = True
                                        ' Leave the change status alone
                                    End If
                                End If
                            End With
                        End While
                    End If
                End If
                ' Next load the DTMF and SIP for the channel and apply them to the LIST items
                If (m_UseAutoDTMF Or m_UseAutoSIP) Then
                    If (dbAccess.GroupDTMF_GetByChannel(ChannelDTMF, Me.m_MacNum, Me.m_ChannelNum) = False) Then
                        RetVal = False
                    Else
                        If (ChannelDTMF.Count > 0) Then
                            For Each MemberDTMF As dbGroupDTMF In ChannelDTMF
                                TrackItem = Nothing
                                GroupID = MemberDTMF.GroupID
                                AutoDTMF = MemberDTMF.AutoDTMF
                                AutoSIP = MemberDTMF.AutoSIP
                                ' Blank stored codes are skipped, so their cells stay empty from
                                ' the reset above.
                                If (String.IsNullOrWhiteSpace(AutoDTMF) = False Or
                                    String.IsNullOrWhiteSpace(AutoSIP) = False) Then
                                    TrackItem = m_ListTracker.GetItem(GroupID)
                                    If TrackItem IsNot Nothing Then
                                        If (String.IsNullOrWhiteSpace(AutoDTMF) = False) Then
                                            TrackItem.SubItems(COL_DTMF).Text = AutoDTMF
                                        End If
                                        If (String.IsNullOrWhiteSpace(AutoSIP) = False) Then
                                            TrackItem.SubItems(COL_SIP).Text = AutoSIP
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            If (m_UseAutoSIP = True) Then
                ' Width -2 makes a ListView column fill the remaining width when it is the last
                ' column. The column sized here is always the last one SetDeviceType added: SIP
                ' whenever SIP is shown, otherwise DTMF.
                lv1.Columns.Item(COL_SIP).Width = -2
            ElseIf (m_UseAutoDTMF = True) Then
                lv1.Columns.Item(COL_DTMF).Width = -2
            End If

            ' Refreshes the auto text boxes, since the selected row's codes may have changed.
            Call lv1_SelectedIndexChanged(lv1, New System.EventArgs())

            LoadGroupSettings = RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadGroupSettings = False
        Finally
            ' The load always ends in the unchanged state, even when part of it failed. All tags
            ' return to TAG_NORMAL, and in multi-channel mode Apply and Cancel are disabled.
            SetChangedState(False)
            If (BlockUpdates = True) Then
                lv1.EndUpdate()
            End If
            m_IgnoreClicks = SaveIgnore
        End Try
    End Function

    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim RetVal As Boolean, FoundMember As Boolean, NewMember As Boolean
        Dim NewDTMF As String, NewSIP As String, GroupID As String
        Dim ErrMsg As String = ""
        Dim Updated As Boolean, DTMFUpdated As Boolean, MembersUpdated As Boolean
        Dim TrackItem As ListViewItem
        Dim OldMember As dbGroupMember, NewMemberObj As dbGroupMember
        Dim UpdateList As List(Of String) = Nothing
        Dim GroupMemberList As Dictionary(Of String, dbGroupMember) = Nothing

        Try
            RetVal = True   ' assume success
            ' MsgShown is reset here. Callers show their own error message while it stays False.
            MsgShown = False
            Updated = False
            MembersUpdated = False

            ' Must be in the device mode to allow setting this data
            If (Me.m_InfoChanged = True) Then
                If (lv1.Items.Count > 0) Then
                    ' The listing contains at least one group
                    If (Me.m_ChannelNum < 0) Then
                        ' The selected item is corrupted
                        RetVal = False
                    Else
                        Me.Cursor = Cursors.WaitCursor
                        ' The stored membership is read once, before the transaction, and each row
                        ' is compared against this snapshot.
                        If dbAccess.GroupMemList_GetLoadedByBox(Me.m_MacNum, GroupMemberList) = False Then
                            RetVal = False
                        Else
                            ' Start a transaction since data in 2 tables (at least) may be updated
                            ' When all else is done then commit them at the end
                            If dbAccess.Transaction_Begin(ErrMsg) = False Then
                                RetVal = False
                            Else
                                ' Loop through each item in the list and save its states in the database
                                ' Only save the data if the autoDTMF for any channel has changed
                                For Each TrackItem In lv1.Items
                                    OldMember = Nothing
                                    NewMemberObj = Nothing
                                    FoundMember = False
                                    NewMember = False
                                    DTMFUpdated = False
                                    GroupID = TrackItem.Name
                                    If (RetVal = True) Then
                                        ' First handle the MEMBERS flag for this group for this channel
                                        ' Try to get the object from the database
                                        If GroupMemberList.ContainsKey(GroupID) = True Then
                                            OldMember = GroupMemberList(GroupID)
                                        Else
                                            OldMember = Nothing
                                            ' it's not there either due to placeholder or no records at all
                                        End If
                                        NewMember = TrackItem.Checked

                                        If (OldMember Is Nothing) Then
                                            FoundMember = False
                                        Else
                                            FoundMember = OldMember.IsMember(Me.m_ChannelNum)
                                        End If

                                        If (FoundMember <> NewMember) Then
                                            ' Either a new member is added or the existing member is being disabled
                                            If (OldMember Is Nothing) Then
                                                OldMember = New dbGroupMember(Me.m_NumChannels)
                                                OldMember.MacNum = "00-00-00-00-00-00"
                                                OldMember.ItemMac = Me.m_MacNum
                                                OldMember.GroupID = GroupID
                                            End If
                                            ' The clone is changed and the untouched OldMember is
                                            ' passed alongside it, so OldMember must not be
                                            ' modified here. A group with no stored record first
                                            ' gets a new object sized to the device channel count.
                                            NewMemberObj = OldMember.Clone
                                            If (NewMemberObj.SetMember(Me.m_ChannelNum, NewMember) = False) Then
                                                RetVal = False
                                            ElseIf dbAccess.GroupMemList_UpdateMembers(OldMember, NewMemberObj) = False Then
                                                RetVal = False
                                            Else
                                                Updated = True
                                                MembersUpdated = True
                                            End If
                                        End If
                                    End If
                                    ' Now handle the AUTO settings for this group
                                    If (RetVal = True) Then
                                        If (Me.m_UseAutoDTMF = True Or Me.m_UseAutoSIP = True) Then
                                            ' Membership above is compared for every group, but
                                            ' auto codes are written only for rows marked
                                            ' TAG_CHANGED. A row edited by Set Auto or Clear Auto
                                            ' must keep that tag until this save.
                                            If (TrackItem.Tag = TAG_CHANGED) Then ' it has been modified
                                                ' Get the list of the actual changes
                                                DTMFUpdated = False
                                                ' for merge channel setting purposes, we'll always use the locally selected channel as the source
                                                NewDTMF = TrackItem.SubItems(Me.COL_DTMF).Text
                                                NewSIP = TrackItem.SubItems(Me.COL_SIP).Text
                                                If (dbAccess.GroupDTMF_Set(Me.m_MacNum, Me.m_ChannelNum, GroupID, NewDTMF, NewSIP, DTMFUpdated) = False) Then
                                                    RetVal = False
                                                Else
                                                    If (DTMFUpdated = True) Then
                                                        Updated = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The first failure ends the loop and the whole transaction is
                                    ' rolled back below, so no group of this channel is saved
                                    ' partially.
                                    If (RetVal = False) Then
                                        ' stop processing more info if an error occurs
                                        Exit For
                                    End If
                                Next
                                If (RetVal = True) Then
                                    ' Now perform the unclaimed dids updates but don't commit until we are ALL done
                                    If (Updated = True) Then
                                        ' Updated covers both membership and auto code changes.
                                        ' Only membership changes also flag other devices through
                                        ' GroupMemList below.
                                        If (dbAccess.Boxes_SetUpdateRequired(True, Me.m_MacNum) = False) Then
                                            RetVal = False
                                        End If
                                    End If
                                End If
                                If (RetVal = True) Then
                                    If (MembersUpdated = True) Then
                                        If (dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.GroupMemList, UpdateList) = False) Then
                                            RetVal = False
                                        End If
                                    End If
                                End If
                                If (RetVal = False) Then
                                    dbAccess.Transaction_Rollback()
                                Else
                                    RetVal = dbAccess.Transaction_Commit()    ' try to commit the changes
                                    If (RetVal = True) Then
                                        ' The changed state is cleared only after the commit. A
                                        ' failed save leaves m_InfoChanged True and the edits on
                                        ' screen, so the next Apply or channel change tries again.
                                        SetChangedState(False)
                                        ' SUCCESS!
                                        If (Updated = True) Then
                                            ' The main form hears about pending device updates
                                            ' only after the commit, so it never shows an update
                                            ' for data that was rolled back.
                                            frmMaine.DefInstance.SetUpdateRequired(True, Me.m_MacNum)
                                        End If
                                        If (MembersUpdated = True) Then
                                            frmMaine.DefInstance.SetListUpdateRequired(True, UpdateList)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            SaveData = RetVal
        Catch ex As Exception
            ' if there was an error then rollback the changes if possible
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
            SaveData = False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Function SetAvailableGroups() As Boolean
        Dim RetVal As Boolean, SaveIgnore As Boolean
        Dim Index As Integer
        Dim DispStr As String
        Dim NewItem As ListViewItem
        Dim GroupsList As List(Of dbGroup) = Nothing

        Try
            ' With an empty MacNum no groups are read, the list stays empty and True is returned.
            RetVal = True   ' assume success
            SaveIgnore = m_IgnoreClicks
            m_IgnoreClicks = True
            ' Sorting is off so rows keep the order returned by Groups_GetByBox.
            lv1.Sorting = Windows.Forms.SortOrder.None
            lv1.ListViewItemSorter = Nothing

            ' must clear the internal list before we can update the screen
            If m_ListTracker.ClearList() = False Then
                RetVal = False
            ElseIf (Me.m_MacNum.Length > 0) Then

                ' Find all the groups that this box can support
                If (dbAccess.Groups_GetByBox(m_MacNum, GroupsList)) = False Then
                    RetVal = False
                ElseIf (GroupsList.Count > 0) Then

                    For Index = 0 To GroupsList.Count - 1
                        ' VIP-310 - we need to display those groups that this device can 'support'
                        ' If the device supports scope, we'll display all the groups
                        ' If not, we'll only display the default and universal groups

                        ' The tool apparently does NOT filter the default and universal groups - they
                        ' automatically come with 'devices/firmware'
                        ' Default group will always include the user and universal group will match only for the device firmware version

                        If m_HasScope Or (Not m_HasScope And GroupsList(Index).ScopeID = 0) Then

                            ' Without scope support, only groups with ScopeID 0 get a row.
                            DispStr = GroupsList(Index).ToString
                            NewItem = New ListViewItem(DispStr)
                            NewItem.Name = GroupsList(Index).GroupID ' the 'hidden value'
                            NewItem.Checked = False
                            NewItem.Tag = TAG_NORMAL    ' used to track new/changed item status
                            ' Both sub-items are always added, whatever the device uses, so
                            ' COL_DTMF and COL_SIP (1 and 2 in either order) are always valid
                            ' indexes.
                            NewItem.SubItems.Add("")      ' 1. DTMF
                            NewItem.SubItems.Add("")      ' 2. SIP
                            If (m_ListTracker.AddItem(NewItem) = False) Then
                                RetVal = False
                            End If
                        End If
                    Next
                End If
            End If
            SetAvailableGroups = RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetAvailableGroups = False
        Finally
            m_IgnoreClicks = SaveIgnore
        End Try
    End Function

    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean

        Try
            m_InfoChanged = ChangedState
            ' In single mode OK and Cancel stay enabled because they close the form. In
            ' multi-channel mode they are enabled only while changes are pending, and the main
            ' form is told.
            If (m_ShowSingle = True) Then
                cmdApply.Enabled = True
                cmdCancel.Enabled = True
            Else
                cmdApply.Enabled = ChangedState
                cmdCancel.Enabled = ChangedState
                frmMaine.DefInstance.SetChangesPending(ChangedState)
            End If

            ' Reset the CHANGE flag to no changes for all items
            If (ChangedState = False) Then
                ' Only clearing resets the row tags. Setting True leaves existing TAG_CHANGED
                ' marks as they are.
                For Each item As ListViewItem In lv1.Items
                    item.Tag = TAG_NORMAL
                Next
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetDeviceType() As Boolean
        Dim RetVal As Boolean, SaveIgnore As Boolean
        Dim NewWidth As Integer, ScrollBarWidth As Integer
        Try
            RetVal = True   ' assume success
            SaveIgnore = m_IgnoreClicks
            m_IgnoreClicks = True
            ' The tracker is cleared before lv1.Clear so it keeps no rows that are about to be
            ' removed. lv1.Clear drops both rows and columns, so this must run before
            ' SetAvailableGroups.
            m_ListTracker.ClearList()

            ' wipe out any prior settings
            lv1.Clear()
            lv1.Columns.Clear()
            lv1.HeaderStyle = ColumnHeaderStyle.Nonclickable
            lv1.View = View.Details
            ' Note that VIP-306 only uses auto-SIP OR auto-DTMF
            ' VIP-308 uses DTMF for both autoDTMF and autoSIP
            If m_UseAutoSIP = True And m_UseAutoDTMF = False Then
                ' When only auto SIP is used, SIP takes sub-item 1 so it sits under the one code
                ' column added below, and sub-item 2 has no column. This is why COL_DTMF and
                ' COL_SIP are fields, not constants. Every sub-item access must go through them,
                ' never through fixed indexes.
                COL_SIP = 1
                COL_DTMF = 2
            Else
                COL_DTMF = 1
                COL_SIP = 2
            End If

            If (m_UseAutoDTMF = True Or m_UseAutoSIP = True) Then
                ' Specific to VIP-1x2B ONLY:
                lblAutoDTMF.Visible = m_UseAutoDTMF
                txtAutoDTMF.Visible = m_UseAutoDTMF
                lblAutoSIP.Visible = m_UseAutoSIP
                txtAutoSIP.Visible = m_UseAutoSIP

                If (m_UseAutoDTMF = True) Then
                    lblAutoSIP.Top = m_OrigSIPLabelTop
                    txtAutoSIP.Top = m_OrigSIPTextTop
                Else
                    ' With no DTMF row, the SIP label and box move up into the DTMF row. The
                    ' positions saved in Load put them back on a later reload.
                    lblAutoSIP.Top = lblAutoDTMF.Top
                    txtAutoSIP.Top = txtAutoDTMF.Top
                End If

                PanelAuto.Visible = True

                ' Set the column widths
                lv1.Height = m_OrigListHeight ' size it to automatically show all auto settings
                ' The Group column takes 40% and the code columns share the rest. With lv1.Width
                ' 500, Group gets 200, then 150 each when both codes are shown, or 300 for one.
                Dim ColSize As Integer = CInt(lv1.Width * 0.4)
                lv1.Columns.Add("Group", ColSize, System.Windows.Forms.HorizontalAlignment.Left)
                If m_UseAutoDTMF = True And m_UseAutoSIP = True Then
                    NewWidth = (lv1.Width - ColSize) \ 2
                Else
                    NewWidth = lv1.Width - ColSize
                End If
                If (m_UseAutoDTMF = True) Then
                    lv1.Columns.Add("Auto DTMF", NewWidth, System.Windows.Forms.HorizontalAlignment.Left)
                End If
                If m_UseAutoSIP = True Then
                    lv1.Columns.Add("Auto SIP", NewWidth, System.Windows.Forms.HorizontalAlignment.Left)
                End If
            Else
                ' for every other device, both DTMF and SIP are unchecked
                ' They might do some day
                PanelAuto.Visible = False
                ' return the list to its original state including the auto panel
                lv1.Height = m_OrigListHeight + PanelAuto.Height

                ' Make the column fill the ListView control
                ScrollBarWidth = SystemInformation.VerticalScrollBarWidth
                ' With the auto panel hidden, the list grows over it: 368 + 64 = 432 at design
                ' size. The single column leaves room for the vertical scroll bar plus a scaled
                ' margin of 5, so no horizontal scroll bar appears. For example, width 500 with a
                ' 17 pixel scroll bar gives 478.
                ScrollBarWidth = ScrollBarWidth + m_Scaler.ScaleWidthByCurrent(5)
                lv1.Columns.Add("Group", lv1.Width - ScrollBarWidth, System.Windows.Forms.HorizontalAlignment.Left)
            End If

            SetDeviceType = RetVal
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetDeviceType = False
        Finally
            m_IgnoreClicks = SaveIgnore
        End Try

    End Function

    Private Function SetNavButtonStates() As Boolean
        Dim LastPos As Integer
        Try
            LastPos = cboChannel.SelectedIndex

            ' Both buttons are disabled in single mode, with no selection, or with at most one
            ' channel.
            If m_ShowSingle Or LastPos < 0 Or cboChannel.Items.Count <= 1 Then
                cmdPrevious.Enabled = False
                cmdNext.Enabled = False
            Else
                If LastPos > 0 Then
                    cmdPrevious.Enabled = True
                Else
                    cmdPrevious.Enabled = False
                End If
                If LastPos < (cboChannel.Items.Count - 1) Then
                    cmdNext.Enabled = True
                Else
                    cmdNext.Enabled = False
                End If
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub SetupButtonImages()
        Try
            If (m_Scaler.UseLargeImages = True) Then
                ' In single mode OK and Cancel stay text-only, matching SetupFormState. This is
                ' re-run on each rescale so the image size follows the scaler.
                cmdApply.Image = If(m_ShowSingle, Nothing, My.Resources.ApplyLarge)
                cmdCancel.Image = If(m_ShowSingle, Nothing, My.Resources.CancelLarge)
                cmdNext.Image = My.Resources.NavNextLarge
                cmdPrevious.Image = My.Resources.NavPreviousLarge
            Else
                cmdApply.Image = If(m_ShowSingle, Nothing, My.Resources.ApplySmall)
                cmdCancel.Image = If(m_ShowSingle, Nothing, My.Resources.CancelSmall)
                cmdNext.Image = My.Resources.NavNextSmall
                cmdPrevious.Image = My.Resources.NavPreviousSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function SetupChannelList() As Boolean
        Dim RetVal As Boolean, SaveIgnore As Boolean
        Dim IsSerialName As Boolean
        Dim i As Integer, j As Integer
        Dim PortDesc As String
        Dim ChannelIndex As Integer
        Dim OldChannel As Integer
        Dim UsesSerialCards As Boolean
        Dim SerialCardConfig As List(Of Integer) = Nothing
        Dim ChannelDescs As Dictionary(Of Integer, String) = Nothing
        Dim ListString As System.Text.StringBuilder

        Try
            RetVal = True   ' assume success
            SaveIgnore = m_IgnoreClicks
            ' Setting SelectedIndex below raises cboChannel_SelectedIndexChanged. With clicks
            ' ignored, that handler neither saves nor loads.
            m_IgnoreClicks = True
            cboChannel.Items.Clear()
            cboChannel.BeginUpdate()

            If (m_ShowSingle = True) Then
                ' for the single item case , no need to look up the available channel numbers
                cboChannel.Items.Add(New clsItemForList(m_SingleChannel, CStr(m_SingleChannel + 1)))
                cboChannel.SelectedIndex = 0
            ElseIf m_NumChannels > 0 And m_DevType >= 0 Then
                ' This is the normal way for building a listing - We need to build the list of channels supported
                UsesSerialCards = DEVINFO(m_DevType).HasSerialCards
                ' The remembered channel is reused only for the same device. Otherwise the
                ' selection starts at channel index 0.
                If m_LastMacNum = m_MacNum Then
                    OldChannel = m_LastChannel
                Else
                    OldChannel = 0
                End If

                ' NOTE that for VIPx02B the channel list will simply be channel 1
                dbAccess.Channels_GetDescs(m_MacNum, ChannelDescs)

                ' to reduce memory usage we load the card config 'as needed' 
                ' when we build the descriptions for each channel
                If (UsesSerialCards = True) Then
                    If (dbAccess.SerialCards_GetConfig(m_MacNum, m_DevType, SerialCardConfig) = False) Then
                        RetVal = False
                    End If
                End If

                If (RetVal = True) Then
                    ListString = New System.Text.StringBuilder(100)
                    For i = 1 To m_NumChannels
                        ' VIP-207 - ignore any channel number not supported by an install serial card port
                        IsSerialName = False
                        ' ChannelIndex is zero-based while the loop counts from 1 to
                        ' m_NumChannels.
                        ChannelIndex = i - 1
                        If (UsesSerialCards = False) Then
                            IsSerialName = True
                        Else
                            ' If at least one of the ports on the card has a non-blank name, include the channel number

                            ' 180105 - with the introduction of capabilities for each type of card/port
                            ' misconfigurations may stall the tool
                            If (DEVINFO(m_DevType).CardInfo IsNot Nothing) Then
                                ' On devices with serial cards, a channel is listed only when the
                                ' card configuration reports group memberships for it. Without
                                ' CardInfo the channel is left out.
                                If DEVINFO(m_DevType).CardInfo.HasGroupMems(ChannelIndex, SerialCardConfig) = True Then
                                    IsSerialName = True
                                End If
                            End If
                        End If
                        If (IsSerialName = True) Then
                            ' for all other devices, the box number plus channel is shown
                            ListString.Clear()
                            ListString.Append(DEVINFO.GetPortIndexString(m_DevType, ChannelIndex, -1))
                            If (ChannelDescs IsNot Nothing AndAlso ChannelDescs.ContainsKey(ChannelIndex) = True) Then
                                ' once added you can reference with the channel number as the key value
                                PortDesc = ChannelDescs(ChannelIndex)
                                If Len(PortDesc) > 0 Then
                                    ListString.Append(" - ")
                                    ListString.Append(PortDesc)
                                End If
                            End If
                            j = cboChannel.Items.Add(New clsItemForList(ChannelIndex, ListString.ToString))
                            If (OldChannel = ChannelIndex) Then
                                cboChannel.SelectedIndex = j
                            End If
                        End If
                    Next
                    ' If the remembered channel was not listed, the first listed channel is
                    ' selected.
                    If cboChannel.SelectedIndex < 0 Then
                        If cboChannel.Items.Count > 0 Then
                            cboChannel.SelectedIndex = 0
                        End If
                    End If
                End If
            End If

            cboChannel.EndUpdate()

            ' defines which channel to display auto DTMF and SIP codes for
            If (m_ShowSingle = True) Then
                m_ChannelNum = m_SingleChannel
            Else
                ' Show Auto DTMF & Auto SIP for ALL devices but channels are only relevant to some
                m_ChannelNum = GetSelectedChannel()
            End If
            ' m_ChannelNum is -1 when the combo is empty, and later loads then leave every row
            ' unchecked.
            m_LastChannel = m_ChannelNum
            SynchLastChannel()

            SetupChannelList = RetVal
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupChannelList = False
        Finally
            cboChannel.EndUpdate()
            SetNavButtonStates()
            m_IgnoreClicks = SaveIgnore
        End Try
    End Function

    Private Function SetupFormState() As Boolean
        Dim Description As String
        Dim Offset As Integer

        Try
            If m_ShowSingle = True Then
                cmdCopy.Visible = False
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
                cboChannel.Visible = False
                cmdApply.Text = "&OK"
                cmdPrevious.Visible = False
                cmdNext.Visible = False
                cmdApply.Image = Nothing
                cmdApply.TextAlign = ContentAlignment.MiddleCenter
                cmdApply.TextImageRelation = TextImageRelation.Overlay
                cmdCancel.Image = Nothing
                cmdCancel.TextAlign = ContentAlignment.MiddleCenter
                cmdCancel.TextImageRelation = TextImageRelation.Overlay
                Me.AcceptButton = cmdApply
                ' replace the channel with one selected
                Dim sb As New System.Text.StringBuilder(100)
                sb.Append("Channel ")
                sb.Append(DEVINFO.GetPortIndexString(m_DevType, m_ChannelNum, -1))
                Description = dbAccess.Channels_GetDesc(Me.m_MacNum, Me.m_ChannelNum)
                If Len(Description) > 0 Then
                    sb.Append(" - ")
                    sb.Append(Description)
                End If
                lblChannel.Text = sb.ToString

            Else
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                cboChannel.Visible = True
                ' Keeps the design gap between Cancel and Apply (278 - 194 = 84) and right-aligns
                ' the buttons, using Clear All's left position as the margin. With the design
                ' sizes Cancel lands at 549 - 78 - 8 = 463, Apply at 379 and Copy at 295.
                Offset = (cmdCancel.Left - cmdApply.Left)
                cmdCancel.Left = PanelButtons.Width - cmdCancel.Width - cmdClearAll.Left ' right side of panel (with a margin)
                cmdApply.Left = cmdCancel.Left - Offset
                cmdApply.Text = "&Apply"
                cmdCopy.Left = cmdApply.Left - Offset
                cmdCopy.Visible = True
                cmdPrevious.Visible = True
                cmdNext.Visible = True
                ' In multi-channel mode Enter triggers Set Auto, so a code typed into a box is
                ' applied to the selected row.
                AcceptButton = cmdSetAuto
                lblChannel.Text = "Channel :"
            End If

            ' With no channels, nothing is shown.
            If (cboChannel.Items.Count = 0) Then
                GroupBox1.Visible = False
                PanelButtons.Visible = False
                cmdClearAll.Visible = False
            Else
                GroupBox1.Visible = True
                PanelButtons.Visible = True
                cmdClearAll.Visible = Not m_ShowSingle
            End If

            SetupFormState = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetupFormState = False
        End Try
    End Function

    Private Sub ToggleItemCheck(ByRef lvItem As ListViewItem, ByVal CheckedState As Boolean)
        Try
            ' Assigning only when the state differs keeps ItemChecked from firing, so rows already
            ' in the wanted state do not mark the form changed.
            If lvItem.Checked <> CheckedState Then
                lvItem.Checked = CheckedState
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
