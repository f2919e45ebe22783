' Event handlers for a form that edits per-relay settings of one unit, chosen by MacNum. Load
' resets the cached device fields, builds one tab per relay stored in the database, restores the
' last used tab, then calls LoadData. The m_IgnoreClicks flag is raised while code sets controls
' itself, so the change handlers only call SetChangedState(True) for user edits. Leaving a tab
' saves through SaveData, and choosing a tab reloads that relay. Deleting schedule events and
' moving settings to supervision each run in one database transaction, and then flag the unit as
' needing an update on frmMaine.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.ModeEnums
Imports VoipDataAccess
Imports Nortavio.Common
Imports Nortavio.LogWriters
Imports VIP102BTool.Enums

Partial Friend Class frmRelays
    Inherits Form

#Region "Event Handlers"

    ''' <summary>
    ''' Calls the base scaling first so the control bounds are already scaled. Then it passes the
    ''' same factor to m_Scaler, rebuilds the button images and scales the lvSuper column widths.
    ''' Exceptions are only traced, so a failure here does not stop the form from laying out.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
            GuiScaler.ScaleListViewColumns(lvSuper, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs with m_IgnoreClicks set, so selecting a tab here does not fire the Deselecting save or
    ''' the SelectedIndexChanged reload. LoadData(True, True, True, True, True) sits in Finally, so
    ''' data is loaded even if the setup throws. Clicks are turned back on only after that load, so
    ''' loaded values do not mark the form as changed.
    ''' </summary>
    Private Sub frmRelays_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            'turn off clicks
            m_IgnoreClicks = True
            'default device info
            m_DevType = CType(0, DeviceTypes)
            m_FeatSet = Nothing
            m_VersObj = VersFuncs.DefaultVersion()
            m_Ext848Values = False
            m_HasVPH = False
            m_DevSuperActive = False
            m_HasDevSuperMain = False
            m_HasDevSuperIP = False
            m_HasSIPActiveTime = False
            m_AllowNotifyDelay = False
            m_AllowPriority = False
            m_AllowDoorTime = False
            m_AllowRelayTone = False
            m_LocalDoorTime = False
            m_LocalRelayTone = False
            m_Description = ""
            ' -1 is kept when no index is recorded; cmdAddRelay_Click stores the combo index of an
            ' entry it adds to cboFollowRelay here.
            m_MissingFollow = -1
            m_AnyMissingSuper = False
            m_RelayStyle = CType(0, RelayStyles)

            ' The panel's Top is captured before InitializeControls and LoadData run, so its
            ' design-time position stays available afterwards.
            m_OrigPanelStndTop = Me.PanelStndDTMF.Top

            'create list sorter
            ListSorter = New clsListViewSorter

            'initialize states
            SetChangedState(False)
            Me.PanelMain.Visible = False
            Me.PanelButtons.Visible = False

            'initialize controls
            InitializeControls()

            'create relay tabs
            Dim iCount As Integer = dbAccess.Boxes_GetNumRelays(m_MacNum)
            ' The tab count comes from the database relay count for m_MacNum; with zero relays the
            ' selection block below is skipped.
            SetNumTabs(iCount)

            If (TabControl1.TabCount > 0) Then
                ' The last relay is restored only when the same unit is reopened and the index is
                ' still in range. For example, m_LastRelay = 3 with only 2 tabs falls back to tab
                ' 0.
                If (m_MacNum = m_LastMacNum) Then
                    If (m_LastRelay >= 0 And m_LastRelay < TabControl1.TabCount) Then
                        TabControl1.SelectedIndex = m_LastRelay
                    Else
                        TabControl1.SelectedIndex = 0
                    End If
                Else
                    TabControl1.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'initialize data
            LoadData(True, True, True, True, True)
            'turn clicks back on
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Load reads m_MacNum to count relays, so this must be set before the form loads.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(value As String)
            m_MacNum = value
        End Set
    End Property

    ''' <summary>
    ''' Opens frmAddCodeMap so the user can pick the code map this relay follows. An existing match
    ''' in cboFollowRelay is only selected, and a new one is appended to the combo.
    ''' </summary>
    Private Sub cmdAddRelay_Click(sender As Object, e As EventArgs) Handles cmdAddRelay.Click
        Try
            Dim bFound As Boolean
            Dim iIndex As Integer
            Dim iNewIndex As Integer
            Dim sCodeString As String
            Dim eType As CodeMapFormats
            Dim frmCode As frmAddCodeMap
            Dim dbVal As dbCodeMap
            Dim dbExisting As dbCodeMap

            If cboFollowRelay.SelectedItem Is Nothing Then
                dbExisting = Nothing
            Else
                ' The dialog starts from the Clone of the selected entry, but only when that
                ' entry's AllowEdit is true; otherwise it starts with Nothing.
                dbExisting = CType(cboFollowRelay.SelectedItem, dbCodeMap).Clone
                If Not (dbExisting.AllowEdit) Then dbExisting = Nothing
            End If

            dbVal = Nothing

            'display code map form
            frmCode = New frmAddCodeMap()

            'setup values
            frmCode.AllowServer = False
            ' Hybrid and virtual mappings are offered only when m_Ext848Values is set; server
            ' mappings are never offered from here.
            frmCode.AllowHybrid = m_Ext848Values
            frmCode.AllowVirtual = m_Ext848Values
            frmCode.EntryMode = CType(2, CodeMapModes)
            frmCode.MappedItem = dbExisting

            'show form
            If (frmCode.ShowDialog() = Windows.Forms.DialogResult.OK) AndAlso (frmCode.MappedItem IsNot Nothing) Then
                ' The result is taken from Clone before the dialog is disposed on the next line,
                ' and only when the user pressed OK and an item was returned.
                dbVal = CType(frmCode.MappedItem.Clone, dbCodeMap)
            End If
            frmCode.Dispose()
            frmCode = Nothing

            'process
            If (dbVal IsNot Nothing) AndAlso (dbVal.DialCode.Length > 0 And dbVal.Index >= 0) Then
                'check for existing node ... just select if present
                bFound = False
                ' A match needs both the same CodeString and the same MapFormat. The same code
                ' string in a different format is added as a new entry.
                sCodeString = dbVal.CodeString
                If (cboFollowRelay.Items.Count > 0) Then
                    For iIndex = 0 To cboFollowRelay.Items.Count - 1
                        Dim sTest As String = CType(cboFollowRelay.Items(iIndex), dbCodeMap).CodeString
                        eType = CType(cboFollowRelay.Items(iIndex), dbCodeMap).MapFormat
                        If (sTest = sCodeString AndAlso eType = dbVal.MapFormat) Then
                            cboFollowRelay.SelectedIndex = iIndex
                            bFound = True
                            Exit For
                        End If
                    Next
                End If

                'item not present - add item
                If Not (bFound) Then
                    'remove any existing missing item
                    RemoveMissingFollow()

                    'add item to the select control
                    iNewIndex = cboFollowRelay.Items.Add(dbVal)

                    ' Items.Add returns the new position, which is stored in m_MissingFollow.
                    ' RemoveMissingFollow runs before each add, so an earlier entry added this way
                    ' can be dropped first.
                    If (iNewIndex >= 0) Then
                        'set missing index value
                        m_MissingFollow = iNewIndex

                        'select node
                        cboFollowRelay.SelectedIndex = iNewIndex
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the typed address and normalizes it with FixIP. It rejects an address already in
    ''' column 1 of lvSuper, then adds the address through AddSuperviseItem and records it in
    ''' ADD_SUPER_IPS.
    ''' </summary>
    Private Sub cmdAddSuperIP_Click(sender As Object, e As EventArgs) Handles cmdAddSuperIP.Click
        Dim sAddress As String
        Dim bPresent As Boolean

        Try
            'init
            sAddress = Trim(txtSuperIP.Text)

            'verify that the IP is valid
            If Not (ValidIPString(sAddress)) Then
                MsgBox("The IP Address that was entered is not valid.",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                    "Invalid IP")
                Exit Sub
            End If

            'correct multi-cast address
            sAddress = FixIP(sAddress)
            ' The normalized form is written back to the box, and the duplicate check below
            ' compares that normalized string rather than the raw input.
            txtSuperIP.Text = sAddress

            'check for address already present in the list
            bPresent = False
            For Each oItem As ListViewItem In lvSuper.Items
                If oItem.SubItems(1).Text = sAddress Then
                    bPresent = True
                    Exit For
                End If
            Next

            If bPresent Then
                'alert user
                MsgBox("A device with the entered IP Address is already present in the list.",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                    "IP Address Present"
                )
            ElseIf Not (AddSuperviseItem("", sAddress, True, True)) Then
                MsgBox(
                    "The entered IP Address could not be added to the list at this time.",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                    "Data Error")
                Exit Sub
            Else
                txtSuperIP.Text = ""
                SetChangedState(True)
                ' In a WinForms ListView, a width of -2 autosizes the column to fit its header and
                ' content.
                lvSuper.Columns(1).Width = -2
                ' ADD_SUPER_IPS stays free of duplicates; mnuSuperRemove_Click takes the address
                ' out again when a user-added row is removed.
                If Not ADD_SUPER_IPS.Contains(sAddress) Then
                    ADD_SUPER_IPS.Add(sAddress)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        Try
            'apply changes
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads with all five LoadData flags False, where Load passes all True, and so replaces the
    ''' on-screen values with what LoadData reads.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            'reinitialize data
            LoadData(False, False, False, False, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Defaults are only reloaded for relay style 1; for any other style the button does nothing.
    ''' </summary>
    Private Sub cmdDefaults_Click(sender As Object, e As EventArgs) Handles cmdDefaults.Click
        Try
            'reset defaults
            If (m_RelayStyle = CType(1, RelayStyles)) Then Load848Defaults()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every schedule event of the current relay in one transaction. The unit is flagged
    ''' for update only when the delete call reports bSuccess. On commit, the local event count is
    ''' set to 0 and frmMaine is told.
    ''' </summary>
    Private Sub cmdDeleteEvents_Click(sender As Object, e As EventArgs) Handles cmdDeleteEvents.Click
        Dim bTrans As Boolean
        Dim bCommitted As Boolean
        Dim bSuccess As Boolean
        Dim bDelete As Boolean
        Dim sErr As String = ""

        Try
            'init
            bCommitted = True

            'confirm
            If m_RelayNum >= 0 Then
                ' The relay shown to the user is 1-based, so m_RelayNum 0 appears as "Relay 1".
                ' The default button is No.
                bDelete = MsgBox(
                             String.Format("All Relay {0} events will be deleted.  Do you want to continue?", m_RelayNum + 1),
                             MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2,
                             "Delete Relay Events") = MsgBoxResult.Yes
            Else
                ' With no valid relay nothing is attempted, and because bTrans stays False no
                ' error message is shown.
                bDelete = False
                bCommitted = False
            End If

            'delete
            If bDelete Then
                ' bTrans is set only after the user confirms, so the error message in Finally
                ' appears only when a delete was really attempted.
                bTrans = True
                Me.Cursor = Cursors.WaitCursor

                'begin transaction
                If Not (dbAccess.Transaction_Begin(sErr)) Then
                    bCommitted = False
                Else
                    'delete events
                    If (bCommitted) Then
                        ' The return value reports failure, while the bSuccess output decides
                        ' whether the unit is flagged as needing an update.
                        If Not (dbAccess.RelaySchedule_DeleteRelay(m_MacNum, m_RelayNum, bSuccess)) Then bCommitted = False
                    End If

                    'set update required
                    If (bCommitted) Then
                        If (bSuccess) AndAlso Not (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then bCommitted = False
                    End If

                    'commit changes
                    If Not (bCommitted) Then
                        ' Any failed step before commit undoes the whole delete, so events are
                        ' never removed without the update flag being set as well.
                        dbAccess.Transaction_Rollback() 'rollback
                    ElseIf Not (dbAccess.Transaction_Commit()) Then 'commit
                        bCommitted = False
                    Else
                        'zero out local variables
                        SetNumScheduleEvents(0)

                        'set changed state
                        If (bSuccess) Then
                            With frmMaine.DefInstance
                                .SetUpdateRequired(True, m_MacNum)
                            End With
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' An exception after Transaction_Begin is rolled back here, and bCommitted False makes
            ' Finally show the error.
            bCommitted = False
            dbAccess.Transaction_Rollback(sErr)
            Trace.WriteLine(ex.ToString)
        Finally
            'cursor
            Me.Cursor = Cursors.Default

            'alert on error
            If (bTrans) And Not (bCommitted) Then
                MsgBox("Errors occurred while deleting the events.",
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                       "Data Error"
                   )
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clicks are ignored while both priority combos are reset, so their handlers do not run
    ''' EnforcePriority against a half-reset pair. The change is then marked once.
    ''' </summary>
    Private Sub cmdFullRange_Click(sender As Object, e As EventArgs) Handles cmdFullRange.Click
        Try
            m_IgnoreClicks = True
            InitMinPriority()
            InitMaxPriority()
            SetFullRangeState()
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Only items not yet checked are changed. Each change raises lvSuper_ItemChecked, which marks
    ''' the form changed.
    ''' </summary>
    Private Sub cmdSuperAll_Click(sender As Object, e As EventArgs) Handles cmdSuperAll.Click
        Try
            'mark all items as checked
            For Each oItem As ListViewItem In lvSuper.Items
                'check item
                If Not (oItem.Checked) Then
                    oItem.Checked = True
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only checked items are changed, so an already empty list leaves the changed state alone.
    ''' </summary>
    Private Sub cmdSuperNone_Click(sender As Object, e As EventArgs) Handles cmdSuperNone.Click
        Try
            'mark all items as unchecked
            For Each oItem As ListViewItem In lvSuper.Items
                'uncheck item
                If (oItem.Checked) Then oItem.Checked = False
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Moves this relay's settings to supervision inside one transaction. The unit is flagged for
    ''' update only when RelaySupervise_Migrate reports bMigrated. Declining the prompt leaves bVal
    ''' True, so no message is shown.
    ''' </summary>
    Private Sub cmdSuperTransfer_Click(sender As Object, e As EventArgs) Handles cmdSuperTransfer.Click
        Dim bVal As Boolean
        Dim bChng As Boolean
        Dim bMigrated As Boolean
        Dim sErr As String = ""

        Try
            'init
            bVal = True

            'confirm
            If MsgBox(
                "Settings from this relay will be transferred to the Supervision tab and IP Supervision Mode will be enabled.  Do you want to continue?",
                MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question,
                "Transfer Settings") = MsgBoxResult.Yes Then
                'begin transaction
                If Not (dbAccess.Transaction_Begin(sErr)) Then
                    bVal = False
                Else
                    Me.Cursor = Cursors.WaitCursor

                    'migrate settings
                    If (bVal) Then
                        If Not (dbAccess.RelaySupervise_Migrate(m_MacNum, m_DevType, m_VersObj, m_RelayNum, False, bMigrated)) Then
                            bVal = False
                        ElseIf (bMigrated) Then
                            bChng = True
                        End If
                    End If

                    If (bVal) Then
                        If (bChng) Then
                            If Not (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then bVal = False
                        End If
                    End If

                    'commit changes
                    If Not (bVal) Then
                        dbAccess.Transaction_Rollback() 'rollback
                    ElseIf Not (dbAccess.Transaction_Commit()) Then 'commit
                        bVal = False
                    Else
                        'set dev super active
                        sErr = ""
                        ' m_DevSuperActive is read again from the committed data before the
                        ' display is reloaded.
                        m_DevSuperActive = GetDevSuperActive()

                        ' The reload and the frmMaine notification happen only when something was
                        ' migrated.
                        If (bChng) Then
                            'set change flag
                            With frmMaine.DefInstance
                                .SetUpdateRequired(True, m_MacNum)
                            End With

                            'refresh display
                            LoadData(False, False, False, False, False)
                        End If

                        'get num items
                        If (dbAccess.RelaySupervise_GetNumItems(m_MacNum, m_RelayNum) > 0) Then bVal = False
                    End If
                End If
            End If

        Catch ex As Exception
            bVal = False
            dbAccess.Transaction_Rollback(sErr)
            Trace.WriteLine(ex.ToString)
        Finally
            'cursor
            Me.Cursor = Cursors.Default
            If Not (bVal) Then
                MsgBox(
                    "Settings for this relay could not be fully transferred.",
                    MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                    "Transfer Failed")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dependent pulse controls are rearranged only for user changes; while loading, the caller
    ''' sets them.
    ''' </summary>
    Private Sub cboClockType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboClockType.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then
                SetupPulseControls()
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the controls that depend on the hybrid function, then marks the change.
    ''' </summary>
    Private Sub cboHybridFunction_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboHybridFunction.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then
                SetupHybridFunction()
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the controls that depend on the standard function, then marks the change.
    ''' </summary>
    Private Sub cboStndFunction_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboStndFunction.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then
                SetupStandardFunction()
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The reset runs even while clicks are ignored. For example, 60 or more seconds with a
    ''' millisecond choice at index 3 is forced back to index 0, which blocks fractions on top of a
    ''' full minute.
    ''' </summary>
    Private Sub cboBlinkMS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboBlinkMS.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then SetChangedState(True)
            If (Val(txtBlinkSecs.Text) >= 60) Then
                cboBlinkMS.SelectedIndex = 0
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The same clamp applies to monitoring: at 24 hours or more, the millisecond choice is forced
    ''' back to index 0.
    ''' </summary>
    Private Sub cboMonMS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMonMS.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then SetChangedState(True)
            If (Val(txtMonHours.Text) >= 24) Then
                cboMonMS.SelectedIndex = 0
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' EnforcePriority gets False from this handler and True from the minimum handler, so it knows
    ''' which bound the user moved.
    ''' </summary>
    Private Sub cboMaxPriority_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMaxPriority.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then
                EnforcePriority(False)
                SetFullRangeState()
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The minimum handler's call, paired with the False call from cboMaxPriority.
    ''' </summary>
    Private Sub cboMinPriority_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMinPriority.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then
                EnforcePriority(True)
                SetFullRangeState()
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared change tracker for every field that needs no other reaction than marking the form
    ''' changed.
    ''' </summary>
    Private Sub FieldChanged(sender As Object, e As EventArgs) _
        Handles cboChannel.SelectedIndexChanged,
                cboDefState.SelectedIndexChanged,
                cboFollowRelay.SelectedIndexChanged,
                cboFailThreshold.SelectedIndexChanged,
                cboBlinkOn.SelectedIndexChanged,
                cboDoorTime.SelectedIndexChanged,
                cboRelayTone.SelectedIndexChanged,
                chkScheduleEnable.CheckedChanged,
                cboSIPActiveTime.SelectedIndexChanged,
                cboBaseActiveTime.SelectedIndexChanged,
                cboVPHActiveTime.SelectedIndexChanged,
                cboDeactivateMode.SelectedIndexChanged, cboCtlMode.SelectedIndexChanged,
                txt848Name.TextChanged, txtHybridName.TextChanged, txtNotifyDelay.TextChanged,
                dtpPulseStart.ValueChanged,
                dpPulseDuration.DurationChanged
        Try
            If Not (m_IgnoreClicks) Then SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the relay being left before the tab switch completes. If SaveData sets bCancel, the
    ''' switch is cancelled without a prompt. Otherwise, on a failed save, answering No keeps the
    ''' user on the tab, and Yes moves on without saving.
    ''' </summary>
    Private Sub TabControl1_Deselecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControl1.Deselecting
        Dim bCancel As Boolean

        Try
            If Not (m_IgnoreClicks) Then
                If Not (SaveData(bCancel)) Then
                    'save data first
                    If (bCancel) Then
                        e.Cancel = True
                    ElseIf (MsgBox(
                            "The data for the current relay could not be saved.  Do you want to continue?",
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2,
                            "Data Error") = MsgBoxResult.No) Then
                        e.Cancel = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' m_RelayNum follows the tab index and falls back to 0 with no tab. m_LastRelay lets Load
    ''' reopen the same relay for the same unit, and LoadData is then called with only its second
    ''' flag True.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If Not (m_IgnoreClicks) Then
                If TabControl1.SelectedTab Is Nothing Then
                    m_RelayNum = 0
                Else
                    m_RelayNum = TabControl1.SelectedIndex
                End If
                m_LastRelay = m_RelayNum  'save last relay number
                LoadData(False, True, False, False, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Column 1 holds the IP address and is sorted with extra options (False, True); other columns
    ''' use the default sort.
    ''' </summary>
    Private Sub lvSuper_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvSuper.ColumnClick
        Try
            'setup item sorter
            If (e.Column = 1) Then
                'sort on column clicked
                ListSorter.SortOnColumnClick(lvSuper, e.Column, False, True)
            Else
                'sort on column clicked
                ListSorter.SortOnColumnClick(lvSuper, e.Column)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvSuper_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvSuper.ItemChecked
        Try
            If Not (m_IgnoreClicks) Then SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The menu appears only on a right click with exactly one row selected, over a row whose Tag
    ''' reads as 1. A Tag that Val cannot read as 1 gets no menu.
    ''' </summary>
    Private Sub lvSuper_MouseUp(sender As Object, e As MouseEventArgs) Handles lvSuper.MouseUp
        Dim oItem As ListViewItem

        Try
            If (e.Button = Windows.Forms.MouseButtons.Right) AndAlso (lvSuper.SelectedItems.Count = 1) Then
                oItem = lvSuper.GetItemAt(e.X, e.Y)
                If (oItem IsNot Nothing) AndAlso (CInt(Val(oItem.Tag)) = 1) Then cmSuper.Show(lvSuper, New Point(e.X, e.Y))
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the menu's checks: the list must be active, exactly one row selected, and its Tag
    ''' must read as 1. Removing an unchecked row does not mark a change, because unchecked rows do
    ''' not affect the saved state.
    ''' </summary>
    Private Sub mnuSuperRemove_Click(sender As Object, e As EventArgs) Handles mnuSuperRemove.Click
        Dim oItem As ListViewItem
        Dim sIP As String
        Dim bChng As Boolean

        Try
            'verify eligible for delete
            If (Me.ActiveControl Is lvSuper) AndAlso (lvSuper.SelectedItems.Count = 1) Then
                'init
                oItem = lvSuper.SelectedItems(0)

                'verify object
                If (oItem IsNot Nothing) AndAlso (CInt(Val(oItem.Tag)) = 1) Then
                    'init
                    sIP = oItem.SubItems(1).Text
                    bChng = oItem.Checked

                    'remove
                    lvSuper.Items.Remove(oItem)

                    'set change state
                    If (bChng) Then SetChangedState(True)

                    'remove from adds list
                    ADD_SUPER_IPS.Remove(sIP)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the warning icon shows its tooltip at once, but only when one has been set.
    ''' </summary>
    Private Sub pbFuncWarn_Click(sender As Object, e As EventArgs) Handles pbFuncWarn.Click
        Dim sTip As String

        Try
            sTip = ToolTip1.GetToolTip(pbFuncWarn)
            If (Not String.IsNullOrWhiteSpace(sTip)) Then ToolTip1.Show(sTip, pbFuncWarn)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Allow_ToolString_Only may set KeyAscii to 0, which drops the key. An exception also drops
    ''' the key, so the box never takes input that was not checked.
    ''' </summary>
    Private Sub Name_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) _
        Handles txt848Name.KeyPress, txtHybridName.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If (KeyAscii = 0) Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' A click reselects the whole text just as gaining focus does, so a typed value replaces the
    ''' old one.
    ''' </summary>
    Private Sub TextBox_Click(sender As Object, e As EventArgs) _
        Handles txtMonMins.Click, txtMonSecs.Click,
                txtMonHours.Click, txtBlinkSecs.Click
        Try
            TextBox_GotFocus(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub TextBox_GotFocus(sender As Object, e As EventArgs) _
        Handles txtMonMins.GotFocus, txtMonSecs.GotFocus,
                txtMonHours.GotFocus, txtBlinkSecs.GotFocus
        Dim oSender As TextBox

        Try
            oSender = CType(sender, TextBox)
            oSender.SelectionStart = 0
            oSender.SelectionLength = oSender.Text.Length
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Allow_Digits_Only sets KeyAscii to 0 for keys it rejects, and such keys are dropped. An
    ''' exception also drops the key.
    ''' </summary>
    Private Sub TextBox_KeyPress(ByVal eventSender As Object, ByVal e As KeyPressEventArgs) _
        Handles txtMonMins.KeyPress, txtMonSecs.KeyPress,
                txtMonHours.KeyPress, txtBlinkSecs.KeyPress, txtNotifyDelay.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If (KeyAscii = 0) Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Typed keys are already filtered, so text that is not all digits (for example, pasted) is
    ''' reset to "0". A value above MAX_BLINK_SECS is clamped; setting Text raises this handler
    ''' again, which then sees the clamped value. Exactly MAX_BLINK_SECS clears the millisecond
    ''' choice, and empty text is left alone.
    ''' </summary>
    Private Sub txtBlinkSecs_TextChanged(sender As Object, e As EventArgs) Handles txtBlinkSecs.TextChanged
        Dim sValue As String
        Dim iValue As Integer

        Try
            'init
            If Not (m_IgnoreClicks) Then SetChangedState(True)

            'verify values
            sValue = txtBlinkSecs.Text
            If Len(sValue) > 0 Then
                If Not (AllDigits(sValue)) Then
                    txtBlinkSecs.Text = "0"
                Else
                    iValue = CInt(Val(sValue))
                    If (iValue > MAX_BLINK_SECS) Then
                        txtBlinkSecs.Text = CStr(MAX_BLINK_SECS)
                    ElseIf (iValue = MAX_BLINK_SECS) Then
                        cboBlinkMS.SelectedIndex = 0
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Non-digit text becomes "0", and values above MAX_MON_HOURS are clamped. At exactly
    ''' MAX_MON_HOURS, minutes, seconds and milliseconds are zeroed, so the total never passes the
    ''' maximum number of hours.
    ''' </summary>
    Private Sub txtMonHours_TextChanged(sender As Object, e As EventArgs) Handles txtMonHours.TextChanged
        Dim sValue As String
        Dim iValue As Integer

        Try
            'init
            If Not (m_IgnoreClicks) Then SetChangedState(True)

            'verify value
            sValue = txtMonHours.Text
            If Len(sValue) > 0 Then
                If Not (AllDigits(sValue)) Then
                    txtMonHours.Text = "0"
                Else
                    iValue = CInt(Val(sValue))
                    If (iValue > MAX_MON_HOURS) Then
                        txtMonHours.Text = CStr(MAX_MON_HOURS)
                    ElseIf (iValue = MAX_MON_HOURS) Then
                        txtMonMins.Text = "0"
                        txtMonSecs.Text = "0"
                        cboMonMS.SelectedIndex = 0
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
