' Edits one device's settings, stored as a dbICMain record plus an ordered list of at most 12
' dbICServer rows, all keyed by the MacNum set before the form is shown. LoadData(True) reads the
' box and its feature set to decide which options the device supports, fills the controls and the
' server grid, and then resizes the form through SetMainControlStates. Input handlers call
' SetChangedState, which sets m_InfoChanged and m_ServersChanged and enables Apply and Cancel, but
' only while m_IgnoreClicks is false. Any code that sets controls itself must raise m_IgnoreClicks
' first, or its changes count as user edits. Apply, Copy and Sign all go through ApplyChanges,
' SaveData, VerifyData and VerifyRegServers, which clean up the fields, build the server records
' and write everything in one database transaction.
Option Explicit On
Option Strict On
Imports VoipDataAccess.DataItems
Friend Class frmInformaCast
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' VerifyData keeps a configuration server URL only when it begins with this prefix. Its length
    ''' is also the start of the selection that SelectInitialSlpHint makes inside the hint text.
    ''' </summary>
    Private Const SLP_SERVER_MODE As String = "http://"
    ''' <summary>
    ''' GetSlpServerURL treats any text that starts with this value, or is a leading part of it, as
    ''' empty. Its length marks the end of the segment that SelectInitialSlpHint selects.
    ''' </summary>
    Private Const SLP_SERVER_BASE As String = "http://<SERVER_ADDRESS>"
    ''' <summary>
    ''' Put into an empty SLP box when it gets focus. GetSlpServerURL reports this exact text
    ''' (ignoring case) as empty, so it is never saved unless the user edits it.
    ''' </summary>
    Private Const SLP_SERVER_HINT As String = "http://<SERVER_ADDRESS>:8081/InformaCast/resources/"


    ''' <summary>
    ''' Set in InitializeControls to 255 minus the length of the trimmed lblDNSPrefix text, so the
    ''' label prefix plus the record fits in 255 characters. For example, a 10-character label gives
    ''' 245. It is used both as the text box MaxLength and as the length check in VerifyData.
    ''' </summary>
    Private m_MaxDNSSrvLength%

    ''' <summary>
    ''' These baseline sizes are captured once at Load, before SetMainControlStates changes
    ''' anything. Every later resize subtracts from these originals rather than from the current
    ''' sizes, so repeated layout passes do not add up.
    ''' </summary>
    Private m_OrigFormHeight As Integer       ' track the original form height
    Private m_OrigBoxHeight As Integer        ' track the original group box height
    Private m_OrigRegTop As Integer           ' track the original registration panel top position
    Private m_OrigSlpTop As Integer           ' track the original slp panel top position
    Private m_OrigManualHeight As Integer     ' track the original manual panel height

    ''' <summary>
    ''' These feature flags are all reset to False and then recomputed in LoadData(True) from the
    ''' device type, firmware version and enabled features. They decide which controls are visible,
    ''' which rules VerifyData enforces and which fields SaveData writes. m_AllowActive also needs
    ''' stored ICData with non-blank CfgData.
    ''' </summary>
    Private m_AllowSign As Boolean
    Private m_AllowTraps As Boolean
    Private m_AllowManual As Boolean
    Private m_AllowDNSSrv As Boolean
    Private m_AllowActive As Boolean
    Private m_AllowNtpOnly As Boolean
    Private m_AllowTimeCtrl As Boolean
    Private m_AllowConfigSIP As Boolean
    Private m_AllowRtpTimeout As Boolean    ' track whether RTP timeout is supported

    Private m_MacNum$                  ' store the box info

    ''' <summary>
    ''' While True, every change handler skips SetChangedState, so values the code assigns do not
    ''' mark the form dirty. Load, LoadData and SetSlpServerText raise this flag. LoadData and
    ''' SetSlpServerText restore the previous value afterwards, so nested calls do not lower it
    ''' early.
    ''' </summary>
    Private m_IgnoreClicks As Boolean  ' track whether to ignore click events
    ''' <summary>
    ''' When False, SaveData returns success without touching the database.
    ''' </summary>
    Private m_InfoChanged As Boolean   ' track whether informacast info had changed
    ''' <summary>
    ''' Only grid-related changes, or a reset to False, set this flag. SaveData uses it to decide
    ''' whether to delete and re-add the stored server rows.
    ''' </summary>
    Private m_ServersChanged As Boolean   ' track whether informacast servers had changed
    ''' <summary>
    ''' Set when focus has just put the hint into the SLP box. The first MouseUp then applies the
    ''' hint selection again, because the click that gave focus would otherwise leave only a caret
    ''' position.
    ''' </summary>
    Private m_TrySelectHint As Boolean

    ''' <summary>
    ''' Collects the scale factors passed to ScaleControl. It is later used to choose the image size
    ''' and to scale the pixel constants in SetMainControlStates.
    ''' </summary>
    Private m_Scaler As GuiScaler = New GuiScaler      ' initialize the gui scaler
    ''' <summary>
    ''' Holds the grid editing control that currently has one of the cell KeyPress filters attached.
    ''' ClearEditControl detaches the filters before a new one is attached, because DataGridView
    ''' reuses its editing controls and the handlers would otherwise stack up.
    ''' </summary>
    Private m_EditCtrl As Control = Nothing


#Region " Form Events "
    '=======================================================================
    '       Form Events
    '=======================================================================

    ' Fix to UI scaling
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        ' The base class scales the controls first, then the new factor is recorded, then button
        ' images are chosen for the combined factor. Errors are traced and not rethrown, so
        ' scaling never stops the form from showing.
        Try : MyBase.ScaleControl(factor, specified)   ' pass the scaling factor to base class
            m_Scaler.AdjustCurrentFactor(factor)       ' record the latest factor change
            SetupButtonImages()                        ' rescale any images if necessary
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmInformaCast_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clicks are ignored for the whole load, so the Checked and Text assignments made while
        ' filling controls do not mark the form changed. Finally lowers the flag again even if
        ' loading fails.
        Try : m_IgnoreClicks = True
            m_TrySelectHint = False
            ' These sizes must be recorded before LoadData(True), because that call runs
            ' SetMainControlStates, which shrinks these same controls.
            m_OrigFormHeight = Height                  ' track the original form height
            m_OrigBoxHeight = gbSettings.Height        ' track the original group box height
            m_OrigRegTop = PanelReg.Top                ' track the original Registration panel top position
            m_OrigSlpTop = rbSLP.Top                   ' track the original slp panel top position
            m_OrigManualHeight = PanelManual.Height    ' track the original manual panel height

            ' A False state clears both m_InfoChanged and m_ServersChanged and disables Apply and
            ' Cancel.
            SetChangedState(False)                     ' initialize the info change state
            InitializeControls()                       ' initialize controls on the form
            ' True makes LoadData recompute the feature flags and apply the layout. Cancel passes
            ' False to reread only the stored records.
            LoadData(True)                             ' load the user information from the database
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        Finally : m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Identifies the device. It must be set before the form loads, because Load reads the box, its
    ''' features and its records by this value. It is also passed on to the copy, sign and
    ''' active-view dialogs.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

#End Region
#Region " Button Events "
    '=======================================================================
    '       Button Events
    '=======================================================================

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' ApplyChanges shows its own message on failure, so its result is not needed here.
        Try : ApplyChanges()                           ' try to apply any modifications

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Rereads the stored records without re-evaluating the features. LoadData then resets the
        ' changed state, so every pending edit is dropped.
        Try : LoadData(False)                          ' reload original activation information

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Try
            ' The copy dialog opens only after the form's current values have been validated and
            ' stored. If validation or saving fails, the user sees a message and nothing is
            ' copied.
            If ApplyChanges() Then
                Cursor = Cursors.WaitCursor
                Dim CpStg As New frmCopySettings
                ' Tells the shared copy dialog which group of settings to copy to other devices.
                CpStg.CopyType = frmCopySettings.CopyTypes.CopyInformaCast
                CpStg.MacNum = m_MacNum
                CpStg.ShowDialog()
                CpStg.Dispose()
            End If

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        Finally : Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Dim MainData As dbICMain = Nothing
        Try

            MainData = New dbICMain
            ' Builds a fresh record of default values. Nothing is written to the database here;
            ' the defaults only replace the control contents until Apply.
            Call InitDefaults(MainData, m_AllowNtpOnly) ' initialize any values
            MainData.MacNum = m_MacNum

            ' In VB the = operator binds tighter than And, so this reads as m_AllowTraps And
            ' (m_AllowManual = False). A device with traps and no manual support defaults to
            ' disabled; every other device defaults to enabled. For example, traps True and manual
            ' False gives ICEnabled False.
            If m_AllowTraps And m_AllowManual = False Then
                MainData.ICEnabled = False
            Else
                MainData.ICEnabled = True
            End If

            ' m_IgnoreClicks is not raised here, so every control whose value actually changes
            ' fires its handler. That is how Defaults marks the form changed and enables Apply.
            FillMainControls(MainData)

            ' Clearing a non-empty grid counts as a server change, so the next save deletes the
            ' stored server rows. An already empty grid leaves the server flag alone.
            If dg1.Rows.Count > 0 Then
                dg1.Rows.Clear()
                SetGridButtonStates()
                SetChangedState(True, True) ' Because the grid element changed, there was a change
            End If
            dg1.ClearSelection()

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSign.Click
        Try
            ' As with Copy, the sign dialog opens only once the current values validate and are
            ' stored.
            If ApplyChanges() Then
                Cursor = Cursors.WaitCursor
                Dim SgStg As New frmICSigns
                SgStg.MacNum = m_MacNum
                SgStg.ShowDialog()
                SgStg.Dispose()
            End If

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        Finally : Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdView.Click
        Try
            Dim ActFrm As frmICActive
            Dim ActData As dbICMain
            Dim ActSrvrs As List(Of dbICServer)
            ActFrm = New frmICActive
            ActFrm.MacNum = m_MacNum

            ActFrm.ShowDialog()
            ' Only when the active-view dialog reports that its values should be kept are its
            ' interval, keep-alive and server list copied into this form. Nothing is saved until
            ' Apply.
            If ActFrm.StoreSettings Then
                ActData = ActFrm.MainData
                ActSrvrs = ActFrm.ServerData

                If ActData IsNot Nothing And ActSrvrs IsNot Nothing Then
                    ' Checking rbReg fires Radio_CheckedChanged, which updates the enabled panels
                    ' because clicks are not being ignored here.
                    rbReg.Checked = True
                    txtRegInt.Text = CStr(ActData.RegIntervalSec)
                    txtKeepAlive.Text = CStr(ActData.CapKeepAlive)
                    FillServersGrid(ActSrvrs)
                    ' Marks both the main record and the server list as changed, so SaveData
                    ' rewrites the server rows taken from the active data.
                    SetChangedState(True, True)

                End If
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' by hand.
            ActFrm.Dispose()
            ActFrm = Nothing

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            Dim gRow As DataGridViewRow
            Dim nRow As Integer
            ' 12 is the row limit. SetGridButtonStates and VerifyRegServers apply the same limit.
            If dg1.Rows.Count < 12 Then
                gRow = New DataGridViewRow()
                gRow.CreateCells(dg1)
                ' A new row starts with an empty server, port 8081 and the same prefix that
                ' VerifyRegServers uses as its default. The empty server cell fails validation
                ' until the user fills it in.
                gRow.Cells(colServer.Index).Value = ""
                gRow.Cells(colPort.Index).Value = 8081
                gRow.Cells(colPrefix.Index).Value = "InformaCast/admin?cmd=spkr"
                nRow = dg1.Rows.Add(gRow)
                SetGridButtonStates()
                SetChangedState(True, True) ' Because the grid element changed, there was a change
                ' Puts the current cell on the new row's server column and focuses the grid, so
                ' the user can start typing at once.
                dg1.CurrentCell = dg1.Rows.Item(nRow).Cells(colServer.Index)
                dg1.Focus()
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            ' Needs at least one selected cell. The row that is removed is the one holding the
            ' current cell.
            If dg1.Rows.Count > 0 AndAlso dg1.SelectedCells.Count > 0 Then
                Dim gRow As DataGridViewRow = dg1.CurrentRow
                If gRow IsNot Nothing Then
                    dg1.Rows.Remove(gRow)
                    HandleRowRemoved() ' Since the grid element has been removed, handle this
                End If
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMoveUp.Click
        Try
            If dg1.SelectedCells.Count > 0 AndAlso dg1.CurrentCell IsNot Nothing Then
                ' Moves a row by removing it and inserting the same row object one index higher.
                ' For example, a row at index 2 goes through RemoveAt(2) and then Insert(1). Order
                ' matters because VerifyRegServers numbers ServerID in grid order.
                Dim nRow As Integer = dg1.CurrentCell.RowIndex
                If nRow > 0 Then
                    Dim gRow As DataGridViewRow = dg1.Rows(nRow)
                    dg1.Rows.RemoveAt(nRow)
                    dg1.Rows.Insert(nRow - 1, gRow)
                    dg1.ClearSelection()
                    ' Selects the moved row again, so repeated clicks keep moving the same row.
                    dg1.CurrentCell = gRow.Cells(colServer.Index)
                    dg1.CurrentRow.Selected = True
                    SetChangedState(True, True) ' Because the grid element changed, there was a change
                End If
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMoveDown.Click
        Try
            If dg1.SelectedCells.Count > 0 AndAlso dg1.CurrentCell IsNot Nothing Then
                Dim nRow As Integer = dg1.CurrentCell.RowIndex
                ' The last row cannot move down. With 3 rows, a row at index 2 stays where it is.
                If nRow < dg1.Rows.Count - 1 Then
                    Dim gRow As DataGridViewRow = dg1.Rows(nRow)
                    dg1.Rows.RemoveAt(nRow)
                    dg1.Rows.Insert(nRow + 1, gRow)
                    dg1.ClearSelection()
                    dg1.CurrentCell = gRow.Cells(colServer.Index)
                    dg1.CurrentRow.Selected = True
                    SetChangedState(True, True) ' Because the grid element changed, there was a change
                End If
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region
#Region " Input Events "
    ' =======================================================================
    '       Input Events
    ' =======================================================================

    Private Sub chkEnabled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnabled.CheckedChanged
        Try
            ' The enabled box changes which controls are active and whether VerifyData reports
            ' errors or quietly replaces bad values.
            If m_IgnoreClicks = False Then
                SetChangedState(True)  ' specify that a change has been made
                SetEnabledStates()
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub Radio_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbConfig.CheckedChanged, rbReg.CheckedChanged, rbSLP.CheckedChanged, rbDNSSrv.CheckedChanged
        Try
            ' CheckedChanged fires both for the radio that is cleared and for the one that is set.
            ' Acting only on the newly checked one avoids running the work twice.
            If m_IgnoreClicks = False AndAlso DirectCast(sender, RadioButton).Checked Then
                SetChangedState(True)  ' specify that a change has been made
                SetEnabledStates()
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' These edits use the one-argument SetChangedState, so they mark only the main record as
    ''' changed and leave the server flag as it is.
    ''' </summary>
    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles txtTftpSrvr.TextChanged, chkTime.CheckedChanged, _
        chkConfigSIP.CheckedChanged, txtSlpSrvr.TextChanged, _
        txtRegInt.TextChanged, txtKeepAlive.TextChanged, txtRtpTimeout.TextChanged, _
        txtDNSPrimarySrvr.TextChanged
        Try
            If m_IgnoreClicks = False Then
                SetChangedState(True)      ' specify that a change has been made
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub HostField_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDNSPrimarySrvr.KeyPress
        Try
            ' The key is passed as a character code to the helper. If the code comes back as zero,
            ' the keystroke is swallowed. Any error also swallows the key.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_HostNameChars_Only(KeyAscii, True, False)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString) : e.Handled = True
        End Try
    End Sub
    ''' <summary>
    ''' Only typed keys are filtered here; pasted text is not. VerifyData therefore checks these
    ''' fields again with AllDigits and the allowed ranges.
    ''' </summary>
    Private Sub NumField_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtKeepAlive.KeyPress, txtRegInt.KeyPress, txtRtpTimeout.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString) : e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Limits typed keys to the characters the IP helper accepts. Together with the 15-character
    ''' MaxLength set in InitializeControls, this fits a dotted-quad address.
    ''' </summary>
    Private Sub txtTftpSrvr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTftpSrvr.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception : Trace.WriteLine(ex.ToString) : e.Handled = True
        End Try
    End Sub

#End Region
#Region " Slp Text Events "
    ' =======================================================================
    '       Slp Text Events
    ' =======================================================================
    Private Sub txtSlpSrvr_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSlpSrvr.GotFocus
        Try
            m_TrySelectHint = False
            ' If the effective URL is empty (blank, the hint, or text that matches the base), the
            ' hint is shown and its address segment is selected, so typing replaces just that
            ' segment.
            If String.IsNullOrWhiteSpace(GetSlpServerURL) Then
                m_TrySelectHint = True
                ' Goes through SetSlpServerText, so putting the hint in does not mark the form
                ' changed.
                SetSlpServerText(SLP_SERVER_HINT) ' initialize the text to the hint string
                SelectInitialSlpHint()
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtSlpSrvr_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSlpSrvr.LostFocus
        Try
            ' On leaving the box, its text is replaced by the effective URL. An untouched hint, or
            ' a partial copy of the base, becomes empty; other text is only trimmed.
            Dim strValue$ = GetSlpServerURL()
            If StrComp(txtSlpSrvr.Text, strValue, CompareMethod.Binary) <> 0 Then
                SetSlpServerText(strValue)
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtSlpSrvr_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSlpSrvr.MouseUp
        Try
            ' This is a one-shot: only the first mouse release after the hint is inserted selects
            ' it again.
            If m_TrySelectHint = True Then
                m_TrySelectHint = False
                SelectInitialSlpHint()
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SelectInitialSlpHint()
        Try
            ' Selects only while the text is still exactly the hint. Once the user has edited it,
            ' their caret is left alone.
            If StrComp(txtSlpSrvr.Text, SLP_SERVER_HINT, CompareMethod.Binary) = 0 Then
                ' With the constants as defined, the selection starts at character 7 (just after
                ' the mode prefix) and runs for 16 characters, up to the end of the base.
                txtSlpSrvr.SelectionStart = SLP_SERVER_MODE.Length
                txtSlpSrvr.SelectionLength = SLP_SERVER_BASE.Length - SLP_SERVER_MODE.Length
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Sets the text with m_IgnoreClicks forced to True and then restores the caller's value.
    ''' Swapping the hint in or out is therefore not an edit, and a True value set by the caller
    ''' stays True.
    ''' </summary>
    Private Sub SetSlpServerText(ByVal strValue As String)
        Dim curIgnore As Boolean
        Try
            curIgnore = m_IgnoreClicks
            m_IgnoreClicks = True
            txtSlpSrvr.Text = strValue
        Catch ex As Exception
        Finally : m_IgnoreClicks = curIgnore
        End Try
    End Sub

#End Region
#Region " GridView Events "
    ' =======================================================================
    '       GridView Events
    ' =======================================================================

    Private Sub dg1_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dg1.CellBeginEdit
        ' Detaches the filters from the previous editing control before the new edit begins.
        Try : ClearEditControl()
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellValidated
        Try
            ' Skips validation during code-driven loads and for header cells, whose index is -1.
            If m_IgnoreClicks = False AndAlso (e.RowIndex >= 0 And e.ColumnIndex >= 0) Then
                ' ValidateCell writes the cleaned value back and sets ErrorText. Its result is not
                ' used here; the errors show as cell error icons whenever SetEnabledStates has
                ' turned ShowCellErrors on.
                Call ValidateCell(dg1.Rows(e.RowIndex).Cells(e.ColumnIndex))
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dg1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            If m_IgnoreClicks = False Then
                ' Any edit in a grid cell marks the server list changed, so SaveData rewrites the
                ' stored server rows.
                SetChangedState(True, True)
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dg1.EditingControlShowing
        Try
            ClearEditControl()
            ' Chooses the key filter by column: the server column gets host or IP characters, the
            ' port column gets digits, and the prefix column gets no filter at all.
            m_EditCtrl = e.Control
            Dim gCell As DataGridViewCell = dg1.CurrentCell
            If gCell IsNot Nothing Then
                Select Case gCell.ColumnIndex
                    Case colServer.Index
                        AddHandler m_EditCtrl.KeyPress, AddressOf HostCellKeyPress
                    Case colPort.Index
                        AddHandler m_EditCtrl.KeyPress, AddressOf NumericCellKeyPress
                End Select
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub dg1_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dg1.UserDeletedRow
        Try
            ' Rows the user deletes with the Delete key take the same path as the delete button.
            HandleRowRemoved() ' Since the grid element has been removed, handle this
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub ClearEditControl()
        Try
            If m_EditCtrl IsNot Nothing Then
                ' Removing a handler that is not attached does nothing, so both filters are
                ' removed without checking which one was added.
                RemoveHandler m_EditCtrl.KeyPress, AddressOf HostCellKeyPress
                RemoveHandler m_EditCtrl.KeyPress, AddressOf NumericCellKeyPress
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        Finally : m_EditCtrl = Nothing
        End Try
    End Sub

    Private Sub HostCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Integer
        Try
            ' Control characters such as backspace always get through.
            If Char.IsControl(e.KeyChar) = False Then
                KeyAscii = AscW(e.KeyChar)
                ' Devices with manual support accept host name characters. All others accept only
                ' IP characters, which matches their 15-character MaxInputLength and
                ' ValidateCell's rejection of host names when m_AllowManual is False.
                If m_AllowManual Then
                    Allow_HostNameChars_Only(KeyAscii, True, False)
                Else
                    Allow_IPDigits_Only(KeyAscii)
                End If
                If KeyAscii = 0 Then
                    e.Handled = True
                End If
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub NumericCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            ' Only digits and control keys are allowed. The port range is checked later by
            ' ValidPort inside ValidateCell.
            If Char.IsDigit(e.KeyChar) = False AndAlso Char.IsControl(e.KeyChar) = False Then
                e.Handled = True
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region
#Region " Load, Save, Validate "
    ' =======================================================================
    '       Load, Save, Validate
    ' =======================================================================
    Private Function ApplyChanges() As Boolean
        Dim StoreOK, MsgShown As Boolean
        Try
            ' MsgShown comes back True when VerifyData has already shown its own message, so the
            ' generic message below is not shown a second time.
            StoreOK = SaveData(MsgShown)
            ' The generic message appears only when saving failed without any message, for example
            ' when the transaction could not be committed.
            If Not StoreOK And Not MsgShown Then
                MsgBox _
                    ("Modified InformaCast settings could not be saved at this time.", _
                    MsgBoxStyle.Exclamation, "Data Error")
            End If
            ' Returns True when nothing had changed, because SaveData reports success when
            ' m_InfoChanged is False.
            ApplyChanges = StoreOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ApplyChanges = StoreOK
        End Try
    End Function

    ''' <summary>
    ''' Copies a record into the controls. It returns False only for a Nothing record or an
    ''' exception. The feature flags must already be set, because they decide several of the values
    ''' shown.
    ''' </summary>
    Private Function FillMainControls(ByVal MainRec As dbICMain) As Boolean
        Dim Success As Boolean
        Try
            Success = True
            If MainRec Is Nothing Then
                Success = False

            Else
                With MainRec
                    chkEnabled.Checked = .ICEnabled
                    ' NTP-only devices always show this box unchecked. Devices without time
                    ' control always show it checked, whatever is stored.
                    If m_AllowNtpOnly Then
                        chkTime.Checked = False
                    Else
                        chkTime.Checked = If(m_AllowTimeCtrl, .UseServerTime, True)
                    End If

                    ' ConfigSIP is shown as False when the device lacks SIP support.
                    chkConfigSIP.Checked = CBool(If(m_AllowConfigSIP, .ConfigSIP, False))

                    ' Shows 5 when the RTP timeout is not supported; in that case the box is
                    ' hidden by LoadData anyway.
                    txtRtpTimeout.Text = CStr(If(m_AllowRtpTimeout, .RtpTimeout, 5))
                    txtDNSPrimarySrvr.Text = .DNSPrimarySrvr
                    txtSlpSrvr.Text = .SlpSrvr
                    txtTftpSrvr.Text = .TftpSrvr
                    txtRegInt.Text = CStr(.RegIntervalSec)
                    txtKeepAlive.Text = CStr(.CapKeepAlive)
                    ' Trap-only devices always use the registration radio. Otherwise the priority
                    ' is DNS SRV (if allowed), then RegOverride, then SlpOverride, then SLP. For
                    ' example, DNSSrvSelected True on a device without DNS SRV, with RegOverride
                    ' True, selects rbReg.
                    If m_AllowTraps And m_AllowManual = False Then
                        rbReg.Checked = True
                    Else
                        If m_AllowDNSSrv And .DNSSrvSelected Then
                            rbDNSSrv.Checked = True
                        ElseIf .RegOverride Then
                            rbReg.Checked = True
                        ElseIf .SlpOverride Then
                            rbConfig.Checked = True
                        Else
                            rbSLP.Checked = True
                        End If
                    End If
                End With
            End If
            FillMainControls = Success
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            FillMainControls = False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the grid from the list. A row that throws is traced and skipped, and a Nothing list
    ''' leaves the grid empty. Finally updates the grid buttons even on failure.
    ''' </summary>
    Private Function FillServersGrid(ByVal ServerRecs As List(Of dbICServer)) As Boolean
        Dim Success As Boolean
        Try
            Success = True
            dg1.Rows.Clear()
            If ServerRecs IsNot Nothing Then
                For Each ServerRec As dbICServer In ServerRecs
                    Try
                        Dim gRow As DataGridViewRow = New DataGridViewRow()
                        gRow.CreateCells(dg1)
                        gRow.Cells(colServer.Index).Value = ServerRec.ServerAddress
                        gRow.Cells(colPort.Index).Value = ServerRec.ServerPort
                        gRow.Cells(colPrefix.Index).Value = ServerRec.Prefix
                        dg1.Rows.Add(gRow)
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    End Try
                Next
            End If
            ' Clears the highlight the grid puts on its first row by default.
            dg1.ClearSelection()
            FillServersGrid = Success
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            FillServersGrid = False
        Finally
            SetGridButtonStates()
        End Try
    End Function

    ' This function will filter out invalid entries such as those selected due to 
    '   user click-actions
    Private Function GetSlpServerURL() As String
        Dim strResult As String
        strResult = Trim(txtSlpSrvr.Text)
        If String.IsNullOrWhiteSpace(strResult) Then
            strResult = String.Empty
        ElseIf StrComp(strResult, SLP_SERVER_HINT, CompareMethod.Text) = 0 Then
            strResult = String.Empty
        ElseIf strResult.StartsWith(SLP_SERVER_BASE, StringComparison.OrdinalIgnoreCase) Then
            strResult = String.Empty
        ElseIf (strResult.Length <= SLP_SERVER_BASE.Length And SLP_SERVER_BASE.StartsWith(strResult, StringComparison.OrdinalIgnoreCase)) Then
            strResult = String.Empty
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Shared by the delete button and by deletion from the keyboard. It marks the server list
    ''' changed so the removal is saved, then selects the row that has become current.
    ''' </summary>
    Private Sub HandleRowRemoved()
        Try
            SetGridButtonStates()
            SetChangedState(True, True) ' Because the grid element changed, there was a change
            If dg1.CurrentRow IsNot Nothing Then
                dg1.CurrentRow.Selected = True
            End If
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the input limits. The numeric fields get the digit count of their maximum constant, so
    ''' a four-digit maximum allows four characters.
    ''' </summary>
    Private Function InitializeControls() As Boolean
        Try ' restrict text box size
            ' SLP is the starting radio before any data arrives; FillMainControls then picks the
            ' stored mode.
            rbSLP.Checked = True
            txtTftpSrvr.MaxLength = 15
            txtSlpSrvr.MaxLength = 255
            txtRegInt.MaxLength = CStr(IC_REG_INTERVAL_MAX).Length
            txtKeepAlive.MaxLength = CStr(IC_KEEP_ALIVE_MAX).Length
            txtRtpTimeout.MaxLength = CStr(IC_RTP_TIMEOUT_MAX).Length
            colPort.MaxInputLength = CStr(PORT_MAX).Length
            colPrefix.MaxInputLength = 255
            ' Leaves room for the fixed DNS label prefix inside a 255-character total.
            m_MaxDNSSrvLength = 255 - Trim(lblDNSPrefix.Text).Length
            txtDNSPrimarySrvr.MaxLength = m_MaxDNSSrvLength
            InitializeControls = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            InitializeControls = False
        End Try
    End Function
    ''' <summary>
    ''' True re-evaluates the device features and layout; False only reloads the records. It returns
    ''' False if any step fails, but it still fills the controls, with defaults where a record is
    ''' missing.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        Dim Success, SigningData, IgnoreDataErrors As Boolean
        Dim DeviceType As Integer
        Dim FwVersion As Version
        Dim ActFeatures As VoipDeviceInfo.FeatureSet = Nothing
        Dim TheBox As dbBox = Nothing
        Dim ActData As dbICData = Nothing
        Try
            Success = True
            SigningData = False
            ' Keeps the caller's ignore state, so a call made while another load is under way does
            ' not lower the flag at the end.
            IgnoreDataErrors = m_IgnoreClicks ' Save this value if this is an internal non-initialization load from another page
            m_IgnoreClicks = True
            If InitDevice Then
                Try
                    ' Every flag is cleared before the lookups, so a failed lookup leaves all
                    ' optional features turned off.
                    m_AllowSign = False
                    m_AllowTraps = False
                    m_AllowManual = False
                    m_AllowDNSSrv = False
                    m_AllowActive = False
                    m_AllowTimeCtrl = False
                    m_AllowNtpOnly = False
                    m_AllowConfigSIP = False
                    m_AllowRtpTimeout = False
                    If dbAccess.Boxes_GetItem(TheBox, m_MacNum) = False Then
                        Success = False
                    Else
                        Dim FTypes As List(Of VoipDeviceInfo.DeviceEnums.FeatureTypes)
                        ' Requests only the feature types of the two groups this form uses.
                        FTypes = VoipDeviceInfo.DeviceInfo.GetFeatureTypesForGroups( _
                                 New List(Of VoipDeviceInfo.DeviceEnums.FeatureGroups) From {VoipDeviceInfo.DeviceEnums.FeatureGroups.InformaCast, _
                                                                                            VoipDeviceInfo.DeviceEnums.FeatureGroups.SignDisplay})

                        If Not dbAccess.Features_GetDeviceSet(ActFeatures, m_MacNum, FTypes, False) Then
                            Success = False   ' specify that an error occurred
                        Else
                            ' The box data is validated
                            SigningData = True
                            DeviceType = TheBox.DevType
                            FwVersion = TheBox.GetVersion
                            ' Each flag comes from the device-type table, checked against the
                            ' enabled features and the firmware version.
                            m_AllowTraps = modVIPTool.DEVINFO(DeviceType).IC_SnmpTraps.HasFeature(ActFeatures, FwVersion)
                            m_AllowManual = modVIPTool.DEVINFO(DeviceType).IC_Manual.HasFeature(ActFeatures, FwVersion)
                            m_AllowDNSSrv = modVIPTool.DEVINFO(DeviceType).IC_DNSSrv.HasFeature(ActFeatures, FwVersion)
                            m_AllowConfigSIP = modVIPTool.DEVINFO(DeviceType).IC_SIPSupport.HasFeature(ActFeatures, FwVersion)
                            m_AllowNtpOnly = modVIPTool.DEVINFO(DeviceType).IC_NtpOnly.HasFeature(ActFeatures, FwVersion)
                            m_AllowTimeCtrl = modVIPTool.DEVINFO(DeviceType).IC_TimeCtrl.HasFeature(ActFeatures, FwVersion)
                            m_AllowRtpTimeout = modVIPTool.DEVINFO(DeviceType).IC_RtpTimeout.HasFeature(ActFeatures, FwVersion)

                            ' The active-view button is offered only to manual-capable devices
                            ' that have stored ICData with non-blank CfgData.
                            If m_AllowManual Then
                                If dbAccess.ICData_GetItem(m_MacNum, ActData) = True _
                                 AndAlso Not String.IsNullOrWhiteSpace(ActData.CfgData) Then
                                    m_AllowActive = True
                                End If
                            End If
                            ' Signs are allowed when either the font-color or the color-priority
                            ' capability is present.
                            If modVIPTool.DEVINFO(DeviceType).Allow_IC_SignFontColor(ActFeatures, FwVersion) Then
                                m_AllowSign = True
                            ElseIf modVIPTool.DEVINFO(DeviceType).Allow_IC_ColorPriority(ActFeatures, FwVersion) Then
                                m_AllowSign = True
                            End If
                        End If
                    End If

                Catch ex As Exception
                    Success = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' Runs even if the lookups failed. With the flags still False, the SIP and RTP
                    ' controls stay hidden. PanelManual is hidden here and shown again by
                    ' SetMainControlStates when the device supports it.
                    chkConfigSIP.Visible = m_AllowConfigSIP
                    lblRtpTimeout.Visible = m_AllowRtpTimeout
                    txtRtpTimeout.Visible = m_AllowRtpTimeout
                    PanelManual.Visible = False
                End Try
            End If

            ' The main record and the servers are both loaded even after a feature failure, and
            ' each failure only clears Success.
            If LoadMain() = False Then
                Success = False
            End If

            If LoadServers() = False Then
                Success = False
            End If

            LoadData = Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False
        Finally
            ' Enabled states are applied first, then the changed state is cleared. Layout runs
            ' only on an initial load. SigningData is True only when both the box and its features
            ' were read, so otherwise the settings area and buttons are hidden.
            SetEnabledStates()  ' enable/disable info entry controls based on the current state
            SetChangedState(False)  ' reset the change state to false since data has been loaded
            If InitDevice Then
                SetMainControlStates(SigningData)
            End If
            dg1.ClearSelection()
            ' Restores the ignore state the caller had, rather than always lowering it.
            m_IgnoreClicks = IgnoreDataErrors
        End Try
    End Function

    Private Function LoadMain() As Boolean
        Dim Success As Boolean
        Dim TheRec As dbICMain = Nothing
        Try
            Success = True
            ' A missing record is replaced by defaults carrying this MacNum. The controls are
            ' still filled, but the load reports failure.
            If dbAccess.ICMain_GetItem(m_MacNum, TheRec) = False Then
                Success = False
                TheRec = New dbICMain()
                Call InitDefaults(TheRec, m_AllowNtpOnly) ' initialize any values
                TheRec.MacNum = m_MacNum
            End If

            If FillMainControls(TheRec) = False Then
                Success = False
            End If
            LoadMain = Success

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            LoadMain = False
        End Try
    End Function

    Private Function LoadServers() As Boolean
        Dim Success As Boolean
        Dim TheRecs As List(Of dbICServer) = Nothing
        Try
            Success = True
            ' Even when the fetch fails, FillServersGrid still runs and clears the grid.
            If dbAccess.ICServers_GetAll(m_MacNum, TheRecs) = False Then
                Success = False
            End If

            If FillServersGrid(TheRecs) = False Then
                Success = False
            End If

            LoadServers = Success

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            LoadServers = False
        End Try
    End Function

    '=======================================================================
    '   Function used to save user informaCast information to the database
    '       MsgShown: variable to indicate if a message has been shown
    '=======================================================================
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        ' Returns True when nothing changed or when the transaction committed. MsgShown tells the
        ' caller whether a validation message was already shown.
        Dim Success, Done, DataChanged As Boolean
        Dim trId As String = ""
        Dim MainRec As dbICMain
        Dim ServerRecs As List(Of dbICServer) = Nothing
        Try
            Success = False : MsgShown = False : Done = True
            ' With no pending change the function succeeds without touching the database.
            If m_InfoChanged = False Then
                Success = True
            ElseIf VerifyData(MsgShown, ServerRecs) = False Then
                Done = False
            Else
                Me.Cursor = Cursors.WaitCursor   ' show the wait cursor

                ' Use this to clear all entries and initialize everything to zero
                '-----------------------------------------------------------------------
                MainRec = New dbICMain
                ' Starts from defaults, so every field not set below gets its default value.
                Call InitDefaults(MainRec, m_AllowNtpOnly)
                '-----------------------------------------------------------------------

                MainRec.MacNum = m_MacNum
                MainRec.ICEnabled = chkEnabled.Checked

                ' All mode overrides start False and are set only by the mode logic below.
                MainRec.DNSSrvSelected = False
                MainRec.SlpOverride = False
                MainRec.RegOverride = False

                ' VerifyData has already made this text a value from 2 to 60 or the default, so
                ' CInt does not see bad input.
                If m_AllowRtpTimeout Then MainRec.RtpTimeout = CInt(txtRtpTimeout.Text)

                ' Mirrors the time logic in FillMainControls: NTP-only forces False, and no time
                ' control forces True.
                If m_AllowNtpOnly Then
                    MainRec.UseServerTime = False
                Else
                    MainRec.UseServerTime = If(m_AllowTimeCtrl, chkTime.Checked, True)
                End If

                MainRec.ConfigSIP = CBool(If(m_AllowConfigSIP, chkConfigSIP.Checked, False))

                ' Manual devices take the mode from the radios. When none of DNS SRV, Config or
                ' Reg is checked, SLP mode is stored by leaving all three flags False.
                If m_AllowManual Then
                    If m_AllowDNSSrv And rbDNSSrv.Checked Then

                        MainRec.DNSSrvSelected = True
                        MainRec.SlpOverride = False
                        MainRec.RegOverride = False

                    ElseIf rbConfig.Checked Then

                        MainRec.DNSSrvSelected = False
                        MainRec.SlpOverride = True
                        MainRec.RegOverride = False

                    ElseIf rbReg.Checked Then

                        MainRec.DNSSrvSelected = False
                        MainRec.SlpOverride = False
                        MainRec.RegOverride = True

                    Else

                        MainRec.DNSSrvSelected = False
                        MainRec.SlpOverride = False
                        MainRec.RegOverride = False

                    End If

                    ' The DNS record is stored only where DNS SRV is allowed. The SLP URL goes
                    ' through GetSlpServerURL, so the hint text is never stored.
                    MainRec.DNSPrimarySrvr = If(m_AllowDNSSrv, txtDNSPrimarySrvr.Text, "")
                    MainRec.SlpSrvr = GetSlpServerURL()
                    MainRec.TftpSrvr = txtTftpSrvr.Text
                    ' These fields hold valid or default digits after VerifyData.
                    MainRec.RegIntervalSec = CInt(txtRegInt.Text)
                    MainRec.CapKeepAlive = CInt(txtKeepAlive.Text)
                ElseIf m_AllowTraps Then
                    MainRec.DNSSrvSelected = False
                    MainRec.SlpOverride = False
                    MainRec.RegOverride = True
                End If

                ' Registration mode is dropped when there are no valid servers. For example, a
                ' disabled device with an empty grid passes validation and is stored without
                ' RegOverride.
                If MainRec.RegOverride Then
                    If ServerRecs Is Nothing Then
                        MainRec.RegOverride = False
                    ElseIf ServerRecs.Count = 0 Then
                        MainRec.RegOverride = False
                    End If
                End If

                ' Every write below shares one transaction, and any failure rolls back all of
                ' them.
                If dbAccess.Transaction_Begin(trId) = False Then
                    Done = False
                Else  ' begin transaction 
                    ' add or update into main informacast database table
                    If Done AndAlso dbAccess.ICMain_AddEdit(MainRec) = False Then
                        Done = False
                    End If

                    ' Delete all servers and add 0 or more servers where applies
                    If (m_ServersChanged Or (Not m_AllowManual And Not m_AllowTraps)) Then
                        If Done Then
                            If Not dbAccess.ICServers_Delete(m_MacNum, DataChanged) Then
                                Done = False
                            End If
                        End If
                        If Done AndAlso m_ServersChanged AndAlso Not dbAccess.ICServers_Add(ServerRecs) Then
                            Done = False
                        End If
                    End If

                    ' When the feature is enabled, the web interface's HTTPS-only setting is set
                    ' to False inside the same transaction.
                    If Done AndAlso MainRec.ICEnabled AndAlso Not dbAccess.WebInterface_SetHttpsOnly(m_MacNum, False, DataChanged) Then
                        Done = False
                    End If

                    ' Set update required
                    If Done AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                        Done = False
                    End If

                    If Not Done Then
                        dbAccess.Transaction_Rollback()
                    Else
                        Success = dbAccess.Transaction_Commit
                        If Success Then
                            ' The changed state is cleared only after a successful commit, so a
                            ' failed save keeps Apply and Cancel enabled.
                            SetChangedState(False)
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        End If
                    End If
                End If
            End If
            SaveData = Success

        Catch ex As Exception : dbAccess.Transaction_Rollback(trId)
            Trace.WriteLine(ex.ToString)
            SaveData = Success
        Finally
            Me.Cursor = Cursors.Default           ' reset the wait cursor
        End Try
    End Function

    '   Function used to set global form-changed state and button enable state
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        ' The one-argument form sets ForServers to False, so it leaves m_ServersChanged alone
        ' unless the state is being cleared.
        Return SetChangedState(ChangedState, False)
    End Function

    Private Function SetChangedState(ByVal ChangedState As Boolean, ByVal ForServers As Boolean) As Boolean
        Try
            ' Reports the pending state to the main form and enables or disables Apply and Cancel
            ' to match.
            frmMaine.DefInstance.SetChangesPending(ChangedState)   ' specify that the data has structurally changed
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState
            ' (True, False) sets only m_InfoChanged. (True, True) sets both flags. (False, either)
            ' clears both flags.
            If ForServers Or (Not ChangedState) Then
                m_ServersChanged = ChangedState
            End If
            SetChangedState = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetChangedState = False
        End Try
    End Function

    Public Sub SetEnabledStates()
        Dim RegState As Boolean = False
        Try
            ' When the feature is disabled, the inputs are greyed and the grid's error icons are
            ' hidden, because VerifyData does not enforce the rules in that state.
            If chkEnabled.Checked = False Then
                cmdSign.Enabled = False
                PanelManual.Enabled = False
                chkTime.Enabled = False
                chkConfigSIP.Enabled = False
                lblRtpTimeout.Enabled = False
                txtRtpTimeout.Enabled = False

                dg1.ShowCellErrors = False
            Else
                cmdSign.Enabled = True
                PanelManual.Enabled = True
                lblRtpTimeout.Enabled = True
                txtRtpTimeout.Enabled = True
                ' Even when enabled, the time and SIP boxes are active only on devices that
                ' support them.
                chkTime.Enabled = m_AllowTimeCtrl
                chkConfigSIP.Enabled = m_AllowConfigSIP
                ' Each mode panel is enabled only while its radio is checked.
                PanelDNSSrv.Enabled = rbDNSSrv.Checked
                PanelConfig.Enabled = rbConfig.Checked
                ' Manual devices follow rbReg; other devices use the registration panel only when
                ' they have traps. For example, a trap-only device gets True.
                RegState = If(m_AllowManual, rbReg.Checked, m_AllowTraps)
                PanelReg.Enabled = RegState
                dg1.ShowCellErrors = RegState
            End If
            ' NTP-only devices never show the time box.
            chkTime.Visible = Not m_AllowNtpOnly
            dg1.ClearSelection()
            ' Grid text is drawn grey whenever the registration panel is inactive, and in normal
            ' colors otherwise.
            If RegState Then
                dg1.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
                dg1.DefaultCellStyle.ForeColor = SystemColors.ControlText
            Else
                dg1.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText
                dg1.DefaultCellStyle.ForeColor = SystemColors.GrayText
            End If

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Add needs fewer than 12 rows, Delete needs one or more, and the move buttons need two or
    ''' more.
    ''' </summary>
    Public Sub SetGridButtonStates()
        Try
            Dim rCnt As Integer = dg1.Rows.Count()
            cmdAdd.Enabled = (rCnt < 12)
            cmdDelete.Enabled = (rCnt > 0)
            cmdMoveUp.Enabled = (rCnt > 1)
            cmdMoveDown.Enabled = (rCnt > 1)
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub SetMainControlStates(ByVal AllowControls As Boolean)
        Try
            gbSettings.Visible = AllowControls
            PanelButtons.Visible = AllowControls
            cmdCopy.Visible = AllowControls
            cmdApply.Visible = AllowControls
            cmdCancel.Visible = AllowControls
            cmdDefaults.Visible = AllowControls
            ' View and Sign appear only when the controls are allowed and the device supports
            ' those features.
            cmdView.Visible = AllowControls And m_AllowActive
            cmdSign.Visible = AllowControls And m_AllowSign

            If m_AllowManual Then
                colPort.Visible = True
                colPrefix.Visible = True
                rbSLP.Visible = True
                rbConfig.Visible = True
                rbReg.Visible = True
                rbDNSSrv.Visible = m_AllowDNSSrv
                PanelDNSSrv.Visible = m_AllowDNSSrv
                PanelConfig.Visible = True
                PanelRegSettings.Visible = True
                ' Without DNS SRV, rbSLP moves up to the DNS radio's position to close the gap.
                rbSLP.Top = If(m_AllowDNSSrv, m_OrigSlpTop, rbDNSSrv.Top)
                PanelReg.Left = PanelConfig.Left
                PanelReg.Top = m_OrigRegTop
                PanelReg.Visible = True
                PanelManual.Visible = True
                ' Host names can be entered here, so the server column allows up to 255
                ' characters.
                colServer.MaxInputLength = 255
                Height = m_OrigFormHeight
                gbSettings.Height = m_OrigBoxHeight
                PanelManual.Height = m_OrigManualHeight

            Else '  m_AllowManual = False
                colPort.Visible = False
                colPrefix.Visible = False
                rbSLP.Visible = False
                rbConfig.Visible = False
                rbReg.Visible = False
                rbDNSSrv.Visible = False
                PanelDNSSrv.Visible = False
                PanelConfig.Visible = False
                PanelRegSettings.Visible = False
                rbSLP.Top = m_OrigSlpTop
                ' A trap-only device moves the registration panel to the top-left of the manual
                ' panel. Otherwise the panel keeps its usual position and is hidden.
                PanelReg.Left = If(m_AllowTraps, 0, PanelConfig.Left)
                PanelReg.Top = If(m_AllowTraps, 0, m_OrigRegTop)
                PanelReg.Visible = m_AllowTraps
                PanelManual.Visible = m_AllowTraps
                ' IP-only server entry allows at most 15 characters, the length of a dotted-quad
                ' address.
                colServer.MaxInputLength = 15


                ' Trap-only devices shrink by the registration panel's original top, which removes
                ' everything above it. Other devices shrink by the manual height, minus the scaled
                ' 150 when the height is larger. For example, a height of 324 with ManHgt of 150
                ' gives a shift of 174.
                Dim PnlVertShift As Integer
                Dim ManHgt As Integer
                If m_AllowTraps Then
                    PnlVertShift = m_OrigRegTop
                Else
                    ' This accounts for shifting the panel up some
                    ManHgt = m_Scaler.ScaleHeightByCurrent(150)
                    ' Some devices, such as the VIP-119/130, only have a DNS SRV area of
                    '   150 pixels.  Other devices have 324 pixels.  I noticed that through
                    '   scaling, using a font height of less than 11 points (or 147% scaling)
                    '   the shift got dead on, so I'm treating ManHgt as a regression level
                    '   for lower pixel heights (like 96% scale, 125% scale, or 137% scale).
                    '   At 96% scale it was about 10 pixels off for a VIP-119/130.  So:  If
                    '   The manual height is greater than ManHgt (150 scaled), we'll take
                    '   it off of the shift amount (PnlVertShift).
                    PnlVertShift = m_OrigManualHeight
                    If PnlVertShift > ManHgt Then
                        PnlVertShift -= ManHgt
                    End If
                End If
                ' The form, the group box and the manual panel all shrink by the same shift from
                ' their originals, so calling this again does not shrink them twice.
                Height = m_OrigFormHeight - PnlVertShift
                gbSettings.Height = m_OrigBoxHeight - PnlVertShift
                PanelManual.Height = m_OrigManualHeight - PnlVertShift

            End If

            ' Places the button panel 5 scaled pixels below the group box, after the group box
            ' height has been set.
            PanelButtons.Top = gbSettings.Top + gbSettings.Height + m_Scaler.ScaleHeightByCurrent(5)
        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            ' Called from ScaleControl, so the image set is chosen again each time the scale
            ' changes.
            If m_Scaler.UseLargeImages = True Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                cmdAdd.Image = My.Resources.GreenPlusLarge
                cmdDelete.Image = My.Resources.BlackXLarge
                cmdMoveUp.Image = My.Resources.UpArrowLarge
                cmdMoveDown.Image = My.Resources.DownArrowLarge

            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                cmdAdd.Image = My.Resources.GreenPlusSmall
                cmdDelete.Image = My.Resources.BlackXSmall
                cmdMoveUp.Image = My.Resources.UpArrowSmall
                cmdMoveDown.Image = My.Resources.DownArrowSmall
            End If


        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' This function will only filter out invalid entries such as those selected due to 
    '   user click-actions.  It will not determine whether the value should be output
    '   or manual.
    '   The function returns true for success, false for error.  dg1.CurrentCell/Row/Grid,
    '   and m_AllowManual should be set/initialized before calling this function.
    Private Function ValidateCell(ByVal dgCell As DataGridViewCell) As Boolean
        Dim iInt%
        Dim strValue$, strErr$, strCurr$
        Dim IPHostType As IPHOST_TYPE
        Dim blnResult, blnIsValid As Boolean
        blnIsValid = True ' assume success at this stage
        strErr = Nothing
        If dgCell IsNot Nothing Then
            Try
                blnResult = False
                ' A Nothing value stays Nothing; any other value is trimmed for the checks.
                strCurr = CStr(dgCell.Value)
                iInt = dgCell.ColumnIndex
                If strCurr Is Nothing Then
                    strValue = Nothing
                Else
                    strValue = Trim(strCurr)
                End If
                Select Case iInt
                    Case colServer.Index
                        strErr = "Invalid Server"
                        ' ValidNetAddress classifies the text. IP addresses are cleaned up by
                        ' FixIP; host names pass only on devices with manual support.
                        If Not String.IsNullOrWhiteSpace(strValue) AndAlso ValidNetAddress(strValue, IPHostType) Then
                            If IPHostType = IPHOST_TYPE.IPAddr Then
                                strValue = FixIP(strValue)
                                blnResult = True
                            ElseIf IPHostType = IPHOST_TYPE.HostName AndAlso m_AllowManual Then
                                blnResult = True
                            End If
                        End If
                    Case colPort.Index
                        strErr = "Invalid Port"
                        If Not String.IsNullOrWhiteSpace(strValue) AndAlso _
                           ValidPort(strValue, True) Then
                            ' The round trip through CInt removes leading zeros, so "08081"
                            ' becomes "8081".
                            strValue = CInt(strValue).ToString() ' Remove leading zeros
                            blnResult = True
                        End If
                    Case colPrefix.Index
                        strErr = "Invalid Prefix"
                        If Not String.IsNullOrWhiteSpace(strValue) Then
                            blnResult = True
                        End If
                End Select
                If blnResult = True Then
                    strErr = Nothing
                    ' The cell is written only when the cleaned text differs, so unchanged cells
                    ' raise no extra change events.
                    If StrComp(CStr(strCurr), CStr(strValue), CompareMethod.Binary) <> 0 Then
                        dgCell.Value = strValue
                    End If
                End If
            Catch ex As Exception
                blnIsValid = False
                ' Keeps the column's own message if one was already set; otherwise "Data Error" is
                ' used.
                strErr = If(strErr, "Data Error")
                Trace.WriteLine(ex.ToString)
            Finally
                ' Set in Finally so it happens on every path. A Nothing error clears the cell's
                ' icon, and any non-blank error makes the result False.
                dgCell.ErrorText = strErr
                If Not String.IsNullOrWhiteSpace(strErr) Then
                    blnIsValid = False
                End If
            End Try
        End If
        Return blnIsValid
    End Function

    '=======================================================================
    '   Function which verifies data messages are valid before proceeding
    '=======================================================================
    Private Function VerifyData(ByRef MsgShown As Boolean, ByRef ServerRecs As List(Of dbICServer)) As Boolean
        Dim i As Integer
        Dim iLast As Integer
        Dim RetStr As String = ""
        Dim TmpAry() As String
        Dim FieldValue As String
        Dim intValue As Integer
        Dim DataFld As String
        Dim DataOK As Boolean
        Dim EnabledState As Boolean
        Dim FocusCtrl As Control = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor   ' show the wait cursor

            VerifyData = False : MsgShown = False
            ' The caller always gets a list back, even when no server checks run.
            ServerRecs = New List(Of dbICServer)
            ' When the feature is disabled, bad values are replaced with defaults or cleared
            ' instead of producing an error.
            EnabledState = chkEnabled.Checked ' If set to disabled, simply allow everything; we won't do checks

            If m_AllowRtpTimeout Then
                ' Every check runs only while no error has been found, so the first failure
                ' decides the message.
                If RetStr = "" And MsgShown = False Then  ' check rtp timeout
                    DataOK = False
                    FieldValue = Trim(txtRtpTimeout.Text)
                    ' A blank field is filled with the default rather than treated as an error.
                    If String.IsNullOrWhiteSpace(FieldValue) Then
                        txtRtpTimeout.Text = CStr(DEF_IC_RTP_TIMEOUT)
                    Else
                        If AllDigits(FieldValue) Then
                            intValue = CInt(FieldValue)
                            ' Accepts values from 2 to 60 and writes the number back without
                            ' leading zeros.
                            If intValue >= 2 And intValue <= 60 Then
                                DataOK = True
                                txtRtpTimeout.Text = CStr(intValue)
                            End If
                        End If
                        If DataOK = False Then
                            If EnabledState Then

                                RetStr = String.Format("A 'RTP Timeout' between {0} and {1} is required.", _
                                                       2, 60)
                                FocusCtrl = txtRtpTimeout

                            Else
                                txtRtpTimeout.Text = CStr(DEF_IC_RTP_TIMEOUT)

                            End If
                        End If
                    End If
                End If
            End If



            If m_AllowManual Then
                If RetStr = "" And MsgShown = False Then  ' Check for valid DNS SRV
                    DataOK = False
                    DataFld = "DNS Record"
                    FieldValue = Trim(txtDNSPrimarySrvr.Text)
                    ' The trimmed text is written back, so the saved value has no outer spaces.
                    txtDNSPrimarySrvr.Text = FieldValue
                    If Not String.IsNullOrWhiteSpace(FieldValue) Then
                        ' The checks are the length limit, no leading or trailing period, and each
                        ' dot-separated section must pass ValidHostNameSection. DataOK becomes
                        ' True only after the last section passes.
                        If FieldValue.Length > m_MaxDNSSrvLength Then
                            RetStr = String.Format("The '{0}' has exceeded the max length.", DataFld)
                        ElseIf FieldValue.StartsWith(".") Or FieldValue.EndsWith(".") Then
                            RetStr = String.Format("The '{0}' cannot start or end with a period.", DataFld)
                        Else
                            ' break the name into sections.  last section cannot be numeric
                            TmpAry = Nothing
                            TmpAry = Split(FieldValue, ".")
                            If TmpAry.Length > 0 Then
                                iLast = TmpAry.Length - 1
                                For i = 0 To iLast
                                    If ValidHostNameSection(TmpAry(i), Nothing, True, RetStr, DataFld, False) = False Then
                                        Exit For
                                    End If
                                    If i = iLast Then DataOK = True
                                Next i
                            End If
                        End If
                    End If
                    ' A valid record is required only when the feature is enabled, DNS SRV is
                    ' allowed and its radio is checked. Otherwise invalid text is cleared quietly
                    ' and any message is dropped.
                    If DataOK = False Then
                        If EnabledState And m_AllowDNSSrv And rbDNSSrv.Checked Then
                            FocusCtrl = txtDNSPrimarySrvr
                            If String.IsNullOrWhiteSpace(RetStr) Then
                                RetStr = String.Format("A valid '{0}' is required.", DataFld)
                            End If
                        Else
                            RetStr = ""
                            txtDNSPrimarySrvr.Text = ""
                        End If
                    End If
                End If
                ' Empty stays empty, and text starting with the mode prefix (ignoring case) is
                ' kept. Other text is an error only in Config mode with the feature enabled; in
                ' every other case it is cleared.
                If RetStr = "" And MsgShown = False Then ' check slp server
                    FieldValue = GetSlpServerURL()
                    If String.IsNullOrWhiteSpace(FieldValue) Then
                        txtSlpSrvr.Text = String.Empty

                    ElseIf FieldValue.StartsWith(SLP_SERVER_MODE, StringComparison.OrdinalIgnoreCase) Then
                        txtSlpSrvr.Text = FieldValue

                    ElseIf EnabledState And rbConfig.Checked Then
                        RetStr = "The 'Configuration File Server URL' must be a valid address."

                    Else
                        txtSlpSrvr.Text = String.Empty

                    End If

                End If
                ' A valid IP is cleaned with FixIP. An invalid one is an error only in enabled
                ' Config mode and is cleared otherwise.
                If RetStr = "" And MsgShown = False Then ' check tftp server
                    FieldValue = Trim(txtTftpSrvr.Text)
                    If String.IsNullOrWhiteSpace(FieldValue) Then
                        txtTftpSrvr.Text = ""
                    ElseIf ValidIPString(FieldValue) Then
                        FieldValue = FixIP(FieldValue)
                        txtTftpSrvr.Text = FieldValue
                    ElseIf EnabledState And rbConfig.Checked Then
                        RetStr = "The 'TFTP Server IP' must be a valid IP address."
                        FocusCtrl = txtTftpSrvr
                    Else
                        txtTftpSrvr.Text = ""
                    End If
                End If
                ' Enabled Config mode needs at least one of the two server fields after the
                ' cleanup above.
                If (RetStr = "" And MsgShown = False) AndAlso (EnabledState And rbConfig.Checked) Then
                    Dim strIP$, strSlp$

                    strIP = Trim(txtTftpSrvr.Text)
                    strSlp = GetSlpServerURL()
                    If String.IsNullOrWhiteSpace(strIP) AndAlso String.IsNullOrWhiteSpace(strSlp) Then
                        RetStr = "A valid 'Server URL' or 'TFTP Server IP' is required."
                    End If
                End If
                ' A blank field gets the default. An out-of-range value is an error only in
                ' enabled registration mode and is reset to the default otherwise.
                If RetStr = "" And MsgShown = False Then  ' check registration interval
                    DataOK = False
                    FieldValue = Trim(txtRegInt.Text)
                    If String.IsNullOrWhiteSpace(FieldValue) Then
                        txtRegInt.Text = CStr(DEF_IC_REG_INTERVAL)
                    Else
                        If AllDigits(FieldValue) Then
                            intValue = CInt(FieldValue)
                            If intValue >= IC_REG_INTERVAL_MIN And intValue <= IC_REG_INTERVAL_MAX Then
                                DataOK = True
                                txtRegInt.Text = CStr(intValue)
                            End If
                        End If
                        If DataOK = False Then
                            If EnabledState And rbReg.Checked Then
                                RetStr = String.Format("A 'Registration Interval' between {0} and {1} is required.", _
                                          IC_REG_INTERVAL_MIN, IC_REG_INTERVAL_MAX)
                                FocusCtrl = txtRegInt
                            Else
                                txtRegInt.Text = CStr(DEF_IC_REG_INTERVAL)
                            End If
                        End If
                    End If
                End If
                ' Handled the same way as the registration interval, but using the keep-alive
                ' limits and default.
                If RetStr = "" And MsgShown = False Then  ' check keep-alive
                    DataOK = False
                    FieldValue = Trim(txtKeepAlive.Text)
                    If String.IsNullOrWhiteSpace(FieldValue) Then
                        txtKeepAlive.Text = CStr(DEF_IC_KEEP_ALIVE)
                    Else
                        If AllDigits(FieldValue) Then
                            intValue = CInt(FieldValue)
                            If intValue >= IC_KEEP_ALIVE_MIN And intValue <= IC_KEEP_ALIVE_MAX Then
                                DataOK = True
                                txtKeepAlive.Text = CStr(intValue)
                            End If
                        End If
                        If DataOK = False Then
                            If EnabledState And rbReg.Checked Then
                                RetStr = String.Format( _
                                         "A 'Capture Keep Alive' value between {0} and {1} is required.", _
                                         IC_KEEP_ALIVE_MIN, IC_KEEP_ALIVE_MAX)
                                FocusCtrl = txtKeepAlive
                            Else
                                txtKeepAlive.Text = CStr(DEF_IC_KEEP_ALIVE)
                            End If
                        End If
                    End If
                End If
            End If

            ' The grid is checked for manual or trap devices. An empty list is an error only in
            ' enabled manual registration mode. Invalid rows are an error in enabled manual
            ' registration mode, or on any enabled trap-only device.
            If m_AllowManual Or m_AllowTraps Then
                If RetStr = "" And MsgShown = False Then
                    ' check registration servers
                    If VerifyRegServers(ServerRecs) Then
                        If EnabledState And ServerRecs.Count = 0 AndAlso m_AllowManual AndAlso rbReg.Checked Then
                            RetStr = "A valid 'Registration Server' must be entered."
                        End If
                    ElseIf EnabledState Then
                        If m_AllowManual Then
                            If rbReg.Checked Then
                                RetStr = "Invalid 'Registration Servers' have been entered."
                            End If
                        ElseIf m_AllowTraps Then
                            RetStr = "Invalid InformaCast Servers have been entered."
                        End If
                    End If
                End If
            End If

            ' Shows exactly one message. The cursor is reset first so the dialog does not appear
            ' under a wait cursor, and focus moves only to a control that is enabled.
            If RetStr = "" And MsgShown = False Then
                VerifyData = True
            ElseIf MsgShown = False Then
                MsgShown = True                       ' specify that a message has been shown
                Me.Cursor = Cursors.Default          ' reset the cursor
                MsgBox(RetStr, vbExclamation, "Invalid Data")
                If FocusCtrl IsNot Nothing AndAlso FocusCtrl.Enabled Then
                    FocusCtrl.Focus()
                End If
            End If

        Catch ex As Exception : Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default           ' reset the wait cursor
        End Try
    End Function

    '   Builds the server records from the grid rows.  The function returns true
    '   when every row is valid, false otherwise.
    Private Function VerifyRegServers(ByRef ServerRecs As List(Of dbICServer)) As Boolean
        Dim iInt As Integer
        Dim ServerRec As dbICServer = Nothing

        ' Clear out the current servers
        Try
            iInt = 0
            VerifyRegServers = True
            ' Starts a fresh list and clears the selection, so ValidateCell's error icons are the
            ' only marks left on the grid.
            ServerRecs = New List(Of dbICServer)
            dg1.ClearSelection()

            ' The loop does not stop at an invalid row, so every row's cells get their error text
            ' in one pass.
            For Each gRow As DataGridViewRow In dg1.Rows

                Dim blnValid As Boolean
                Try
                    blnValid = True
                    ServerRec = New dbICServer
                    ServerRec.MacNum = m_MacNum
                    ' ServerID counts only the rows already accepted, so the IDs stay contiguous.
                    ' For example, rows that are valid, invalid and valid get IDs 0 and 1.
                    ServerRec.ServerID = iInt
                    ' Devices without manual support have hidden port and prefix columns, so these
                    ' defaults are what gets stored for them.
                    ServerRec.ServerPort = 8081 ' A default needed for not m_AllowManual
                    ServerRec.Prefix = "InformaCast/admin?cmd=spkr" ' A default needed for not m_AllowManual

                    ' ValidateCell writes the cleaned value into the cell before it is read here.
                    If ValidateCell(gRow.Cells(colServer.Index)) Then
                        ServerRec.ServerAddress = _
                        Trim(CStr(gRow.Cells(colServer.Index).Value))
                    Else
                        blnValid = False
                    End If
                    If m_AllowManual Then
                        If ValidateCell(gRow.Cells(colPort.Index)) Then
                            ServerRec.ServerPort = CInt(gRow.Cells(colPort.Index).Value)
                        Else
                            blnValid = False
                        End If
                        If ValidateCell(gRow.Cells(colPrefix.Index)) Then
                            ServerRec.Prefix = Trim(CStr(gRow.Cells(colPrefix.Index).Value))
                        Else
                            blnValid = False
                        End If
                    End If

                    ' A row is kept only when every checked cell passed and IsDefined is True. Any
                    ' other row makes the result False.
                    If blnValid AndAlso ServerRec.IsDefined Then
                        ServerRecs.Add(ServerRec)
                        iInt = iInt + 1
                        ' Stops after 12 accepted rows, the same limit the add button enforces.
                        If (iInt >= 12) Then
                            ' Do an efficiency shortcircuit before storing the information
                            '  if the maximum number of servers exists.
                            Exit For
                        End If
                    Else
                        VerifyRegServers = False
                    End If
                Catch ex As Exception
                    VerifyRegServers = False
                    Trace.WriteLine(ex.ToString)
                End Try
            Next gRow
        Catch ex As Exception
            VerifyRegServers = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

#End Region

End Class
