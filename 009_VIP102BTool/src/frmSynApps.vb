' Edits one device's settings, chosen by MacNum: a control port, whether static servers are used,
' and up to four server IP addresses shown in a grid. Loading reads the device's DHCP state, its
' main record and its server list from dbAccess into the controls. Edits set change flags that
' enable Apply and Cancel. Apply verifies the controls and writes everything inside one database
' transaction. Copy saves first and then opens the copy dialog. A shared m_IgnoreClicks flag mutes
' the change handlers while the code fills controls itself, so loading does not count as an edit.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

Friend Class frmSynApps

    ''' <summary>
    ''' Used only in the save-failure message shown by ApplyChanges.
    ''' </summary>
    Const msTitleText As String = "Revolution"

    ''' <summary>
    ''' Device key for every dbAccess call and for each record built here; LoadData reads records
    ''' for whatever value is set at that time.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' True when DHCP is off on the device. The static-server option is then forced on, whatever
    ''' the checkbox shows.
    ''' </summary>
    Private m_RequireStatic As Boolean
    ''' <summary>
    ''' While True, the change handlers return at once, so filling controls from code does not mark
    ''' the form dirty.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Set by any edit and cleared after a load or a committed save; SaveData writes nothing while
    ''' it is False.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Set only by grid edits. When True, SaveData deletes and rewrites the stored server list
    ''' instead of leaving it alone.
    ''' </summary>
    Private m_ServersChanged As Boolean
    ''' <summary>
    ''' The grid editing control that currently has IPCellKeyPress attached, kept so the handler can
    ''' be detached later.
    ''' </summary>
    Private m_EditCtrl As Control = Nothing

    ''' <summary>
    ''' Tracks the current scale factor; it chooses image sizes and scales the icon offset in
    ''' InitStaticRequired.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    '-----------------------------------------------------
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        ' The base scaling runs first so the factor saved next matches the new layout; images are
        ' then picked for that factor.
        Try

            ' Do the primary scaling
            MyBase.ScaleControl(factor, specified)

            ' Save the new current ratio
            m_Scaler.AdjustCurrentFactor(factor)

            ' Finish adjustments
            SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub frmSynApps_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try

            ' Set before any control is touched so the setup below fires no change handlers; the
            ' Finally releases it even on error.
            m_IgnoreClicks = True
            m_RequireStatic = False

            ' Starts with Apply and Cancel disabled and both change flags cleared.
            SetChangedState(False)

            InitializeControls()
            ' True reads the DHCP state as well, which Cancel's reload skips.
            LoadData(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    '-----------------------------------------------------
    Public Property MacNum() As String
        Get
            ' LoadData reads records for whatever value is set at that time.
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    '-----------------------------------------------------
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        Try

            ' Any message is shown inside ApplyChanges; the result is not needed here.
            ApplyChanges()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try

            ' Reloads the stored values over the edits. False skips the DHCP lookup, so the
            ' forced-static state from the first load remains.
            LoadData(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopy.Click
        Try
            Dim MsgString As String
            Dim StaticServers As Boolean
            Dim ServerRecs As List(Of dbSynAppsServer) = Nothing

            ' The saved settings are what get copied, so pending edits are written first; with no
            ' changes SaveData returns True at once.
            If Not ApplyChanges() Then Exit Sub

            MsgString = String.Empty
            ' Static servers are in use when DHCP forces them or the user checked the box.
            StaticServers = (m_RequireStatic OrElse chkStaticServers.Checked)

            ' SkipModify is True, so the grid values are checked but not rewritten. Here any
            ' invalid address blocks the copy, even when static servers are off.
            If VerifyServers(ServerRecs, True) Then
                If (StaticServers And ServerRecs.Count = 0) Then
                    MsgString = "At least one valid 'Server IP Address' must be entered."
                End If
            Else
                MsgString = "Invalid 'Server IP Addresses' have been entered."
            End If

            If (Not String.IsNullOrWhiteSpace(MsgString)) Then
                MsgBox(MsgString, MsgBoxStyle.Exclamation, "Invalid Data")
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor

            Dim acopy As New frmCopySettings
            ' Tells the dialog which group of settings to copy from this device.
            acopy.CopyType = frmCopySettings.CopyTypes.CopySynApps
            acopy.MacNum = m_MacNum
            acopy.ShowDialog()
            ' ShowDialog keeps the form alive after it closes, so it is disposed here.
            acopy.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDefaults.Click
        Try
            ' NOTE: This routine just sets the controls to their defaults
            '       All error checking and saving occurs when 'Apply' is clicked
            Dim SynAppsMainRec As New dbSynAppsMain

            ' A new record with default values supplies the port and static flag. FillMainControls
            ' still forces the checkbox on when m_RequireStatic is set.
            InitDefaults(SynAppsMainRec)
            SynAppsMainRec.MacNum = m_MacNum
            FillMainControls(SynAppsMainRec)

            For Each r As DataGridViewRow In dg1.Rows
                r.Cells(colServer.Index).Value = Nothing
            Next

            dg1.ClearSelection()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub chkStaticServers_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkStaticServers.CheckedChanged
        Try

            ' Keeps programmatic checkbox changes during a load from counting as edits.
            If (m_IgnoreClicks) Then Exit Sub

            SetChangedState(True)
            ' Enables or greys out the grid to match the new checkbox state.
            SetEnabledStates()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub FieldChanged(ByVal eventSender As Object, ByVal e As EventArgs) Handles txtPort.TextChanged
        Try
            ' Only the port box is wired here, so this counts as a main-record change and leaves
            ' m_ServersChanged alone.
            If (m_IgnoreClicks) Then Exit Sub

            SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub NumField_KeyPress(ByVal eventSender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        Try

            ' The helper gets the key code and signals rejection by setting it to zero; a zero
            ' code means the key is swallowed.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If the filter fails, the key is dropped rather than let through unchecked.
            e.Handled = True
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub dg1_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles dg1.CellBeginEdit
        Try

            ' Detaches the key filter from any earlier editing control before a new edit starts.
            ClearEditControl()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub dg1_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dg1.CellValidated
        Try

            If (m_IgnoreClicks) Then Exit Sub

            ' Header cells have negative indexes and are skipped.
            If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
                ' Trims and normalizes the committed value and sets or clears the cell's error
                ' text.
                Dim dgCell As DataGridViewCell = dg1.Rows(e.RowIndex).Cells(e.ColumnIndex)
                ValidateCell(dgCell)
            End If

        Catch ex As Exception

        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub dg1_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dg1.CellValueChanged
        Try

            If (m_IgnoreClicks) Then Exit Sub

            ' True for ForServers marks the server list for delete-and-rewrite on save, besides
            ' marking the form dirty.
            SetChangedState(True, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub dg1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            If (m_IgnoreClicks) Then Exit Sub

            ' Fires as soon as typing starts, so Apply is enabled before the cell is committed.
            SetChangedState(True, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub dg1_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dg1.EditingControlShowing
        Try

            ' Always clear this the first time through
            ClearEditControl()

            ' The grid may hand back the same editing control for later edits. Detaching first, in
            ' ClearEditControl, keeps IPCellKeyPress from being attached twice.
            m_EditCtrl = e.Control

            Dim dgCell As DataGridViewCell = dg1.CurrentCell

            If dgCell Is Nothing Then Exit Sub

            ' Only the server column gets the IP key filter.
            If dgCell.ColumnIndex = colServer.Index Then
                AddHandler m_EditCtrl.KeyPress, AddressOf IPCellKeyPress
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub dg1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles dg1.KeyDown
        Try

            ' Only Delete is handled; other keys keep their normal grid behaviour.
            If e.KeyCode <> Keys.Delete Then Exit Sub
            If dg1.SelectedCells.Count <= 0 Then Exit Sub

            ' Only the first selected cell is cleared, even when several are selected.
            Dim dgCell As DataGridViewCell = dg1.SelectedCells(0)

            Dim CellString As String = dgCell.Value

            If dgCell.ColumnIndex = colServer.Index Then
                ' Clearing a cell that is already blank would raise no change, so it is skipped.
                If Not String.IsNullOrWhiteSpace(CellString) Then
                    dgCell.Value = Nothing
                    ' Revalidating the now-empty cell clears any old "Invalid IP Address" error
                    ' text.
                    ValidateCell(dgCell)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub dg1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles dg1.LostFocus
        Try

            ' Leaves no highlighted cell behind when focus moves away.
            dg1.ClearSelection()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub ClearEditControl()
        Try
            If m_EditCtrl IsNot Nothing Then
                ' RemoveHandler on a handler that was never attached does nothing, so this is
                ' harmless when the filter was not added.
                RemoveHandler m_EditCtrl.KeyPress, AddressOf IPCellKeyPress
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Reset in Finally so a stale control is never kept, even if detaching throws.
            m_EditCtrl = Nothing
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub IPCellKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Try

            ' Control characters such as Backspace pass through so the user can edit the text.
            If Char.IsControl(e.KeyChar) Then Exit Sub

            Dim KeyAscii As Integer = AscW(e.KeyChar)

            ' Uses the same zero-means-rejected rule as NumField_KeyPress, with the IP digit
            ' filter.
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Function ApplyChanges() As Boolean
        Dim RetVal As Boolean = False
        Dim ChangesMade As Boolean

        Try

            ' SaveData sets ChangesMade (its MsgShown argument) to True when VerifyData has
            ' already shown a message.
            RetVal = SaveData(ChangesMade)

            ' The generic message appears only when the save failed and no validation message was
            ' shown, so the user never gets two dialogs.
            If (Not RetVal And Not ChangesMade) Then
                MsgBox(String.Format("Modified {0} settings could not be saved at this time.", msTitleText), _
                       MsgBoxStyle.Exclamation, "Data Error")
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function

    '-----------------------------------------------------
    Private Function FillMainControls(ByVal MainRec As dbSynAppsMain) As Boolean
        Dim RetVal As Boolean = True

        Try

            ' With no record, only the checkbox is set: True when DHCP forces static servers, else
            ' False. The port box keeps its text.
            If (MainRec Is Nothing) Then
                RetVal = False
                chkStaticServers.Checked = m_RequireStatic
            Else
                ' The port number is shown as its text form.
                txtPort.Text = MainRec.SynAppsPort
                ' The checkbox shows checked whenever static servers are forced, even if the
                ' stored flag is off.
                chkStaticServers.Checked = (m_RequireStatic OrElse MainRec.StaticServers)
            End If

            Return RetVal

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '-----------------------------------------------------
    Private Function FillServersGrid(ByVal ServerRecs As List(Of dbSynAppsServer)) As Boolean
        Dim RetVal As Boolean = True
        Dim rowCnt As Integer

        Try
            Dim GridRow As DataGridViewRow

            ' Rows are rebuilt from scratch each load, so the grid always shows the latest list.
            dg1.Rows.Clear()

            If ServerRecs IsNot Nothing Then
                For Each item As dbSynAppsServer In ServerRecs
                    Try
                        GridRow = New DataGridViewRow
                        GridRow.CreateCells(dg1)
                        ' The stored address goes in as stored. ValidateCell below is told not to
                        ' rewrite it, but it still shows error text on a bad entry.
                        GridRow.Cells(colServer.Index).Value = item.ServerAddress

                        dg1.Rows.Add(GridRow)
                        rowCnt += 1
                        ' SkipModify keeps a stored value from being altered during display.
                        ValidateCell(GridRow.Cells(colServer.Index), True)

                        ' The grid holds four servers; any records after the fourth are not shown.
                        If (rowCnt >= 4) Then Exit For

                    Catch ex As Exception
                        ' A bad record is logged and skipped; later records are still added.
                        Trace.WriteLine(ex.ToString)
                    End Try
                Next
            End If

            ' Fill in blank rows
            While (rowCnt < 4)
                GridRow = New DataGridViewRow
                GridRow.CreateCells(dg1)

                dg1.Rows.Add(GridRow)
                rowCnt += 1
            End While

            dg1.ClearSelection()

            Return RetVal

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '-----------------------------------------------------
    Private Function InitializeControls() As Boolean
        Try
            Dim ToolTipString As String

            ' 15 characters is the length of the longest dotted-quad address, such as
            ' 255.255.255.255.
            colServer.MaxInputLength = 15
            ' The longest port text is the length of "65535", so five characters.
            txtPort.MaxLength = CStr(UInt16.MaxValue).Length

            ToolTipString = "Static servers are required when DHCP is disabled."
            ' The info icon explains why the checkbox is locked when DHCP is off.
            ToolTip1.SetToolTip(pbStaticInfo, ToolTipString)


            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '-----------------------------------------------------
    Private Function InitStaticRequired() As Boolean
        Dim RetVal As Boolean = True
        Dim DHCPEnabled As Boolean

        Try

            m_RequireStatic = False

            ' Static servers are forced only when DHCP is reported off.
            DHCPEnabled = dbAccess.Network_GetDHCP(m_MacNum)
            m_RequireStatic = Not DHCPEnabled

            ' When static servers are forced, the checkbox is locked and the info icon explains
            ' why; otherwise the icon is hidden.
            If (m_RequireStatic) Then
                chkStaticServers.Enabled = False
                pbStaticInfo.Visible = True
            Else
                chkStaticServers.Enabled = True
                pbStaticInfo.Visible = False
            End If

            ' Adjust the icon with the text label
            pbStaticInfo.Left = chkStaticServers.Left + chkStaticServers.Width _
                                + m_Scaler.ScaleWidthByCurrent(15)

            Return RetVal

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '-----------------------------------------------------
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        Dim LocalIgnore As Boolean

        Try
            Dim RetVal As Boolean = True

            ' The caller's flag value is saved and restored in Finally, so the call from Load
            ' stays muted until Load itself ends.
            LocalIgnore = m_IgnoreClicks
            m_IgnoreClicks = True

            ' Only the first load reads DHCP state; later reloads keep m_RequireStatic.
            If (InitDevice) Then
                If Not InitStaticRequired() Then
                    RetVal = False
                End If
            End If

            ' Each part is tried even if an earlier one failed; the result is False if any part
            ' failed.
            If Not LoadMain() Then
                RetVal = False
            End If

            If Not LoadServers() Then
                RetVal = False
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' In every outcome the grid state is synced, the form is marked clean and no cell
            ' stays selected.
            SetEnabledStates()
            SetChangedState(False)

            dg1.ClearSelection()
            m_IgnoreClicks = LocalIgnore
        End Try
    End Function

    '-----------------------------------------------------
    Private Function LoadMain() As Boolean
        Dim RetVal As Boolean = True
        Dim MainRec As dbSynAppsMain = Nothing

        Try

            ' When no stored record is found, a default record for this device fills the controls
            ' and the result is False.
            If Not dbAccess.SynAppsMain_GetItem(m_MacNum, MainRec) Then
                RetVal = False

                MainRec = New dbSynAppsMain
                InitDefaults(MainRec)
                MainRec.MacNum = m_MacNum
            End If

            If Not FillMainControls(MainRec) Then
                RetVal = False
            End If

            Return RetVal

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '-----------------------------------------------------
    Private Function LoadServers() As Boolean
        Dim RetVal As Boolean = True
        Dim ServerRecs As List(Of dbSynAppsServer) = Nothing

        Try

            ' A failed query still fills the grid. FillServersGrid treats a Nothing list as empty
            ' and pads to four blank rows.
            If Not dbAccess.SynAppsServers_GetAll(m_MacNum, ServerRecs) Then
                RetVal = False
            End If

            If Not FillServersGrid(ServerRecs) Then
                RetVal = False
            End If

            Return RetVal

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '-----------------------------------------------------
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Done As Boolean
        Dim TransMsg As String = ""

        Try
            Dim success As Boolean = True
            Dim rowsdeleted As Boolean

            Done = False
            ' Only VerifyData sets MsgShown; every other failure path here leaves it False.
            MsgShown = False

            Dim SynAppsMainRec As dbSynAppsMain
            Dim ServerRecs As List(Of dbSynAppsServer) = Nothing

            ' Make sure we have something to save.
            If Not m_InfoChanged Then
                Done = True
                Return Done
            End If

            ' The early exit returns Done, which is still False here.
            If Not VerifyData(MsgShown, ServerRecs) Then
                ' VerifyData displays any error message
                Exit Function
            End If

            Me.Cursor = Cursors.WaitCursor

            SynAppsMainRec = New dbSynAppsMain
            ' Fields not set below keep the values from InitDefaults.
            InitDefaults(SynAppsMainRec)
            SynAppsMainRec.MacNum = m_MacNum
            SynAppsMainRec.SynAppsEnabled = True

            ' VerifyData has already replaced a blank port with the default and turned an accepted
            ' entry into plain digits, for example "0080" into "80", so this conversion reads a
            ' checked value.
            SynAppsMainRec.SynAppsPort = CInt(txtPort.Text)

            ' The static flag is stored as True only when at least one valid server address is
            ' kept.
            If (ServerRecs Is Nothing) Then
                SynAppsMainRec.StaticServers = False
            ElseIf (ServerRecs.Count = 0) Then
                SynAppsMainRec.StaticServers = False
            Else
                SynAppsMainRec.StaticServers = (m_RequireStatic OrElse chkStaticServers.Checked)
            End If

            ' All writes below are one unit: any failure rolls everything back.
            If Not dbAccess.Transaction_Begin(TransMsg) Then
                success = False
            Else

                '*****************************************************

                If success Then
                    If Not dbAccess.SynAppsMain_AddEdit(SynAppsMainRec) Then
                        success = False
                    End If
                End If

                ' The server list is written only after grid edits, by deleting all of the
                ' device's rows and then adding the verified list.
                If (m_ServersChanged) Then
                    If success Then
                        If Not dbAccess.SynAppsServers_Delete(m_MacNum, rowsdeleted) Then
                            success = False
                        End If
                    End If
                    If success Then
                        If Not dbAccess.SynAppsServers_Add(ServerRecs) Then
                            success = False
                        End If
                    End If
                End If

                If success Then
                    ' Marks the device as needing an update as part of the same transaction.
                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                        success = False
                    End If
                End If

                '*****************************************************

                If Not success Then
                    ' If something went wrong, do a rollback
                    dbAccess.Transaction_Rollback()
                Else
                    ' Everything worked. Commit the changes
                    Done = dbAccess.Transaction_Commit()
                    ' The form is marked clean and the main window is told about the update only
                    ' after the commit succeeds.
                    If Done Then
                        SetChangedState(False)
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                    End If
                End If
            End If

            Return Done

        Catch ex As Exception
            ' An exception after the transaction began rolls back partial writes; Done is still
            ' False.
            dbAccess.Transaction_Rollback(TransMsg)
            Trace.WriteLine(ex.ToString)
            Return Done
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    '-----------------------------------------------------
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        ' The one-argument form never sets m_ServersChanged to True, though a False argument still
        ' clears it.
        Return SetChangedState(ChangedState, False)
    End Function
    Private Function SetChangedState(ByVal ChangedState As Boolean, ByVal ForServers As Boolean) As Boolean
        Try

            ' The main window is kept in step with this form's pending state.
            frmMaine.DefInstance.SetChangesPending(ChangedState)

            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState

            m_InfoChanged = ChangedState

            ' The server flag is set only for grid edits but cleared on any reset. For example, a
            ' port edit leaves it False, and a later grid edit turns it on.
            If (ForServers Or Not ChangedState) Then
                m_ServersChanged = ChangedState
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '-----------------------------------------------------
    Public Sub SetEnabledStates()
        Try
            dg1.ClearSelection()

            ' The grid is editable only when static servers are in use; otherwise it is disabled,
            ' greyed out and its error icons are hidden.
            If chkStaticServers.Checked Or m_RequireStatic Then
                dg1.Enabled = True
                dg1.ShowCellErrors = True
                dg1.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText
                dg1.DefaultCellStyle.ForeColor = SystemColors.ControlText
            Else
                dg1.Enabled = False
                dg1.ShowCellErrors = False
                dg1.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText
                dg1.DefaultCellStyle.ForeColor = SystemColors.GrayText
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Sub SetupButtonImages()
        Try
            ' The scaler's current factor, saved in ScaleControl, decides between the large and
            ' small image sets.
            If m_Scaler.UseLargeImages Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                pbStaticInfo.Image = My.Resources.InfoLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                pbStaticInfo.Image = My.Resources.InfoSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '-----------------------------------------------------
    Private Function ValidateCell(dgCell As DataGridViewCell,
                                  Optional ByVal SkipModify As Boolean = False) As Boolean
        Dim InString As String
        Dim OutString As String
        Dim ErrorMsg As String = Nothing
        Dim RetVal As Boolean = True

        If dgCell IsNot Nothing Then
            Try
                Dim AllowOK As Boolean = False

                ' The cell value is converted to a string; an empty cell gives Nothing.
                InString = dgCell.Value
                Dim ColIndex As Integer = dgCell.ColumnIndex

                If InString Is Nothing Then
                    OutString = Nothing
                Else
                    OutString = Trim(InString)
                End If

                ' Only the server column is checked; any other column gives no error and is left
                ' unchanged.
                If ColIndex = colServer.Index Then
                    ' A blank cell is accepted and trimmed to an empty value.
                    If String.IsNullOrWhiteSpace(OutString) Then
                        ' Allow empty strings
                        AllowOK = True
                    ElseIf ValidIPString(OutString) Then
                        AllowOK = True
                        ' A valid address is replaced by FixIP's form of it, which is what gets
                        ' written back.
                        OutString = FixIP(OutString)
                    Else
                        ErrorMsg = "Invalid IP Address"
                    End If
                End If


                If AllowOK Then
                    ErrorMsg = Nothing
                    ' The cell is written only when the new text really differs, so an unchanged
                    ' value raises no extra change event.
                    If Not SkipModify AndAlso (StrComp(InString, OutString) <> 0) Then
                        dgCell.Value = OutString
                    End If
                End If

            Catch ex As Exception
                RetVal = False
                ' Keeps an existing validation message and falls back to a generic one only when
                ' none was set.
                ErrorMsg = If(ErrorMsg, "Data Error")
                Trace.WriteLine(ex.ToString)
            Finally
                ' Always written, so a good value clears an old error icon. Any error text makes
                ' the result False.
                dgCell.ErrorText = ErrorMsg
                If Not String.IsNullOrWhiteSpace(ErrorMsg) Then
                    RetVal = False
                End If
            End Try

        End If

        Return RetVal
    End Function

    '-----------------------------------------------------
    Private Function VerifyData(ByRef MsgShown As Boolean, _
                                ByRef ServerRecs As List(Of dbSynAppsServer)) As Boolean
        Dim MsgString As String = ""
        Dim PortString As String
        Dim PortNum As Integer
        Dim StaticServers As Boolean
        Dim BadControl As Control = Nothing

        Try
            ' Resetting the cursor before the message box and in Finally keeps the wait cursor
            ' from lingering after a validation message.
            Me.Cursor = Cursors.WaitCursor

            ' Default Return values
            VerifyData = False
            MsgShown = False

            ' Even on failure the caller gets a non-null list.
            ServerRecs = New List(Of dbSynAppsServer)

            StaticServers = (m_RequireStatic OrElse chkStaticServers.Checked)

            ' The MsgString and MsgShown checks chain the steps, so after the first failure the
            ' later checks are skipped.
            If MsgString = "" And Not MsgShown Then
                PortString = Trim(txtPort.Text)
                If String.IsNullOrWhiteSpace(PortString) Then
                    ' A blank port is silently replaced with the default rather than reported.
                    txtPort.Text = CStr(DEF_SYNAPPS_PORT)
                ElseIf Not ValidPort(PortString) Then
                    MsgString = "The Control Port must be a valid number between " & _
                                CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & "."
                    BadControl = txtPort
                Else
                    PortNum = CInt(PortString)
                    ' The number is written back as plain digits, so SaveData's conversion reads
                    ' the cleaned form.
                    txtPort.Text = CInt(PortNum)
                End If
            End If

            If MsgString = "" And Not MsgShown Then
                ' VerifyServers with SkipModify False also writes normalized addresses back into
                ' the grid.
                If (VerifyServers(ServerRecs)) Then
                    ' The empty-list message is raised only when the user checked the box; when
                    ' DHCP forces static servers, an empty list passes this check.
                    If (StaticServers AndAlso ServerRecs.Count = 0 And Not m_RequireStatic) Then
                        MsgString = "At least one valid 'Server IP Address' must be entered."
                    End If
                Else
                    ' Invalid addresses are an error only when static servers are in use;
                    ' otherwise they are dropped from ServerRecs.
                    If (StaticServers) Then
                        MsgString = "Invalid 'Server IP Addresses' have been entered."
                    End If
                End If
            End If

            If MsgString = "" And Not MsgShown Then
                ' Everything checked good
                VerifyData = True
            Else
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(MsgString, MsgBoxStyle.Exclamation, "Invalid Data")
                    ' Focus moves to the offending control only if it can take focus.
                    If BadControl IsNot Nothing AndAlso BadControl.Enabled Then
                        BadControl.Focus()
                    End If
                End If
            End If

            Exit Function

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Exit Function
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    '-----------------------------------------------------
    Private Function VerifyServers(ByRef ServerRecs As List(Of dbSynAppsServer), _
                                   Optional ByVal SkipModify As Boolean = False) As Boolean
        Try
            Dim rowCnt As Integer = 0
            Dim RetVal As Boolean = True

            ' A fresh list replaces whatever the caller passed in.
            ServerRecs = New List(Of dbSynAppsServer)

            dg1.ClearSelection()

            'validate all servers, skip duplicate values
            Dim IPAddrHash As HashSet(Of String) = New HashSet(Of String)()

            For Each r As DataGridViewRow In dg1.Rows
                Try
                    Dim AllValid As Boolean = True
                    Dim ServerIP As String = String.Empty

                    ' Every row is validated, even after a failure, so each bad cell gets its
                    ' error text.
                    If ValidateCell(r.Cells(colServer.Index), SkipModify) Then
                        ServerIP = Trim(r.Cells(colServer.Index).Value)
                    Else
                        AllValid = False
                        RetVal = False
                    End If

                    ' At most four entries are kept, and blanks and repeats are skipped.
                    If AllValid AndAlso (rowCnt < 4) AndAlso Not String.IsNullOrWhiteSpace(ServerIP) _
                       AndAlso Not IPAddrHash.Contains(ServerIP) Then

                        Dim rItem As dbSynAppsServer = New dbSynAppsServer

                        rItem.MacNum = m_MacNum
                        rItem.ServerID = rowCnt
                        rItem.ServerAddress = ServerIP
                        ServerRecs.Add(rItem)

                        rowCnt += 1
                        IPAddrHash.Add(ServerIP)
                    End If

                Catch ex As Exception
                    ' A row that throws makes the whole result False, but the remaining rows are
                    ' still checked.
                    RetVal = False
                    Trace.WriteLine(ex.ToString)
                End Try
            Next r

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
