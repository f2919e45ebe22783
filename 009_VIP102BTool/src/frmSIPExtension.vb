' Provides a modal dialog that adds one SIP extension, adds a numeric range of them, or edits one,
' on the SIP trunk channel of the device identified by MacNum. The caller sets MacNum, EditMode
' and, for editing, EditNum before showing it. Load reads the device record and version, sets
' controls up for the features that version has, and then LoadData fills in defaults or the stored
' record and its audio groups. Control events mark the form changed only while m_IgnoreClicks is
' off. OK runs SaveData, which validates through VerifyData, builds the extension and audio-group
' records, and writes them in one database transaction. After a committed save, ExtensionRecs
' holds the records written; Cancel or a failed save leaves it empty.
Imports VoipDataAccess.DataItems

Friend Class frmSIPExtension
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' AddExt creates one extension. AddRange creates one extension per number between the lower
    ''' and upper boxes, with the description hidden. EditExt rewrites the existing extension whose
    ''' number is EditNum.
    ''' </summary>
    Public Enum EditModes As Integer
        AddExt
        AddRange
        EditExt
    End Enum

    ''' <summary>
    ''' Key for every dbAccess call in this form. SetAvailableGroups fails when it is empty.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' Set from DEVINFO for the box's device type and m_VersObj by InitializeAskGroup. It stays
    ''' False when no box record was found. The checkbox is still honoured when a stored record
    ''' already has AskGroup set.
    ''' </summary>
    Private m_HasAskGroup As Boolean
    ''' <summary>
    ''' Set by SetupFwdBusy. When False, the forward-busy box is hidden, not verified and saved as
    ''' an empty string.
    ''' </summary>
    Private m_HasBusyVals As Boolean
    ''' <summary>
    ''' Set by SetupCtrlTimers. When False, the timer combos are hidden and SaveData stores the
    ''' device defaults instead of the combo text.
    ''' </summary>
    Private m_HasCtrlTimers As Boolean
    ''' <summary>
    ''' Per-device Store and Play limit from DEVINFO. Every limit check is guarded by "&gt; 0", so 0
    ''' (no box record) enforces no limit and hides the info icon.
    ''' </summary>
    Private m_MaxStorePlay As Integer
    Private m_EditMode As EditModes
    ''' <summary>
    ''' Extension number passed with the MAC and trunk channel to lookups and queries. SetupMode
    ''' forces it to 0 in both add modes, so a stale value from the caller is not used when adding.
    ''' </summary>
    Private m_EditNum As Integer = 0
    ''' <summary>
    ''' When False, SaveData returns success without touching the database. That is why Load and
    ''' LoadData reset it after filling the controls.
    ''' </summary>
    Private m_InfoChanged As Boolean = False
    ''' <summary>
    ''' True while code, not the user, changes controls, so the change handlers do not set
    ''' m_InfoChanged. Methods that set it save the previous value and restore it, so nested use
    ''' (Load calling LoadData) keeps it on until the outer caller finishes.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = False
    Private m_Scaler As New GuiScaler
    Private m_GroupsTracker As clsListItemTracker
    ''' <summary>
    ''' Mirror of the checked group IDs (the ListViewItem.Name values). lvGroups_ItemChecked updates
    ''' it even while clicks are ignored, so the warning icon and the None button also reflect
    ''' checks made by code.
    ''' </summary>
    Private m_GroupsChecked As HashSet(Of String)

    ''' <summary>
    ''' The extension ID and description as loaded in edit mode. SaveData compares them with the
    ''' saved values to decide whether the SIP address list must be synchronised.
    ''' </summary>
    Private m_CurrExtensionID As String = ""
    Private m_CurrDescription As String = ""

    ''' <summary>
    ''' Device version used for every HasFeature check and for InitDefaults. It falls back to
    ''' VersFuncs.DefaultVersion when the box record cannot be read.
    ''' </summary>
    Private m_VersObj As System.Version = Nothing
    Private m_BoxRec As dbBox = Nothing
    ''' <summary>
    ''' Created in Load. After a commit it is replaced by the list that was saved; otherwise it is
    ''' cleared, so callers only see records that reached the database.
    ''' </summary>
    Private m_ExtensionRecs As List(Of dbSIPExtension) = Nothing

    ''' <summary>
    ''' Lets the base class scale first, then records the factor in m_Scaler so UseLargeImages
    ''' reflects the new scale before the icons are chosen again.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: the box record and version are needed by InitializeControls, whose feature
    ''' flags, group items and combo contents LoadData then relies on.
    ''' </summary>
    Private Sub frmSIPExtension_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' Set before anything else so the events raised while the controls are filled do not
            ' mark the form as changed.
            m_IgnoreClicks = True

            m_ExtensionRecs = New List(Of dbSIPExtension)
            m_GroupsTracker = New clsListItemTracker(lvGroups)
            m_GroupsChecked = New HashSet(Of String)

            Me.Icon = My.Resources.BoxGray

            ' When the box is missing, the form still opens with the default version. The feature
            ' setups then report failure and leave their features hidden.
            If Not dbAccess.Boxes_GetItem(m_BoxRec, m_MacNum) Then
                m_BoxRec = Nothing
                m_VersObj = VoipDeviceInfo.VersFuncs.DefaultVersion
            Else
                m_VersObj = m_BoxRec.GetVersion
            End If

            InitializeControls()
            LoadData()

            ' Puts the description first in the tab order when editing.
            If Me.EditMode = frmSIPExtension.EditModes.EditExt Then
                txtDesc.TabIndex = 0
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Runs even after an exception, so a form the user has not touched saves nothing on
            ' OK.
            SetChangedState(False)
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Read during Load, so it must be set before the form is shown. Changing it afterwards does
    ''' not reconfigure the controls.
    ''' </summary>
    Public Property EditMode As EditModes
        Get
            Return m_EditMode
        End Get
        Set(value As EditModes)
            m_EditMode = value
        End Set
    End Property

    ''' <summary>
    ''' Only meaningful with EditModes.EditExt. SetupMode resets it to 0 in the add modes.
    ''' </summary>
    Public Property EditNum As Integer
        Get
            Return m_EditNum
        End Get
        Set(value As Integer)
            m_EditNum = value
        End Set
    End Property

    ''' <summary>
    ''' Read after the dialog closes with OK. In edit mode it holds the single edited record. After
    ''' an OK with no changes it is empty.
    ''' </summary>
    Public ReadOnly Property ExtensionRecs As List(Of dbSIPExtension)
        Get
            Return m_ExtensionRecs
        End Get
    End Property

    ''' <summary>
    ''' Must be set before the form is shown; Load uses it to fetch the box record and its groups.
    ''' </summary>
    Public Property MacNum As String
        Get
            Return m_MacNum
        End Get
        Set(value As String)
            m_MacNum = value
        End Set
    End Property

    ''' <summary>
    ''' SetAllGroups marks the form changed only if at least one item actually toggled.
    ''' </summary>
    Private Sub cmdAll_Click(sender As System.Object, e As System.EventArgs) Handles cmdAll.Click

        Try
            SetAllGroups(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(sender As System.Object, e As System.EventArgs) Handles cmdNone.Click
        Try
            SetAllGroups(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Cleared so a caller reading ExtensionRecs after Cancel finds no records.
            m_ExtensionRecs.Clear()
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog closes only when SaveData succeeds. Otherwise it stays open so the user can
    ''' correct the input. Skipped or capped range entries are reported after the save has already
    ''' been committed.
    ''' </summary>
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click

        Dim MsgShown As Boolean
        Dim MaxReached As Boolean
        Dim ProxyAddress As String = ""
        Dim SkippedExts As List(Of String) = Nothing
        Dim ResultsStr As String
        Dim AnySkipped As Boolean
        Dim Index As Integer
        Dim DataSaved As Boolean

        Try
            '   save data changes
            '   -----------------
            DataSaved = SaveData(MsgShown, MaxReached, ProxyAddress, SkippedExts)
            ' VerifyData shows its own message or conflict dialog and sets MsgShown. The generic
            ' message covers failures that displayed nothing, such as database lookups.
            If DataSaved = False Then
                If MsgShown = False Then
                    ResultsStr = "The SIP Extensions could not be modified at this time."
                    MsgBox(ResultsStr, MsgBoxStyle.Exclamation, "Data Error")
                End If

                ' The Finally block still runs, but DataSaved is False, so DialogResult is not set
                ' and the form stays open.
                Exit Sub
            End If

            '   report on skipped extensions (if any)
            '   -------------------------------------
            ResultsStr = ""
            AnySkipped = False
            ' SkippedExts is only filled in AddRange mode, with range values that match an
            ' existing SIP base address under the proxy.
            If SkippedExts IsNot Nothing AndAlso SkippedExts.Count > 0 Then
                AnySkipped = True
            End If

            If MaxReached Then
                ResultsStr = "The max of " & CStr(MAX_SIP_EXTENSIONS) & " extensions on this device has been reached."
            End If

            ' Only the max-reached case with nothing skipped uses a plain message box. Any skipped
            ' list goes into the scrollable frmTextMessage. For example, max reached plus skipped
            ' "102" and "105" gives the max sentence, a blank line, the conflict sentence, then
            ' one line per ID.
            If MaxReached And AnySkipped = False Then
                MsgBox(ResultsStr, MsgBoxStyle.Information, "Max Reached")

            Else
                If AnySkipped Then
                    If Len(ResultsStr) > 0 Then ResultsStr &= vbNewLine & vbNewLine
                    ResultsStr &= "The following extensions were skipped because they would conflict " & _
                                  "with SIP addresses that are already present for the "
                    ' The proxy is named only when IsDefinedAddress accepts it; otherwise the text
                    ' refers to the given SIP Server generically.
                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(ProxyAddress) Then
                        ResultsStr &= "SIP Server '" & ProxyAddress & "'." & vbNewLine
                    Else
                        ResultsStr &= "given SIP Server:" & vbNewLine
                    End If

                    For Index = 0 To SkippedExts.Count - 1
                        ResultsStr &= vbNewLine & SkippedExts.Item(Index)
                    Next
                End If

                If Len(ResultsStr) > 0 Then
                    Dim tmpObj As New frmTextMessage
                    tmpObj.MessageString = ResultsStr
                    tmpObj.MessageTitle = "Results"
                    tmpObj.ShowDialog()
                    tmpObj.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' DataSaved is also True when nothing had changed, because SaveData returns success
            ' early. OK therefore closes the dialog in that case with an empty ExtensionRecs.
            If DataSaved Then Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End Try
    End Sub

    ''' <summary>
    ''' Checking Ask Group disables the static group list and changes which warning applies, so both
    ''' states are refreshed.
    ''' </summary>
    Private Sub chkAskGroup_CheckedChanged(sender As Object, e As EventArgs) Handles chkAskGroup.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetGroupListState()
                SetGroupWarnState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Night ring hides pre-announce and the Store and Play controls, so their visibility is
    ''' recomputed.
    ''' </summary>
    Private Sub chkNightRing_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkNightRing.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetNightRingState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The play count is only editable while Store and Play is checked.
    ''' </summary>
    Private Sub chkStorePlay_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkStorePlay.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetPlayCountState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The set is updated before the m_IgnoreClicks test so checks made by LoadData and
    ''' SetAllGroups are still tracked. HashSet.Add and Remove ignore duplicates and absent IDs.
    ''' </summary>
    Private Sub lvGroups_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvGroups.ItemChecked
        Dim GroupID As String
        Try
            GroupID = e.Item.Name
            If e.Item.Checked = True Then
                m_GroupsChecked.Add(GroupID)
            Else
                m_GroupsChecked.Remove(GroupID)
            End If

            If m_IgnoreClicks = False Then
                SetChangedState(True)
                SetGroupWarnState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for inputs that only need to flag the form as changed, with no dependent
    ''' control states.
    ''' </summary>
    Private Sub SetInfoChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged, _
                                                                                                   txtFwdBusy.TextChanged, _
                                                                                                   txtLowerExt.TextChanged, _
                                                                                                   txtUpperExt.TextChanged, _
                                                                                                   cboAnnounce.SelectedIndexChanged, _
                                                                                                   cboCallTimer.TextChanged, _
                                                                                                   cboIdleTimeout.TextChanged, _
                                                                                                   cboPlayCount.SelectedIndexChanged, _
                                                                                                   chkPreAnnounce.CheckedChanged

        Try
            If m_IgnoreClicks = False Then SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtDesc_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDesc.KeyPress
        Dim KeyAscii As Integer

        Try
            ' The helper receives the key code. A value of 0 afterwards means the character is
            ' rejected, and Handled stops it reaching the text box.
            KeyAscii = AscW(e.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On any exception the keystroke is discarded rather than let through unchecked.
            e.Handled = True
        End Try
    End Sub

    Private Sub txtFwdBusy_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtFwdBusy.KeyPress
        Dim KeyAscii As Integer

        Try
            KeyAscii = AscW(e.KeyChar)
            ' The True argument selects a different character set from the one used for the
            ' extension box, where False is passed.
            Allow_SIP_Chars_Only(KeyAscii, True)
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub Extension_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtLowerExt.KeyPress, txtUpperExt.KeyPress
        Dim KeyAscii As Integer

        Try
            KeyAscii = AscW(e.KeyChar)
            ' Range bounds are parsed with Val into Long values, so only digits are accepted
            ' there. Single extensions accept SIP characters.
            If m_EditMode = EditModes.AddRange Then
                Allow_Digits_Only(KeyAscii)
            Else
                Allow_SIP_Chars_Only(KeyAscii, False)
            End If
            If KeyAscii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Clamps to the CALL_TIMER_MIN to CALL_TIMER_MAX range. For example, CALL_TIMER_MAX + 5
    ''' returns CALL_TIMER_MAX, and a value inside the range is returned unchanged. It is used both
    ''' in VerifyData and when building the saved record.
    ''' </summary>
    Private Function AdjustCallTimer(CallTimer As Integer) As Integer

        If CallTimer < CALL_TIMER_MIN Then
            CallTimer = CALL_TIMER_MIN

        ElseIf CallTimer > CALL_TIMER_MAX Then
            CallTimer = CALL_TIMER_MAX
        End If

        Return CallTimer
    End Function

    ''' <summary>
    ''' Same clamp as AdjustCallTimer but against the IDLE_TIMEOUT bounds. For example,
    ''' IDLE_TIMEOUT_MIN - 1 becomes IDLE_TIMEOUT_MIN.
    ''' </summary>
    Private Function AdjustIdleTimeout(IdleTimeout As Integer) As Integer

        If IdleTimeout < IDLE_TIMEOUT_MIN Then
            IdleTimeout = IDLE_TIMEOUT_MIN

        ElseIf IdleTimeout > IDLE_TIMEOUT_MAX Then
            IdleTimeout = IDLE_TIMEOUT_MAX
        End If

        Return IdleTimeout
    End Function

    ''' <summary>
    ''' Fills the call timer combo with the stepped values. The combo stays editable, so VerifyData
    ''' still normalises typed text.
    ''' </summary>
    Private Function FillCallTimer() As Boolean

        Try
            cboCallTimer.BeginUpdate()
            cboCallTimer.Items.Clear()

            ' Limits typed text to as many characters as CALL_TIMER_MAX has digits.
            cboCallTimer.MaxLength = Len(CStr(CALL_TIMER_MAX))

            ' The loop includes both ends only if CALL_TIMER_MAX is reachable from CALL_TIMER_MIN
            ' in whole steps; otherwise the last item is the largest step below it.
            For Index As Integer = CALL_TIMER_MIN To CALL_TIMER_MAX Step CALL_TIMER_STEP
                cboCallTimer.Items.Add(Index)
            Next

            ' Provisional text. LoadData replaces it with the device default or the stored value.
            cboCallTimer.Text = CStr(DEF_CALL_TIMER_NORM)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' EndUpdate is in Finally so the combo resumes drawing even when filling fails.
            cboCallTimer.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Idle timeout counterpart of FillCallTimer, using the IDLE_TIMEOUT constants and
    ''' DEF_IDLE_TIMEOUT_NORM.
    ''' </summary>
    Private Function FillIdleTimeout() As Boolean

        Try
            cboIdleTimeout.BeginUpdate()
            cboIdleTimeout.Items.Clear()

            cboIdleTimeout.MaxLength = Len(CStr(IDLE_TIMEOUT_MAX))

            For Index As Integer = IDLE_TIMEOUT_MIN To IDLE_TIMEOUT_MAX Step IDLE_TIMEOUT_STEP
                cboIdleTimeout.Items.Add(Index)
            Next

            cboIdleTimeout.Text = CStr(DEF_IDLE_TIMEOUT_NORM)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            cboIdleTimeout.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when there is no box record, leaving m_HasAskGroup False.
    ''' </summary>
    Private Function InitializeAskGroup() As Boolean

        Try
            Dim ReturnVal As Boolean = True

            m_HasAskGroup = False
            If m_BoxRec Is Nothing Then
                ReturnVal = False
            Else
                m_HasAskGroup = DEVINFO(m_BoxRec.DevType).SIPAskGroup.HasFeature(m_VersObj)
            End If

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each setup step runs even if an earlier one failed. The result is False if any step failed.
    ''' SetupMode comes first so the field limits and visibility match the mode before the feature
    ''' setups run.
    ''' </summary>
    Private Function InitializeControls() As Boolean

        Dim ReturnVal As Boolean = True

        Try
            ' The announce combo is hidden and, as the code stands, only filled here and selected
            ' in LoadData. SaveData does not read it.
            lblAnnounce.Visible = False
            cboAnnounce.Visible = False

            If Not SetupMode() Then ReturnVal = False
            If Not SetupCtrlTimers() Then ReturnVal = False
            If Not SetupFwdBusy() Then ReturnVal = False
            If Not InitializeAskGroup() Then ReturnVal = False
            If Not SetAvailableGroups() Then ReturnVal = False

            cboPlayCount.Items.Clear()
            ' Play counts 1 to 4. Index 0 selects 1, which is also the count stored whenever Store
            ' and Play is off.
            For Index As Integer = 1 To 4
                cboPlayCount.Items.Add(Index)
            Next

            cboPlayCount.SelectedIndex = 0

            cboAnnounce.Items.Clear()
            ' Each item pairs a numeric value with its text. LoadData selects by the value
            ' returned from AnnounceValue.
            cboAnnounce.Items.Add(New clsItemForList(0, "Available"))
            cboAnnounce.Items.Add(New clsItemForList(1, "All (Receive busy if unavailable)"))
            cboAnnounce.Items.Add(New clsItemForList(2, "All (Override if unavailable)"))
            cboAnnounce.SelectedIndex = 0

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets every input to its default, applies device defaults, and in edit mode overlays the
    ''' stored record and checks its audio groups. The Finally block then derives all dependent
    ''' control states. It returns False on a missing box record or a failed lookup, but the
    ''' controls remain usable.
    ''' </summary>
    Public Function LoadData() As Boolean

        Dim ReturnVal As Boolean = True
        ' Saved so that a call nested inside Load, which already ignores clicks, does not switch
        ' ignoring off early.
        Dim LastState As Boolean = m_IgnoreClicks
        Dim DeviceType As Integer
        Dim ListState As String
        Dim SingleItem As dbSIPExtension = Nothing
        Dim GroupsList As List(Of String) = Nothing
        Dim GroupID As String
        Dim NewItem As ListViewItem
        Dim AnnounceVal As Integer

        Try
            m_IgnoreClicks = True

            ' Cleared first so a repeated call cannot leave values from a previous record.
            txtDesc.Text = ""
            txtLowerExt.Text = ""
            txtUpperExt.Text = ""
            txtFwdBusy.Text = ""
            chkStorePlay.Checked = False
            cboPlayCount.SelectedIndex = 0
            cboAnnounce.SelectedIndex = 0
            chkNightRing.Checked = False
            chkAskGroup.Checked = False
            chkPreAnnounce.Checked = True
            cboIdleTimeout.Text = CStr(DEF_IDLE_TIMEOUT_NORM)
            cboCallTimer.Text = CStr(DEF_CALL_TIMER_NORM)
            m_MaxStorePlay = 0
            m_CurrExtensionID = ""
            m_CurrDescription = ""

            '   set device based defaults
            '   -------------------------
            If m_BoxRec Is Nothing Then
                ReturnVal = False
            Else
                DeviceType = m_BoxRec.DevType
                m_MaxStorePlay = DEVINFO(DeviceType).MaxStorePlay

                cboIdleTimeout.Text = CStr(DEVINFO(DeviceType).DefaultIdleTimeout)
                cboCallTimer.Text = CStr(DEVINFO(DeviceType).DefaultCallTimer)
            End If

            If m_MaxStorePlay > 0 Then
                ListState = "A max of " & m_MaxStorePlay & " identities on a single device " & _
                            "can use Store and Play."
                ToolTip1.SetToolTip(pbStorePlay, ListState)
            Else
                ToolTip1.SetToolTip(pbStorePlay, "")
            End If

            If m_EditMode = EditModes.EditExt Then
                '   get existing item
                '   -----------------
                If Not dbAccess.SIPExtensions_GetItem(SingleItem, m_MacNum, SIP_TRUNK_CHANNEL, m_EditNum) Then
                    ReturnVal = False

                Else
                    ' Captured for SaveData's address-sync decision.
                    m_CurrExtensionID = SingleItem.ExtensionID
                    m_CurrDescription = SingleItem.Description

                    txtLowerExt.Text = SingleItem.ExtensionID
                    txtDesc.Text = SingleItem.Description
                    txtFwdBusy.Text = SingleItem.FwdBusy

                    cboIdleTimeout.Text = CStr(SingleItem.IdleTimeout)
                    cboCallTimer.Text = CStr(SingleItem.CallTimer)

                    ' A stored AskGroup flag is loaded even on a device without the feature, so
                    ' SetupForAskGroup then shows the checkbox and the user can see and clear it.
                    If m_HasAskGroup Or SingleItem.AskGroup Then
                        chkAskGroup.Checked = SingleItem.AskGroup
                    End If

                    ' A night-ring record keeps pre-announce checked and leaves Store and Play at
                    ' its default. Those controls are hidden by SetNightRingState while night ring
                    ' is on.
                    If SingleItem.NightRing Then
                        chkNightRing.Checked = True
                        chkPreAnnounce.Checked = True
                    Else
                        chkNightRing.Checked = False
                        chkPreAnnounce.Checked = SingleItem.PreAnnounce
                        chkStorePlay.Checked = SingleItem.StorePlay
                        SelectComboValue(cboPlayCount, SingleItem.PlayCount)
                    End If

                    AnnounceVal = SingleItem.AnnounceValue(False)
                    SelectComboByValue(cboAnnounce, AnnounceVal)
                End If

                '   get groups values that are selected
                '   -----------------------------------
                If lvGroups.Items.Count > 0 Then
                    If Not dbAccess.SIPAudioGroups_GetGroups(m_MacNum, SIP_TRUNK_CHANNEL, m_EditNum, GroupsList) Then
                        ReturnVal = False

                    ElseIf GroupsList IsNot Nothing AndAlso GroupsList.Count > 0 Then
                        For Each GroupID In GroupsList
                            ' Stored group IDs that are not in the current list (for example,
                            ' filtered out by scope) are silently ignored.
                            NewItem = m_GroupsTracker.GetItem(GroupID)
                            If NewItem IsNot Nothing Then
                                ' Checking the item raises ItemChecked, which adds the ID to
                                ' m_GroupsChecked even though clicks are ignored.
                                NewItem.Checked = True
                            End If
                        Next GroupID
                    End If
                End If
            End If

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Dependent states are computed after the controls hold their final values. The
            ' changed flag is cleared last, because filling the controls may have set it. The
            ' inner Try makes sure m_IgnoreClicks is restored even if a state update throws.
            Try
                SetupForAskGroup()
                SetGroupListState()
                SetGroupWarnState()
                SetNightRingState()
                SetStorePlayState()
                SetChangedState(False)

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)

            Finally
                m_IgnoreClicks = LastState
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Returns True on a committed save, or when nothing changed. MsgShown tells the caller whether
    ''' the user has already seen an error. MaxReached, ProxyAddress and SkippedExts feed the report
    ''' in cmdOK_Click.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean, _
                              ByRef MaxReached As Boolean, _
                              ByRef ProxyAddress As String, _
                              ByRef SkippedExts As List(Of String)) As Boolean

        Dim ReturnVal As Boolean = True
        Dim Reason As String = ""
        Dim TransChan As Integer
        Dim DeviceType As Integer
        Dim FieldStr As String
        Dim BaseID As String
        Dim GroupID As String
        Dim AddTemplate As dbSIPExtension = Nothing
        Dim NewItem As dbSIPExtension = Nothing
        Dim ChanItem As dbSIPChannel = Nothing
        Dim tmpGroupRec As dbSIPAudioGroup = Nothing
        Dim Index1 As Integer
        Dim Index2 As Integer
        Dim AdjVal As Integer
        Dim CheckedItem As ListViewItem
        Dim AudioGroupsList As List(Of String) = Nothing
        Dim ExistingIDS As HashSet(Of String) = Nothing
        Dim AllBaseIDS As HashSet(Of String) = Nothing
        Dim FromVal As Long
        Dim ToVal As Long
        Dim NumOther As Integer
        Dim AnyChanged As Boolean
        Dim AddressChange As Boolean
        Dim SyncedAddresses As List(Of String) = Nothing
        Dim NewExtensions As List(Of dbSIPExtension) = Nothing
        Dim AudioGroupDefs As List(Of dbSIPAudioGroup) = Nothing

        Try
            ReturnVal = True
            ' Outputs are reset first so the caller never reads values from an earlier attempt,
            ' including on the early no-change exit.
            MsgShown = False
            MaxReached = False
            ProxyAddress = ""
            m_ExtensionRecs.Clear()
            SkippedExts = New List(Of String)

            ' No edits means no database work. SaveDataExit returns True with an empty
            ' ExtensionRecs.
            If Not m_InfoChanged Then GoTo SaveDataExit

            Me.Cursor = Cursors.WaitCursor
            AudioGroupsList = New List(Of String)
            NewExtensions = New List(Of dbSIPExtension)
            AudioGroupDefs = New List(Of dbSIPAudioGroup)

            ' Editing keeps the extension's own number. Adding asks dbAccess for the next free
            ' trunk extension number, and a result below 1 is treated as failure. In range mode
            ' that number is the first of a consecutive run.
            If m_EditMode = EditModes.EditExt Then
                TransChan = m_EditNum

            ElseIf Not dbAccess.SIPExtensions_GetNextTrunkExt(m_MacNum, TransChan) Then
                ReturnVal = False
            End If
            If ReturnVal And TransChan < 1 Then ReturnVal = False

            '   get proxy address (if available)
            '   --------------------------------
            If ReturnVal Then
                ' The proxy address of the trunk channel scopes the SIP address conflict checks.
                If Not dbAccess.SIPChannels_GetItem(ChanItem, m_MacNum, SIP_TRUNK_CHANNEL) Then
                    ReturnVal = False
                Else
                    ProxyAddress = ChanItem.ProxyAddress
                End If
            End If

            If ReturnVal Then
                ' A negative device type means the lookup failed.
                DeviceType = dbAccess.Boxes_GetDeviceType(m_MacNum)
                If DeviceType < 0 Then ReturnVal = False
            End If

            '   verify data
            '   -----------
            If ReturnVal Then
                ' VerifyData also trims and normalises the control text, so the values read below
                ' are the cleaned ones.
                If VerifyData(DeviceType, ProxyAddress, MsgShown) = False Then
                    ReturnVal = False
                End If
            End If

            If ReturnVal Then
                Me.Cursor = Cursors.WaitCursor

                '   update settings used when adding new extensions
                '   -----------------------------------------------
                FieldStr = Trim(txtLowerExt.Text)
                BaseID = Trim(txtUpperExt.Text)

                AddTemplate = New dbSIPExtension
                ' InitDefaults fills every field for the device type and version. The lines below
                ' then override only the fields this form edits.
                InitDefaults(AddTemplate, DeviceType, m_VersObj)
                AddTemplate.MacNum = m_MacNum
                AddTemplate.Channel = SIP_TRUNK_CHANNEL
                AddTemplate.ExtensionNum = TransChan
                AddTemplate.ExtensionID = FieldStr

                ' Range-created extensions get no description, since the description box is hidden
                ' in that mode.
                If m_EditMode = EditModes.AddRange Then
                    AddTemplate.Description = ""
                Else
                    AddTemplate.Description = FixStringForTool(txtDesc.Text)
                End If

                If m_HasBusyVals Then
                    AddTemplate.FwdBusy = txtFwdBusy.Text
                Else
                    AddTemplate.FwdBusy = ""
                End If

                If m_HasCtrlTimers Then
                    ' Val tolerates text VerifyData has already normalised. The clamp still
                    ' applies, so the stored value always stays within the MIN and MAX bounds.
                    AddTemplate.IdleTimeout = AdjustIdleTimeout(CInt(Val(cboIdleTimeout.Text)))
                    AddTemplate.CallTimer = AdjustCallTimer(CInt(Val(cboCallTimer.Text)))
                Else
                    AddTemplate.IdleTimeout = DEVINFO(DeviceType).DefaultIdleTimeout
                    AddTemplate.CallTimer = DEVINFO(DeviceType).DefaultCallTimer
                End If

                ' With night ring on, pre-announce and Store and Play are forced off and the play
                ' count to 1, whatever the hidden checkboxes hold.
                If chkNightRing.Checked Then
                    '   night ring on / pre-announce and store play must be off
                    '   -------------------------------------------------------
                    AddTemplate.NightRing = True
                    AddTemplate.PreAnnounce = False
                    AddTemplate.StorePlay = False
                    AddTemplate.PlayCount = 1

                Else
                    '   night ring off
                    '   --------------
                    AddTemplate.NightRing = False
                    AddTemplate.PreAnnounce = chkPreAnnounce.Checked
                    If chkStorePlay.Checked Then
                        AddTemplate.StorePlay = True
                        AddTemplate.PlayCount = CInt(cboPlayCount.SelectedItem.ToString)
                    Else
                        AddTemplate.StorePlay = False
                        AddTemplate.PlayCount = 1
                    End If
                End If

                AdjVal = 0
                ' The announce value is set from the constant 0; the cboAnnounce selection is not
                ' read here.
                AddTemplate.SetAnnounceValue(AdjVal)

                ' AskGroup is written as checked only if the device supports it or the box is
                ' checked; otherwise it is forced False.
                If m_HasAskGroup Or chkAskGroup.Checked Then
                    AddTemplate.AskGroup = chkAskGroup.Checked
                Else
                    AddTemplate.AskGroup = False
                End If

                '   get groups list
                '   ---------------
                For Each CheckedItem In lvGroups.Items
                    If CheckedItem.Checked Then
                        GroupID = CheckedItem.Name
                        If AudioGroupsList.Contains(GroupID) = False Then
                            AudioGroupsList.Add(GroupID)
                        End If
                    End If
                Next

                '   verify data set up and get the items to add
                '   -------------------------------------------
                If m_EditMode <> EditModes.AddRange Then
                    '   editing an exisiting extension
                    '   ------------------------------
                    NewExtensions.Add(AddTemplate)

                ElseIf dbAccess.SIPExtensions_GetIDS(m_MacNum, SIP_TRUNK_CHANNEL, ExistingIDS) = False Then
                    ReturnVal = False

                ElseIf dbAccess.SIPAddress_GetAllBaseIDS(ProxyAddress, AllBaseIDS) = False Then
                    ReturnVal = False

                Else
                    ' Starting count of Store and Play extensions, used to cap how many new range
                    ' entries get Store and Play.
                    NumOther = dbAccess.SIPExtensions_GetNumOtherStorePlay(m_MacNum, SIP_TRUNK_CHANNEL, 0)

                    ' Val drops leading zeros. For example, "007" to "010" yields IDs "7" through
                    ' "10", because each value goes back through CStr.
                    FromVal = Val(FieldStr)
                    ToVal = Val(BaseID)
                    ' Worked example: range 100 to 103, with "101" already present and "102" a SIP
                    ' base ID. Then 100 is added as TransChan n, 101 is passed over silently, 102
                    ' goes to SkippedExts, and 103 is added as n+1.
                    For CurrVal As Long = FromVal To ToVal
                        ' Checked before every value. IDs added in this loop count too, so the run
                        ' stops once the channel holds MAX_SIP_EXTENSIONS IDs.
                        If ExistingIDS.Count >= MAX_SIP_EXTENSIONS Then
                            MaxReached = True
                            Exit For
                        End If

                        FieldStr = CStr(CurrVal)
                        ' An existing ID is neither reported nor re-added.
                        If ExistingIDS.Contains(FieldStr) Then
                            '   this is for information display only,
                            '   do not need to add it to the new extensions
                            '   -------------------------------------------
                            GoTo NextExt

                        ElseIf AllBaseIDS.Contains(FieldStr) Then
                            '   conflicts with existing SIP address
                            '   -----------------------------------
                            SkippedExts.Add(FieldStr)
                            GoTo NextExt
                        End If

                        '   first set up as a new extension
                        '   --------------------------------
                        NewItem = New dbSIPExtension
                        InitDefaults(NewItem, DeviceType, m_VersObj)
                        NewItem.MacNum = AddTemplate.MacNum
                        NewItem.Channel = AddTemplate.Channel
                        NewItem.ExtensionNum = TransChan
                        NewItem.ExtensionID = FieldStr
                        NewItem.AnnounceAll = AddTemplate.AnnounceAll
                        NewItem.OverrideAll = AddTemplate.OverrideAll

                        NewItem.NightRing = AddTemplate.NightRing
                        NewItem.PreAnnounce = AddTemplate.PreAnnounce
                        NewItem.Description = ""
                        NewItem.IdleTimeout = AddTemplate.IdleTimeout
                        NewItem.CallTimer = AddTemplate.CallTimer

                        NewItem.FwdBusy = AddTemplate.FwdBusy
                        NewItem.AskGroup = AddTemplate.AskGroup

                        ' Example with m_MaxStorePlay 4 and NumOther 3: the first new entry gets
                        ' Store and Play and NumOther becomes 4, so every later entry is saved
                        ' without it and with play count 1.
                        If AddTemplate.StorePlay = False Then
                            '   no store and play
                            '   -----------------
                            NewItem.StorePlay = False
                            NewItem.PlayCount = 1

                        ElseIf m_MaxStorePlay > 0 And NumOther >= m_MaxStorePlay Then
                            '   check for max store and play limit reached
                            '   ------------------------------------------
                            NewItem.StorePlay = False
                            NewItem.PlayCount = 1

                        Else
                            '   store and play possible
                            '   -----------------------
                            NewItem.StorePlay = True
                            NewItem.PlayCount = AddTemplate.PlayCount
                            NumOther += 1
                        End If

                        '   add new item
                        '   ------------
                        TransChan += 1
                        NewExtensions.Add(NewItem)
                        ExistingIDS.Add(FieldStr)

NextExt:
                    Next
                End If

                ' One group link per extension and checked group. For example, 3 new extensions
                ' with 2 checked groups give 6 records. With no checked groups the list stays
                ' empty.
                If ReturnVal = True AndAlso (NewExtensions.Count > 0 And AudioGroupsList.Count > 0) Then
                    '   set up audio groups in case there is something that must be changed
                    '   ------------------------------------------------------------------
                    For Index1 = 0 To NewExtensions.Count - 1
                        For Index2 = 0 To AudioGroupsList.Count - 1
                            tmpGroupRec = New dbSIPAudioGroup
                            tmpGroupRec.MacNum = m_MacNum
                            tmpGroupRec.Channel = SIP_TRUNK_CHANNEL
                            tmpGroupRec.ExtensionNum = NewExtensions.Item(Index1).ExtensionNum
                            tmpGroupRec.GroupID = AudioGroupsList.Item(Index2)

                            AudioGroupDefs.Add(tmpGroupRec)
                        Next
                    Next
                End If
            End If


            '   set up transaction
            '   ------------------
            If ReturnVal Then
                ' All writes below share this transaction. Each step runs only while ReturnVal is
                ' still True, and the first failure triggers a single rollback.
                If dbAccess.Transaction_Begin(Reason) = False Then
                    ReturnVal = False

                Else
                    '   save changes
                    '   ------------
                    If ReturnVal Then
                        ' Editing overwrites the existing record through AddEdit. The add modes
                        ' insert the whole NewExtensions list at once.
                        If m_EditMode = EditModes.EditExt Then
                            If Not dbAccess.SIPExtensions_AddEdit(AddTemplate, True) Then ReturnVal = False
                        Else
                            If Not dbAccess.SIPExtensions_Add(NewExtensions) Then ReturnVal = False
                        End If
                    End If

                    If ReturnVal Then
                        '   update audio groups
                        '   -------------------
                        If m_EditMode = EditModes.EditExt Then
                            If Not dbAccess.SIPAudioGroups_DeleteExt(m_MacNum, SIP_TRUNK_CHANNEL, AddTemplate.ExtensionNum, AnyChanged) Then
                                ReturnVal = False
                            End If
                        End If

                        If ReturnVal Then
                            If Not dbAccess.SIPAudioGroups_Add(AudioGroupDefs) Then ReturnVal = False
                        End If
                    End If

                    If ReturnVal Then
                        ' Called after the extension writes in every mode, passing the device type
                        ' and trunk channel.
                        If Not dbAccess.SIPChannels_ResetCtrlTimers(m_MacNum, DeviceType, SIP_TRUNK_CHANNEL, AnyChanged) Then ReturnVal = False
                    End If

                    If ReturnVal Then
                        ' Flags the box as needing an update. frmMaine is told the same thing only
                        ' after the commit.
                        If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then ReturnVal = False
                    End If

                    If ReturnVal Then
                        ' Address synchronisation only applies to device types with
                        ' SIPAddressItem. An edit skips it when both the ID and the description
                        ' are unchanged under a case-sensitive comparison.
                        If DEVINFO(DeviceType).SIPAddressItem Then
                            AddressChange = True
                            If m_EditMode = EditModes.EditExt Then
                                If StrComp(m_CurrExtensionID, AddTemplate.ExtensionID, CompareMethod.Binary) = 0 And _
                                   StrComp(m_CurrDescription, AddTemplate.Description, CompareMethod.Binary) = 0 Then
                                    AddressChange = False
                                End If
                            End If

                            If AddressChange Then
                                If Not dbAccess.SIPAddressList_Synchronize(m_MacNum, SyncedAddresses) Then
                                    ReturnVal = False
                                End If
                            End If
                        End If
                    End If

                    '   complete transaction
                    '   --------------------
                    If Not ReturnVal Then
                        ' Any failed step undoes every write. A failed commit also counts as
                        ' failure, and the lists and the main form are then left untouched.
                        dbAccess.Transaction_Rollback()

                    ElseIf dbAccess.Transaction_Commit() = False Then
                        ReturnVal = False

                    Else
                        ' Published only after a successful commit. SyncedAddresses is still
                        ' Nothing when no synchronisation ran.
                        m_ExtensionRecs = NewExtensions

                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        frmMaine.DefInstance.SetListUpdateRequired(True, SyncedAddresses)
                    End If
                End If
            End If

' Reached both after a normal run and through the no-change GoTo, which is why ReturnVal's initial
' True matters.
SaveDataExit:
            Return ReturnVal

        Catch ex As Exception
            ' Any exception asks dbAccess to roll back and reports failure. The Finally then
            ' clears ExtensionRecs.
            ReturnVal = False

            dbAccess.Transaction_Rollback(Reason)
            Trace.WriteLine(ex.ToString)

            Return False

        Finally
            Try
                ' Ensures the caller never sees a partial list after a failure. The cursor is
                ' restored on every path.
                If ReturnVal = False Then m_ExtensionRecs.Clear()

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)

            Finally
                Me.Cursor = Cursors.Default
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Clicks are ignored while items toggle, so the handler only keeps m_GroupsChecked in sync.
    ''' The changed flag and states are then updated once, only if some item really changed.
    ''' </summary>
    Private Sub SetAllGroups(CheckedState As Boolean)

        Dim ItemChanged As Boolean = False
        Dim LastState As Boolean
        Dim ListItem As ListViewItem

        Try
            LastState = m_IgnoreClicks
            m_IgnoreClicks = True

            For Each ListItem In lvGroups.Items
                If ListItem.Checked <> CheckedState Then
                    ListItem.Checked = CheckedState
                    ItemChanged = True
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            If ItemChanged Then
                SetChangedState(True)
                SetGroupListState()
                SetGroupWarnState()
            End If

            ' Restores the caller's state instead of forcing False, so a call during loading keeps
            ' ignoring clicks.
            m_IgnoreClicks = LastState
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the group list from the device's groups. It returns False when MacNum is empty, the
    ''' query fails, an item cannot be tracked, or groups exist but the box record is missing. A
    ''' device with no groups is a success with an empty list.
    ''' </summary>
    Private Function SetAvailableGroups() As Boolean

        Dim ReturnVal As Boolean = True
        Dim Index As Integer
        Dim HasScopeDefs As Boolean
        Dim ListState As String
        Dim NewItem As ListViewItem
        Dim GroupsList As List(Of dbGroup) = Nothing

        Try
            lvGroups.BeginUpdate()

            ' Sorting is turned off so the items keep the order in which the groups are returned.
            lvGroups.Sorting = SortOrder.None
            lvGroups.ListViewItemSorter = Nothing

            ' Tracker and checked set are cleared together so the mirror of checked IDs never
            ' refers to removed items.
            m_GroupsTracker.ClearList()
            m_GroupsChecked.Clear()

            If m_MacNum = "" Then
                ReturnVal = False

            ElseIf Not dbAccess.Groups_GetByBox(m_MacNum, GroupsList) Then
                ReturnVal = False

            ElseIf GroupsList.Count > 0 Then
                If m_BoxRec Is Nothing Then
                    ReturnVal = False

                Else
                    HasScopeDefs = DEVINFO(m_BoxRec.DevType).ScopeDefs.HasFeature(m_VersObj)

                    For Index = 0 To GroupsList.Count - 1
                        ' Not binds tighter than And, so this reads as HasScopeDefs Or ScopeID =
                        ' 0. Without the scope feature, only groups with ScopeID 0 are listed.
                        If HasScopeDefs Or Not HasScopeDefs And GroupsList.Item(Index).ScopeID = 0 Then
                            ListState = GroupsList.Item(Index).ToString
                            NewItem = New ListViewItem(ListState)
                            ' Name holds the GroupID, which is the key used by the tracker,
                            ' m_GroupsChecked and SaveData. The visible text comes from the
                            ' group's ToString.
                            NewItem.Name = GroupsList.Item(Index).GroupID
                            NewItem.Checked = False

                            If Not m_GroupsTracker.AddItem(NewItem) Then
                                ReturnVal = False
                            End If
                        End If
                    Next
                End If
            End If

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            lvGroups.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' The single place that sets m_InfoChanged, which SaveData reads to decide whether anything
    ''' needs writing.
    ''' </summary>
    Private Function SetChangedState(ChangedState As Boolean) As Boolean

        Try
            m_InfoChanged = ChangedState
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub SetGroupListState()

        Dim GroupsEnabled As Boolean
        Dim ListColor As Color

        Try
            GroupsEnabled = True
            ListColor = SystemColors.WindowText

            ' The net effect is that the list is disabled and greyed exactly when Ask Group is
            ' checked.
            If m_HasAskGroup Or chkAskGroup.Checked Then
                If chkAskGroup.Checked Then
                    GroupsEnabled = False
                    ListColor = SystemColors.GrayText
                End If
            End If

            lvGroups.ForeColor = ListColor
            lvGroups.Enabled = GroupsEnabled
            lblGroups.Enabled = GroupsEnabled
            cmdAll.Enabled = GroupsEnabled
            ' While the list is disabled, None stays enabled as long as any group is still
            ' checked, so the user can clear the static groups without unchecking Ask Group.
            If GroupsEnabled Then
                cmdNone.Enabled = True
            Else
                If m_GroupsChecked.Count > 0 Then
                    cmdNone.Enabled = True
                Else
                    cmdNone.Enabled = False
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the warning icon in two cases: Ask Group is checked on a device whose version lacks
    ''' the feature, or Ask Group is off and no audio group is checked.
    ''' </summary>
    Private Sub SetGroupWarnState()

        Dim ShowWarn As Boolean = False
        Dim CheckEnabled As Boolean

        Try
            '   determine if checkbox is enabled
            '   --------------------------------
            CheckEnabled = False
            If m_HasAskGroup Or chkAskGroup.Checked Then
                If chkAskGroup.Checked Then
                    CheckEnabled = True
                End If
            End If

            If CheckEnabled Then
                '   only warn if ask group selected on a device that
                '   does not support ask group
                '   ---------------------------------------------------------------
                If m_HasAskGroup = False Then
                    ShowWarn = True
                    ToolTip1.SetToolTip(pbGroupWarn, "Dynamic Group Entry might not be supported on this device.")
                End If

            Else
                '   only warn that no groups selected if checkbox is disabled
                '   ---------------------------------------------------------
                If m_GroupsChecked.Count = 0 Then
                    ShowWarn = True
                    ToolTip1.SetToolTip(pbGroupWarn, "No audio groups have been selected.")
                End If
            End If

            Return

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return

        Finally
            ' Set in Finally so the icon is hidden again whenever the checks above find nothing to
            ' warn about or throw.
            pbGroupWarn.Visible = ShowWarn
        End Try
    End Sub

    ''' <summary>
    ''' Visibility only: the values of the hidden controls are kept, and SaveData ignores them while
    ''' night ring is on.
    ''' </summary>
    Private Function SetNightRingState() As Boolean

        Try
            Dim StateVal As Boolean

            StateVal = Not chkNightRing.Checked

            chkPreAnnounce.Visible = StateVal

            chkStorePlay.Visible = StateVal

            lblPlayCount.Visible = StateVal
            cboPlayCount.Visible = StateVal

            ' The Store and Play info icon only appears when the device has a limit to explain.
            If m_MaxStorePlay > 0 Then
                pbStorePlay.Visible = StateVal
            Else
                pbStorePlay.Visible = False
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Enables the play count controls only while Store and Play is checked.
    ''' </summary>
    Private Function SetPlayCountState() As Boolean

        Try
            lblPlayCount.Enabled = chkStorePlay.Checked
            cboPlayCount.Enabled = chkStorePlay.Checked

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Disables Store and Play when the device's limit is already used by other extensions and this
    ''' one is not using it. An already-checked box stays enabled so it can be unchecked.
    ''' </summary>
    Private Function SetStorePlayState() As Boolean

        Try
            Dim StorePlayEnabled As Boolean = True

            If m_MaxStorePlay > 0 Then
                If dbAccess.SIPExtensions_GetNumOtherStorePlay(m_MacNum, SIP_TRUNK_CHANNEL, m_EditNum) >= m_MaxStorePlay Then
                    If chkStorePlay.Checked = False Then
                        StorePlayEnabled = False
                    End If
                End If
            End If

            If StorePlayEnabled Then
                chkStorePlay.Enabled = True
                SetPlayCountState()
            Else
                chkStorePlay.Enabled = False
                lblPlayCount.Enabled = False
                cboPlayCount.Enabled = False
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetupMode() As Boolean

        Try
            Dim ReturnVal As Boolean = True

            ' Keeps add modes from passing a caller-supplied EditNum to the lookups and queries.
            If m_EditMode <> EditModes.EditExt Then
                m_EditNum = 0
            End If

            txtDesc.MaxLength = 30

            ' Range mode hides the description and shows the upper bound. Both bounds may be as
            ' long as Integer.MaxValue written out, which is ten digits.
            If m_EditMode = EditModes.AddRange Then
                lblDesc.Visible = False
                txtDesc.Visible = False
                lblUpperExt.Visible = True
                txtUpperExt.Visible = True

                lblLowerExt.Text = "Lower Extension:"
                txtLowerExt.MaxLength = Len(CStr(Integer.MaxValue))
                txtUpperExt.MaxLength = Len(CStr(Integer.MaxValue))
            Else
                lblDesc.Visible = True
                txtDesc.Visible = True
                lblUpperExt.Visible = False
                txtUpperExt.Visible = False

                ' A single extension may hold up to 32 SIP characters, and the upper box is
                ' hidden.
                lblLowerExt.Text = "Extension:"
                txtLowerExt.MaxLength = 32
                txtUpperExt.MaxLength = 32
            End If

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub SetupButtonImages()
        Try
            ' The icon size follows the scale recorded by ScaleControl.
            If m_Scaler.UseLargeImages Then
                pbStorePlay.Image = My.Resources.InfoLarge
                pbGroupWarn.Image = My.Resources.WarningLarge
            Else
                pbStorePlay.Image = My.Resources.InfoSmall
                pbGroupWarn.Image = My.Resources.WarningSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The combos are filled even when the feature is missing, so LoadData and VerifyData can still
    ''' set and read their text while they are hidden.
    ''' </summary>
    Private Function SetupCtrlTimers() As Boolean

        Try
            Dim ReturnVal As Boolean = True

            m_HasCtrlTimers = False
            If m_BoxRec Is Nothing Then
                ReturnVal = False
            Else
                m_HasCtrlTimers = DEVINFO(m_BoxRec.DevType).SIPCtrlTimers.HasFeature(m_VersObj)
            End If

            '   setup idle timeout
            '   ------------------
            If FillCallTimer() = False Then ReturnVal = False
            If FillIdleTimeout() = False Then ReturnVal = False

            lblIdleTimeout.Visible = m_HasCtrlTimers
            cboIdleTimeout.Visible = m_HasCtrlTimers

            lblCallTimer.Visible = m_HasCtrlTimers
            cboCallTimer.Visible = m_HasCtrlTimers

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The checkbox is shown when the device supports Ask Group or the loaded record already uses
    ''' it. The label then says the listed groups are static.
    ''' </summary>
    Private Function SetupForAskGroup() As Boolean

        Try
            If m_HasAskGroup Or chkAskGroup.Checked Then
                chkAskGroup.Visible = True
                lblGroups.Text = "Static Audio Groups:"
            Else
                chkAskGroup.Visible = False
                lblGroups.Text = "Audio Groups:"
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The field length limit is set before the feature test, so it applies whether or not the box
    ''' is visible.
    ''' </summary>
    Private Function SetupFwdBusy() As Boolean

        Try
            Dim ReturnVal As Boolean = True

            m_HasBusyVals = False
            txtFwdBusy.MaxLength = 64

            If m_BoxRec Is Nothing Then
                ReturnVal = False
            Else
                m_HasBusyVals = DEVINFO(m_BoxRec.DevType).SIPBusyVals.HasFeature(m_VersObj)
            End If

            lblFwdBusy.Visible = m_HasBusyVals
            txtFwdBusy.Visible = m_HasBusyVals

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first problem, because each block runs
    ''' only while Reason is empty and no dialog has been shown. It shows one message and focuses
    ''' the offending control if that control is enabled. Timer text is corrected rather than
    ''' rejected.
    ''' </summary>
    Private Function VerifyData(DevType As Integer, ProxyAddress As String, ByRef MsgShown As Boolean) As Boolean

        Dim ReturnVal As Boolean = False
        Dim Reason As String
        Dim FieldStr As String
        Dim GoodNum As Boolean
        Dim LowerVal As String = ""
        Dim UpperVal As String = ""
        Dim RangeEntry As Boolean
        Dim SignalCtrl As Control = Nothing
        Dim ConflictingExts As List(Of dbSIPAddress) = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor
            ReturnVal = False
            MsgShown = False
            Reason = ""

            RangeEntry = m_EditMode = EditModes.AddRange

            '   make sure max number of extensions is not reached
            '   -------------------------------------------------
            If Len(Reason) = 0 And Not MsgShown Then
                If m_EditMode <> EditModes.EditExt Then
                    If dbAccess.SIPExtensions_GetNumExtensions(m_MacNum, SIP_TRUNK_CHANNEL) >= MAX_SIP_EXTENSIONS Then
                        Reason = "The max of " & CStr(MAX_SIP_EXTENSIONS) & " extensions on this device has already been reached."
                    End If
                End If
            End If

            '   verify extension
            '   ----------------
            If Len(Reason) = 0 And Not MsgShown Then
                GoodNum = False

                ' The trimmed text is written back so SaveData reads the same value that was
                ' checked.
                FieldStr = Trim(txtLowerExt.Text)
                txtLowerExt.Text = FieldStr
                If FieldStr.Length > 0 Then
                    If RangeEntry Then
                        If AllDigits(FieldStr) Then
                            GoodNum = True
                        End If
                    Else
                        If AllSIPChars(FieldStr, False) Then
                            GoodNum = True
                        End If
                    End If
                End If

                If GoodNum Then
                    LowerVal = FieldStr
                Else
                    If RangeEntry Then
                        Reason = "A valid numeric Lower Extension must be entered for the range."
                    Else
                        Reason = "A valid Extension must be entered."
                    End If
                    SignalCtrl = txtLowerExt
                End If
            End If

            '   verify upper extension
            '   ----------------------
            If Len(Reason) = 0 And Not MsgShown Then
                If RangeEntry Then
                    GoodNum = False

                    FieldStr = Trim(txtUpperExt.Text)
                    txtUpperExt.Text = FieldStr
                    If FieldStr.Length > 0 Then
                        If AllDigits(FieldStr) Then
                            GoodNum = True
                        End If
                    End If

                    If GoodNum Then
                        UpperVal = FieldStr
                    Else
                        Reason = "A valid numeric Upper Extension must be entered for the range."
                        SignalCtrl = txtUpperExt
                    End If
                End If
            End If

            ' Val compares numerically. For example, lower "3" with upper "20" passes, which a
            ' string comparison would reject.
            If Len(Reason) = 0 And Not MsgShown Then
                If RangeEntry AndAlso Val(UpperVal) < Val(LowerVal) Then
                    Reason = "The Upper Extension must come after the Lower Extension."
                    SignalCtrl = txtUpperExt
                End If
            End If

            If Len(Reason) = 0 And Not MsgShown Then
                '   skip this check if adding a range of extensions
                '   ----------------------------------------------
                If RangeEntry = False Then
                    If dbAccess.SIPExtensions_IDUsed(m_MacNum, SIP_TRUNK_CHANNEL, m_EditNum, LowerVal) Then
                        Reason = "The entered Extension is already present on this device."
                        SignalCtrl = txtLowerExt
                    End If
                End If
            End If

            '   verify do not conflict with SIP addresses
            '   -----------------------------------------
            If Len(Reason) = 0 And Not MsgShown Then
                '   skip this check if adding a range of extensions
                '   ----------------------------------------------
                If RangeEntry = False Then
                    If Len(LowerVal) > 0 Then
                        ' ProxyAddress is ByVal, so this default only affects the conflict query,
                        ' not the caller's value.
                        If Len(ProxyAddress) = 0 Then ProxyAddress = "0.0.0.0"
                        If Not dbAccess.SIPAddress_CheckForConflicts(m_MacNum, SIP_TRUNK_CHANNEL, _
                                                                     m_EditNum, LowerVal, _
                                                                     ProxyAddress, ConflictingExts) Then
                            Reason = "The validity of the entered Extension could not be determined."
                            SignalCtrl = txtLowerExt

                        ElseIf ConflictingExts IsNot Nothing AndAlso ConflictingExts.Count > 0 Then
                            ' The conflict dialog is the user's message, so MsgShown is set and no
                            ' message box follows.
                            Dim tmpObj As New frmSIPConflicts
                            tmpObj.AvoidFullRefresh = True
                            tmpObj.HadDetectError = False
                            tmpObj.ConfType = frmSIPConflicts.ConfTypes.NumberEntered
                            tmpObj.EntryType = frmSIPConflicts.EntryTypes.Extension
                            tmpObj.EnteredMacNum = m_MacNum
                            tmpObj.EnteredChannel = SIP_TRUNK_CHANNEL
                            tmpObj.EnteredExtensionNum = m_EditNum
                            tmpObj.EnteredBaseAddress = LowerVal
                            tmpObj.EnteredProxyAddress = ProxyAddress
                            tmpObj.ConflictItems = ConflictingExts
                            tmpObj.ShowDialog()
                            tmpObj.Dispose()

                            MsgShown = True
                            SignalCtrl = txtLowerExt
                        End If
                    End If
                End If
            End If

            '   verify Return Busy (might be blank)
            '   -----------------------------------
            If m_HasBusyVals Then
                If Len(Reason) = 0 And Not MsgShown Then
                    FieldStr = Trim(txtFwdBusy.Text)
                    txtFwdBusy.Text = FieldStr
                    If FieldStr.Length > 0 Then
                        If AllSIPChars(FieldStr, True) = False Then
                            Reason = "The Call Fwd Busy that was entered contains invalid characters."
                            SignalCtrl = txtFwdBusy
                        End If
                    End If
                End If
            End If

            If m_HasCtrlTimers Then
                '   verify Idle Timeout
                '   -------------------
                If Len(Reason) = 0 And Not MsgShown Then
                    FieldStr = Trim(cboIdleTimeout.Text)
                    ' Blank or non-digit text falls back to the device default. Digits are
                    ' clamped. For example, "abc" becomes DEFAULT idle timeout text, and
                    ' IDLE_TIMEOUT_MAX + 1 becomes IDLE_TIMEOUT_MAX.
                    If FieldStr.Length = 0 OrElse AllDigits(FieldStr) = False Then
                        FieldStr = CStr(DEVINFO(DevType).DefaultIdleTimeout)
                    Else
                        FieldStr = CStr(AdjustIdleTimeout(CInt(FieldStr)))
                    End If
                    ' Text is only assigned when it differs, avoiding a needless TextChanged
                    ' event.
                    If StrComp(cboIdleTimeout.Text, FieldStr, CompareMethod.Binary) <> 0 Then
                        cboIdleTimeout.Text = FieldStr
                    End If
                End If

                '   verify Call Timer
                '   -----------------
                If Len(Reason) = 0 And Not MsgShown Then
                    FieldStr = Trim(cboCallTimer.Text)
                    If FieldStr.Length = 0 OrElse AllDigits(FieldStr) = False Then
                        FieldStr = CStr(DEVINFO(DevType).DefaultCallTimer)
                    Else
                        FieldStr = CStr(AdjustCallTimer(CInt(FieldStr)))
                    End If
                    If StrComp(cboCallTimer.Text, FieldStr, CompareMethod.Binary) <> 0 Then
                        cboCallTimer.Text = FieldStr
                    End If
                End If
            End If


            '   make sure did not exceed max store and play
            '   -------------------------------------------
            If Len(Reason) = 0 And Not MsgShown Then
                ' Only single entries are rejected here. Range entries over the limit are saved
                ' without Store and Play by SaveData instead.
                If Not RangeEntry And m_MaxStorePlay > 0 Then
                    If Not chkNightRing.Checked And chkStorePlay.Checked Then
                        If dbAccess.SIPExtensions_GetNumOtherStorePlay(m_MacNum, SIP_TRUNK_CHANNEL, m_EditNum) >= m_MaxStorePlay Then
                            Reason = "A max of " & m_MaxStorePlay & " extensions on a single device can use Store and Play."
                            SignalCtrl = chkStorePlay
                        End If
                    End If
                End If
            End If

            '   make sure max group limit was not exceeded
            '   ------------------------------------------
            If Len(Reason) = 0 And Not MsgShown Then
                ' Counts checked list items directly, against the limit of 50 named in the
                ' message.
                If lvGroups.CheckedItems.Count > 50 Then
                    Reason = "A max of 50 Audio Groups can be selected for each extension."
                    SignalCtrl = lvGroups
                End If
            End If


            If Len(Reason) = 0 And Not MsgShown Then
                ReturnVal = True

            Else
                ' A dialog already shown by the conflict check suppresses the message box. The
                ' cursor is reset first so the box does not appear under a wait cursor.
                If MsgShown = False Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(Reason, MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                If SignalCtrl IsNot Nothing Then
                    If SignalCtrl.Enabled Then SignalCtrl.Focus()
                End If
            End If

            Return ReturnVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ReturnVal

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
End Class
