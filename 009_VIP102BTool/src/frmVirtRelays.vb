' Edits the virtual relay settings of one device, keyed by MacNum: a single dial code in a text
' box and, for each relay, a password-required flag and a description in a three-column grid.
' LoadData fills both controls from the data layer. User edits set a shared changed flag that
' enables Apply/Cancel and reports pending changes to the main form. SaveData validates the input,
' settles existing references to a changed code, and writes everything in one transaction.
' m_IgnoreClicks suppresses change tracking while the code itself writes to the controls, and
' MacNum must be set before the form loads.
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmVirtRelays
    'COLUMN DEFINE
    Private Const ColIndex As Integer = 0
    Private Const ColPasswd As Integer = 1
    Private Const ColDesc As Integer = 2

    ''' <summary>
    ''' Key for every data-layer read and write on this form.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' -1 means the device record was not found; VerifyData only validates, and so only lets a save
    ''' proceed, when this is zero or more and there is at least one relay.
    ''' </summary>
    Private m_DevType As Integer = -1
    ''' <summary>
    ''' Number of grid rows LoadData builds, one per relay.
    ''' </summary>
    Private m_NumRelays As Integer = 0

    Private m_Scaler As GuiScaler = New GuiScaler
    ''' <summary>
    ''' Kept in step with the Apply/Cancel enabled state by SetChangedState; SaveData returns at
    ''' once when it is False.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While True, the change handlers skip marking changes, so programmatic control updates are
    ''' not mistaken for user edits.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

#Region "Form Events"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The factor is recorded before the image choice, so SetupButtonImages sees the latest scale.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            Call MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            Call SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Columns must exist before LoadData, because rows are built with CreateCells(dg1). LoadData
    ''' saves and restores m_IgnoreClicks, so the flag stays True until the Finally here.
    ''' </summary>
    Private Sub frmVirtRelays_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True

            'Set up grid columns
            Call SetupGridColumns()

            'Initialize Changed flag
            Call SetChangedState(False)
            'Retrieve all data
            Call LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Must be assigned before the form loads, since LoadData reads it to find the device.
    ''' </summary>
    Public Property MacNum As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

#End Region

#Region "Other Control Events"

    ''' <summary>
    ''' Passes True so the conflict dialog in VerifyData may let the user continue.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            Call ApplyChanges(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Discards edits by reloading from the database; LoadData also clears the changed state.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Call LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try

            Call ToggleAllPasswd(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try

            Call ToggleAllPasswd(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Grid Control Events"

    ''' <summary>
    ''' Any user change marks the form changed. Description text is normalized through
    ''' FixStringForTool and written back only when it differs; m_IgnoreClicks is held during the
    ''' write-back so the nested CellValueChanged it raises is ignored.
    ''' </summary>
    Private Sub dg1_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellValueChanged
        Dim sCurrent As String = ""
        Dim sNew As String = ""


        Try

            If Not m_IgnoreClicks Then

                Call SetChangedState(True)


                If e.ColumnIndex = ColDesc Then

                    'Format description
                    Dim gRow As DataGridViewRow = dg1.Rows(e.RowIndex)
                    sNew = CStr(gRow.Cells(e.ColumnIndex).Value)
                    ' Guards against an empty cell value so the comparison and normalization
                    ' receive a string.
                    If sNew Is Nothing Then sNew = ""
                    sCurrent = FixStringForTool(sNew)

                    ' Binary comparison, so a normalization that changes only letter case still
                    ' triggers the write-back.
                    If StrComp(sCurrent, sNew, CompareMethod.Binary) <> 0 Then
                        Try
                            m_IgnoreClicks = True
                            gRow.Cells(e.ColumnIndex).Value = sCurrent
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        Finally
                            m_IgnoreClicks = False
                        End Try
                    End If

                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fires as soon as a cell becomes dirty, before the value is committed, so Apply enables
    ''' immediately, for example on the first checkbox click.
    ''' </summary>
    Private Sub dg1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            If Not m_IgnoreClicks Then
                Call SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' The grid can reuse one editing control across cells, so the filter is removed every time and
    ''' re-added only for the description column; this avoids duplicate subscriptions and keeps the
    ''' filter out of other columns.
    ''' </summary>
    Private Sub dg1_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dg1.EditingControlShowing
        Try
            RemoveHandler e.Control.KeyPress, AddressOf Me.DescCellKeyPress

            If dg1.CurrentCell.ColumnIndex = ColDesc Then
                'Only allow Description Text to be valid characters
                AddHandler e.Control.KeyPress, AddressOf Me.DescCellKeyPress
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Delete clears the selected description. MultiSelect is off, so at most one cell is selected,
    ''' and the assignment raises CellValueChanged, which marks the form changed.
    ''' </summary>
    Private Sub dg1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dg1.KeyDown
        Try
            If e.KeyCode = Keys.Delete Then
                If dg1.SelectedCells.Count > 0 Then
                    With dg1.SelectedCells.Item(0)
                        If .ColumnIndex = ColDesc Then .Value = ""
                    End With
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg1.LostFocus
        Try
            dg1.ClearSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A key code of zero after Allow_ToolString_Only marks the keystroke as rejected; any
    ''' exception also rejects it.
    ''' </summary>
    Private Sub DescCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Dim Key As Integer = AscW(e.KeyChar)
            Call Allow_ToolString_Only(Key)
            If Key = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

#End Region

#Region "Text Box Events"

    ''' <summary>
    ''' Filters typed keys only. Pasted text is not filtered here, which is why VerifyData checks
    ''' AllDigits again.
    ''' </summary>
    Private Sub txtDialCode_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDialCode.KeyPress
        Try
            Dim Key As Integer = AscW(e.KeyChar)
            Call Allow_Digits_Only(Key)
            If Key = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' LoadData sets the text with m_IgnoreClicks on, so loading does not count as a change.
    ''' </summary>
    Private Sub txtDialCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDialCode.TextChanged
        Try

            If Not m_IgnoreClicks Then
                'Code modified
                Call SetChangedState(True)

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Gui Actions"

    ''' <summary>
    ''' Shows the generic failure message only when SaveData failed without already showing its own,
    ''' so the user sees exactly one message.
    ''' </summary>
    Private Function ApplyChanges(ByVal FromApplyButton As Boolean) As Boolean
        Dim Success As Boolean
        Dim MsgShown As Boolean
        Try

            Success = SaveData(FromApplyButton, MsgShown)
            If Success = False And MsgShown = False Then
                Call MsgBox("Modified settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            ApplyChanges = Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ApplyChanges = Success
        End Try
    End Function

#End Region

#Region "DAL"

    ''' <summary>
    ''' Returns False if the box, code or relay read fails, but still fills in what it can. A
    ''' missing box gives zero relays and a disabled dial code box; a missing code gives a blank
    ''' one. Example: VirtRelays = 3 with stored relays 0 and 2 yields rows 1, 2 and 3, with row 2
    ''' unchecked and blank. The prior m_IgnoreClicks value is restored, so the method works both
    ''' during Load and from Cancel.
    ''' </summary>
    Public Function LoadData() As Boolean
        Dim Success As Boolean
        Dim I As Integer
        Dim Passwd As Boolean
        Dim Desc As String
        Dim gRow As DataGridViewRow
        Dim IgnoreClicksOld As Boolean

        Dim NewBox As dbBox = Nothing
        Dim VirtCode As dbVirtCode = Nothing
        Dim VirtRelays As Dictionary(Of Integer, dbVirtRelay) = Nothing

        Try

            Success = True
            IgnoreClicksOld = m_IgnoreClicks

            m_IgnoreClicks = True

            If dbAccess.Boxes_GetItem(NewBox, m_MacNum) Then
                m_DevType = NewBox.DevType
                m_NumRelays = NewBox.VirtRelays
                txtDialCode.Enabled = True
            Else
                Success = False
                m_DevType = -1
                m_NumRelays = 0
                txtDialCode.Enabled = False
            End If

            ' Caps typed input at the code length that VerifyData enforces exactly.
            txtDialCode.MaxLength = CURRENT_CODE_LENGTH

            If dbAccess.VirtCodes_GetItem(m_MacNum, VirtCode) Then
                txtDialCode.Text = VirtCode.DialCode
            Else
                Success = False
                txtDialCode.Text = ""
            End If

            'Load Virtual Relay Data
            dg1.SuspendLayout()
            ' Rows are rebuilt from scratch so a reload never leaves stale rows behind.
            dg1.Rows.Clear()
            If m_NumRelays > 0 Then
                If Not dbAccess.VirtRelays_GetAll(m_MacNum, VirtRelays) Then Success = False

                For I = 0 To m_NumRelays - 1
                    If VirtRelays.ContainsKey(I) Then
                        Passwd = VirtRelays(I).NeedsPasswd
                        Desc = VirtRelays(I).Description
                    Else
                        Passwd = False
                        Desc = ""
                    End If

                    gRow = New DataGridViewRow()
                    gRow.CreateCells(dg1)
                    ' Relays are stored 0-based but shown 1-based; SaveData subtracts the one
                    ' again.
                    gRow.Cells(ColIndex).Value = I + 1
                    gRow.Cells(ColPasswd).Value = Passwd
                    gRow.Cells(ColDesc).Value = Desc
                    dg1.Rows.Add(gRow)
                Next
            End If

            LoadData = Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False

        Finally
            dg1.ResumeLayout()
            'Restore ignore clicks
            m_IgnoreClicks = IgnoreClicksOld

            'Turn off changed
            Call SetChangedState(False)

        End Try
    End Function

    ''' <summary>
    ''' Overload for callers other than the Apply button; passing False means conflicting codes
    ''' always block the save.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Try
            Return SaveData(False, MsgShown)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when nothing was pending or the transaction committed. A code that changed
    ''' from a non-empty value and is still referenced by channel mappings goes through
    ''' frmCodeReferences first. The code, the relays, the update-required flag and any mapping sync
    ''' are then written in one transaction, and any failure rolls it back.
    ''' </summary>
    Public Function SaveData(ByVal FromApplyButton As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim Result As frmCodeReferences.ReferenceResult
        Dim Success As Boolean = True
        Dim FinalSuccess As Boolean = False
        Dim ChangeRequiresRefUpdate As Boolean = False
        Dim TranName As String = ""
        Dim CurrentCode As String = ""
        Dim NewCode As String = ""
        Dim HaveCodeResults As Boolean
        Dim gRow As DataGridViewRow
        Dim VirtRelay As dbVirtRelay
        Dim VirtCode As dbVirtCode = Nothing
        Dim VirtRelays As List(Of dbVirtRelay)
        Try

            Success = True
            FinalSuccess = False
            MsgShown = False
            ChangeRequiresRefUpdate = False

            Me.Cursor = Cursors.WaitCursor

            'Skip all this if no changes are pending
            If Not m_InfoChanged Then
                FinalSuccess = True
                Call SetChangedState(False)
                SaveData = FinalSuccess
                Exit Function
            End If

            'Retrieve current value of code
            If dbAccess.VirtCodes_GetItem(m_MacNum, VirtCode) Then
                CurrentCode = VirtCode.DialCode
            Else
                ' With no stored code, a new record is prepared and the current code is empty, so
                ' the reference check below is skipped.
                VirtCode = New dbVirtCode
                VirtCode.MacNum = m_MacNum
                CurrentCode = ""
            End If

            VirtRelays = New List(Of dbVirtRelay)

            'Verify data
            If Not VerifyData(FromApplyButton, CurrentCode, MsgShown) Then
                Success = False
            Else
                ' Restored because VerifyData resets the cursor in its Finally.
                Me.Cursor = Cursors.WaitCursor

                NewCode = txtDialCode.Text
                VirtCode.DialCode = NewCode

                ' Example: changing an empty code to a new one, or keeping the same code, asks
                ' nothing; only replacing an existing, different code checks references.
                If CurrentCode.Length > 0 And CurrentCode <> NewCode Then
                    If dbAccess.Channels_CodeMappingsExist(True, CurrentCode) Then
                        'References exist, ask user what to do
                        Dim frmRefMsg As New frmCodeReferences
                        frmRefMsg.NewCode = NewCode
                        frmRefMsg.OldCode = CurrentCode
                        frmRefMsg.ShowDialog()
                        Result = frmRefMsg.Result
                        frmRefMsg.Dispose()
                        ' Stays set even when the user cancels, but Success False then stops
                        ' everything that uses it.
                        ChangeRequiresRefUpdate = True

                        If Result = frmCodeReferences.ReferenceResult.CancelCodeChange Then
                            Success = False
                            ' Tells ApplyChanges a dialog was already shown, so no generic error
                            ' follows.
                            MsgShown = True
                        Else
                            Me.Cursor = Cursors.WaitCursor
                        End If
                    End If
                End If

                If Success Then
                    For Each gRow In dg1.Rows
                        VirtRelay = New dbVirtRelay
                        VirtRelay.MacNum = m_MacNum
                        ' Reverses the 1-based display numbering from LoadData.
                        VirtRelay.RelayNum = CInt(gRow.Cells(ColIndex).Value) - 1

                        VirtRelay.NeedsPasswd = CBool(gRow.Cells(ColPasswd).Value)
                        ' Normalized again, because a value that was never edited skips the
                        ' normalization in CellValueChanged.
                        VirtRelay.Description = FixStringForTool(CStr(gRow.Cells(ColDesc).Value))
                        VirtRelays.Add(VirtRelay)
                    Next
                End If

                If Success Then
                    'Start the transaction
                    If Not dbAccess.Transaction_Begin(TranName) Then
                        Success = False
                    Else

                        ' Each write runs only if every earlier step succeeded, so the first
                        ' failure stops later writes before rollback.
                        If Success Then
                            If Not dbAccess.VirtCodes_AddEdit(VirtCode) Then Success = False
                        End If

                        If Success Then
                            If Not dbAccess.VirtRelays_AddEdit(m_MacNum, VirtRelays) Then Success = False
                        End If


                        If Success Then
                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Success = False

                        End If

                        'Code change handling
                        If Success Then
                            ' Only ClearCodes and ModifyCodes trigger a mapping sync: ClearCodes
                            ' maps the old code to empty and ModifyCodes maps it to the new code.
                            If ChangeRequiresRefUpdate Then
                                If Result = frmCodeReferences.ReferenceResult.ClearCodes Then
                                    If Not dbAccess.Channels_SyncAfterCodeChange(True, True, CurrentCode, "", HaveCodeResults) Then Success = False
                                ElseIf Result = frmCodeReferences.ReferenceResult.ModifyCodes Then
                                    If Not dbAccess.Channels_SyncAfterCodeChange(True, True, CurrentCode, NewCode, HaveCodeResults) Then Success = False
                                End If
                            End If
                        End If

                        If Not Success Then
                            dbAccess.Transaction_Rollback()
                        Else
                            'commit the transaction
                            FinalSuccess = dbAccess.Transaction_Commit

                            If FinalSuccess Then
                                Call SetChangedState(False)
                                ' When the sync reports results, the main display is refreshed and
                                ' relay groups are checked; otherwise only this device is flagged
                                ' for update.
                                If HaveCodeResults Then
                                    Call frmMaine.DefInstance.RefreshDisplay(False, True, True, False, True)
                                    Call CheckForEmptyRelayGroups()
                                Else
                                    Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                End If
                            End If

                        End If

                    End If
                End If
            End If

            SaveData = FinalSuccess

        Catch ex As Exception
            ' An exception after Transaction_Begin leaves the named transaction open, so it is
            ' rolled back here.
            dbAccess.Transaction_Rollback(TranName)
            Trace.WriteLine(ex.ToString)
            SaveData = FinalSuccess
        Finally
            ' Runs on every path, including the early exit for no changes.
            Me.Cursor = Cursors.Default
        End Try
    End Function

#End Region

#Region "Misc Routines"

    ''' <summary>
    ''' The single place that keeps the main form's pending flag, the Apply/Cancel buttons and
    ''' m_InfoChanged in agreement.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean

        'Set Apply/Cancel buttons enabled accordingly
        '(This also manages the Changes Pending flag)
        Try

            Call frmMaine.DefInstance.SetChangesPending(ChangedState)

            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState

            'Set form changed flag
            m_InfoChanged = ChangedState


            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetChangedState = False
        End Try

    End Function

    ''' <summary>
    ''' Chooses the large or small button images according to the current scale.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try

            If m_Scaler.UseLargeImages Then
                'Look at larger size
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                'Smaller (original) size
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fixed grid: rows cannot be added, deleted or resized, and single-cell selection is
    ''' what dg1_KeyDown relies on. The relay number column is read-only, and its selection colors
    ''' equal its normal colors, so selecting a cell shows no highlight.
    ''' </summary>
    Private Function SetupGridColumns() As Boolean
        Try

            Dim tTextColumn As DataGridViewTextBoxColumn
            Dim tCheckColumn As DataGridViewCheckBoxColumn
            Dim Success As Boolean = True

            dg1.Rows.Clear()
            dg1.Columns.Clear()

            dg1.AutoGenerateColumns = False
            dg1.AllowUserToResizeRows = False
            dg1.AllowUserToAddRows = False
            dg1.AllowUserToDeleteRows = False
            dg1.MultiSelect = False
            dg1.RowHeadersVisible = False
            dg1.SelectionMode = DataGridViewSelectionMode.CellSelect

            'Column - Relay
            tTextColumn = New DataGridViewTextBoxColumn
            tTextColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            tTextColumn.FillWeight = 50
            tTextColumn.Resizable = DataGridViewTriState.NotSet
            ' Minimum widths follow the current scale factor so columns stay readable at large
            ' DPI.
            tTextColumn.MinimumWidth = m_Scaler.ScaleWidthByCurrent(60)
            tTextColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            tTextColumn.HeaderText = "Relay"
            tTextColumn.ValueType = GetType(Integer)
            tTextColumn.ReadOnly = True
            tTextColumn.DefaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
            tTextColumn.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.ControlText
            tTextColumn.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window  'normal cell color
            tTextColumn.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Window
            dg1.Columns.Add(tTextColumn)

            'Column - Checked
            tCheckColumn = New DataGridViewCheckBoxColumn
            tCheckColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            tCheckColumn.FillWeight = 100
            tCheckColumn.Resizable = DataGridViewTriState.NotSet
            tCheckColumn.MinimumWidth = m_Scaler.ScaleWidthByCurrent(120)
            tCheckColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            tCheckColumn.HeaderText = "Require Password"
            tCheckColumn.ValueType = GetType(Boolean)
            tCheckColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            tCheckColumn.DefaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
            tCheckColumn.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.ControlText
            tCheckColumn.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window
            tCheckColumn.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Window
            dg1.Columns.Add(tCheckColumn)

            'Column - Description
            tTextColumn = New DataGridViewTextBoxColumn
            tTextColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            tTextColumn.FillWeight = 250
            tTextColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            ' Limits description input to 30 characters in the editor.
            tTextColumn.MaxInputLength = 30
            tTextColumn.HeaderText = "Description"
            tTextColumn.ValueType = GetType(String)
            dg1.Columns.Add(tTextColumn)

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marks the form changed only if at least one row actually flipped. Example: with every box
    ''' already checked, All changes nothing and Apply stays disabled.
    ''' </summary>
    Private Sub ToggleAllPasswd(ByVal NewValue As Boolean)
        Dim gRow As DataGridViewRow
        Dim Changed As Boolean
        Try

            m_IgnoreClicks = True

            ' Clearing the current cell ends any in-progress checkbox edit, so the cell's
            ' uncommitted value cannot override the bulk assignment.
            dg1.CurrentCell = Nothing
            For Each gRow In dg1.Rows
                If CBool(gRow.Cells(ColPasswd).Value) <> NewValue Then
                    gRow.Cells(ColPasswd).Value = NewValue
                    Changed = True
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
            If Changed Then Call SetChangedState(True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the device is known with relays and the dial code passes the format
    ''' and conflict checks. An unknown device or zero relays returns False without a message, which
    ''' leaves the generic message to ApplyChanges.
    ''' </summary>
    Private Function VerifyData(ByVal FromApplyButton As Boolean, ByVal CurrentCode As String, ByRef MsgShown As Boolean) As Boolean
        Dim ErrText As String

        Dim DataValid, Success As Boolean
        Dim ErrCtrl As Control = Nothing
        Dim CodeText As String

        Dim newCodeItem As dbCodeItem
        Dim InvalidCodes As List(Of dbCodeItem) = Nothing
        Dim frmConflicts As frmCodeErrors

        Try

            Me.Cursor = Cursors.WaitCursor

            Success = False
            MsgShown = False

            'Verify data
            ErrText = ""
            If m_DevType >= 0 And m_NumRelays > 0 Then

                'Dial Code Validation
                If ErrText = "" And Not MsgShown Then

                    'Verify code
                    DataValid = False
                    ' Writes the trimmed text back, so surrounding spaces are removed even when
                    ' validation fails.
                    CodeText = Trim(txtDialCode.Text)
                    txtDialCode.Text = CodeText

                    ' Blank is allowed; otherwise the code needs exactly CURRENT_CODE_LENGTH
                    ' characters, all digits.
                    If CodeText.Length = 0 Then
                        DataValid = True
                    ElseIf CodeText.Length = CURRENT_CODE_LENGTH Then
                        If AllDigits(CodeText) Then DataValid = True
                    End If

                    If Not DataValid Then
                        ErrText = "The Virtual Relay Dial Code must be " & CURRENT_CODE_LENGTH & " digits or left blank."
                        ErrCtrl = txtDialCode
                    End If
                End If

                'Prefix conflict validation
                If ErrText = "" And Not MsgShown Then
                    CodeText = Trim(txtDialCode.Text)

                    ' A blank code cannot conflict, so the conflict lookup runs only for a
                    ' non-empty code.
                    If CodeText.Length > 0 Then

                        newCodeItem = New dbCodeItem
                        newCodeItem.DialCode = CodeText
                        newCodeItem.CodeType = CodeTypes.VirtRelayCode
                        newCodeItem.CurrentCode = CurrentCode
                        newCodeItem.MacNum = m_MacNum
                        newCodeItem.DevType = m_DevType

                        If Not dbAccess.DialCodes_GetItemConflicts(InvalidCodes, newCodeItem) Then
                            ErrText = "The validity of the entered Dial Code could not be determined."
                            ErrCtrl = txtDialCode
                        ElseIf InvalidCodes.Count > 0 Then
                            frmConflicts = New frmCodeErrors
                            frmConflicts.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered
                            frmConflicts.EnteredItem = newCodeItem
                            frmConflicts.InvalidCodes = InvalidCodes
                            frmConflicts.AvoidFullRefresh = True
                            frmConflicts.ShowDialog()
                            ' From the Apply button the user may accept the conflicts and
                            ' continue; from any other caller, or when the user declines, the
                            ' dialog counts as the shown message and the save stops.
                            If Not FromApplyButton Or Not frmConflicts.AllowContinue Then
                                MsgShown = True
                                ErrCtrl = txtDialCode
                            End If

                            frmConflicts.Dispose()
                            frmConflicts = Nothing
                        End If
                    End If

                End If

                'CHECK FOR CONTINUE
                If ErrText = "" And Not MsgShown Then
                    Success = True
                Else
                    If Not MsgShown Then
                        MsgShown = True
                        Me.Cursor = Cursors.Default
                        'Show only initial error
                        Call MsgBox(ErrText, MsgBoxStyle.Exclamation, "Invalid Data")
                    End If

                    If ErrCtrl IsNot Nothing Then
                        If ErrCtrl.Enabled Then ErrCtrl.Focus()
                    End If
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
#End Region


End Class
