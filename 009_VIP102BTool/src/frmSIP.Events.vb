
' Event handlers for a form that edits the SIP settings of one device, identified by m_MacNum,
' with each tab standing for a channel whose index is kept in m_ChannelNum. Most user edits only
' mark the form dirty through SetChangedState. The shared flag m_IgnoreClicks stops that from
' happening while code itself sets controls. Switching SIP mode or transport first saves pending
' edits with SaveData, then writes the new setting in a database transaction. It flags the box for
' an update and either reloads through LoadData or puts the combo back with m_IgnoreClicks raised.
' The extension, forward and status buttons call ApplyChanges before opening modal dialogs, and
' the server grid handlers normalize address and port cells and attach key and text handlers to
' the current editing control, tracked in m_EditCtrl so they can be removed before the next edit.
Partial Friend Class frmSIP
    Inherits System.Windows.Forms.Form

    'holds current mac number

    'currently selected line or TCP connection

    'the enum value for the current device

    'version object for the current device

    'feature set object for the current device

    'true if db supports sip trunk

    'true if sip is operating in trunk mode

    'true if transport is exposed in db

    'holds currently configured sip transport value

    'set when ignoring click events

    'collection of selected group checkboxes

    'reference to control being edited in dgServers

    'last selected channel index


    Private Sub cmdEdit_Click(sender As Object, e As System.EventArgs) Handles cmdEdit.Click

        ' ndx is the listbox index of the extension to edit, or -1 when zero or several items are
        ' selected, in which case nothing is edited.
        Dim ndx As Integer
        Dim dbTmp As VoipDataAccess.DataItems.dbSIPExtension
        Dim editObj As frmSIPExtension = Nothing
        Dim extRecs As List(Of VoipDataAccess.DataItems.dbSIPExtension)
        ' inUpdate is set only after BeginUpdate, so the Finally block calls EndUpdate only when
        ' an update was actually started.
        Dim inUpdate As Boolean = False

        ' ApplyChanges must succeed first so that pending edits on this form are stored before the
        ' dialog reads the extension; if it returns False the handler only refreshes the count and
        ' cursor.
        Try

            'get group info
            If ApplyChanges Then

                'get selected item...only one item can be selected at this time
                If (lbExtensions.SelectedItems.Count = 1) Then
                    'the item has already been verified
                    ndx = lbExtensions.SelectedIndex
                Else
                    ndx = -1
                End If

                ' The listbox items are the dbSIPExtension records themselves, so the selected
                ' item supplies the extension number handed to the dialog as EditNum.
                If ndx >= 0 Then
                    'get current item record so we can get its current extension number
                    'IMPORTANT...we are assuming all the data retrieved from the database is still
                    '            contained for us to use in the list box item
                    dbTmp = DirectCast(lbExtensions.Items(ndx), VoipDataAccess.DataItems.dbSIPExtension)

                    Me.Cursor = Cursors.WaitCursor

                    'if we are adding the extension then note changes were made
                    editObj = New frmSIPExtension
                    ' The dialog receives the device, the extension number to open and the edit
                    ' mode, so it loads and edits the existing extension instead of creating one.
                    editObj.MacNum = m_MacNum
                    editObj.EditNum = dbTmp.ExtensionNum
                    editObj.EditMode = frmSIPExtension.EditModes.EditExt

                    ' Only an OK result can change the list; any other result goes straight to
                    ' disposing the dialog.
                    If editObj.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                        Me.Cursor = Cursors.WaitCursor

                        'may have multiple records if extension was involved in a rename operation
                        extRecs = editObj.ExtensionRecs

                        ' ExtensionRecs holds the records the dialog changed; Nothing or an empty
                        ' list leaves the listbox as it is.
                        If extRecs IsNot Nothing Then


                            ' More than one record means a rename touched other extensions as
                            ' well, so the whole list is rebuilt from the database rather than
                            ' patched item by item.
                            If extRecs.Count > 1 Then

                                FillExtensions()

                            ElseIf extRecs.Count = 1 Then

                                'we can get away with just updating the item in the listbox
                                lbExtensions.BeginUpdate()
                                inUpdate = True
                                ' Sorting is switched off while the item at ndx is replaced, so
                                ' the new record lands at the index that was edited, and then
                                ' switched back on so the list is in order again with the new
                                ' text. For example, renaming the item at index 2 replaces index
                                ' 2, and re-sorting may move it to another index.
                                lbExtensions.Sorted = False
                                lbExtensions.Items(ndx) = extRecs.Item(0)
                                lbExtensions.Sorted = True
                            End If

                        End If

                    End If

                    ' The dialog is disposed after either an OK or a cancelled result.
                    editObj.Dispose()
                    editObj = Nothing

                End If

            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' After any failure the list is rebuilt from the database, so it does not keep a
            ' partly replaced item.
            FillExtensions()
        Finally
            ' Runs on every path that began an update so the list repaints after the in-place
            ' replace, even if that replace throws.
            If inUpdate Then lbExtensions.EndUpdate()
            ' SetNumExtensions and the cursor reset run on every exit, so the count matches
            ' whatever the list holds now.
            SetNumExtensions()
            Me.Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub cmdSIPForward_Click(sender As Object, e As System.EventArgs) Handles cmdSIPForward.Click

        Try

            ' If pending edits cannot be applied, the forwarding dialog is not opened.
            If ApplyChanges() Then

                Cursor = Cursors.WaitCursor

                ' Using disposes the dialog even if ShowDialog or the label refresh throws.
                Using myForm As New frmSIPIntercomFwd
                    myForm.MacNum = m_MacNum
                    myForm.ShowDialog()
                    ' AnyChanged from the dialog decides whether the forward-state labels are
                    ' rebuilt from the current feature set and version objects; with no change
                    ' they are left as they are.
                    If myForm.AnyChanged Then
                        'update display labels if anything changed
                        SetupSIPForwardState(m_FeatSet, m_VersObj)
                    End If
                End Using

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub cmdStatus_Click(sender As Object, e As System.EventArgs) Handles cmdStatus.Click

        Try

            If ApplyChanges() Then

                Me.Cursor = Cursors.WaitCursor

                Dim myForm As New frmSIPStatus

                myForm.MacNum = m_MacNum
                ' The status dialog gets both the device and the channel, which is the selected
                ' tab index, so it reports on the channel now shown.
                myForm.ChannelNum = m_ChannelNum

                myForm.ShowDialog()

                myForm.Dispose()

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting

        Dim doCancel As Boolean

        Try

            ' The check is skipped while code is changing tabs and in trunk mode, so in those
            ' cases leaving a tab neither saves nor prompts.
            If Not m_IgnoreClicks And Not m_UseSIPTrunk Then
                'see if we can tell if it is ok to continue
                'save changes to current name if allowed
                If Not SaveData(doCancel) Then
                    'if data was not saved then see if we can navigate away
                    If doCancel Then
                        'changes not validated...cancel navigation
                        e.Cancel = True
                    Else
                        'changes could not be saved...allow user to decide
                        If MsgBox("The data for the current SIP Identity could not be saved.  Do you want to continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No Then
                            ' The message box defaults to No, and No keeps the current tab
                            ' selected.
                            e.Cancel = True
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

        Try

            If Not m_IgnoreClicks And Not m_UseSIPTrunk Then
                ' With no tab selected the channel falls back to 0; otherwise the tab index is the
                ' channel, so the third tab is channel 2.
                If TabControl1.SelectedTab Is Nothing Then
                    m_ChannelNum = 0
                Else
                    'store current selected channel index
                    m_ChannelNum = TabControl1.SelectedIndex
                End If
                ' m_LastChannel is kept equal to the channel that has just been loaded.
                m_LastChannel = m_ChannelNum

                ' The same guard as in Deselecting applies here, so the save attempted there and
                ' this load run as a pair. False is passed here, while the mode switch reloads
                ' with True.
                LoadData(False)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub cboSIPMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSIPMode.SelectedIndexChanged

        Dim success As Boolean
        Dim cancel As Boolean
        ' currVal is the mode in effect and selVal the one picked, where index 1 of cboSIPMode
        ' means trunk mode and any other index means non-trunk mode.
        Dim currVal, selVal As Boolean
        ' bChangedState records that the wait cursor was set, so the Finally block restores the
        ' cursor only in that case.
        Dim bChangedState As Boolean
        ' DevTrans is filled in by Transaction_Begin and passed to the rollback in the Catch
        ' block.
        Dim DevTrans As String = ""
        Dim rcList As List(Of String) = Nothing

        Try

            ' The handler runs only when the database supports trunk mode and the change came from
            ' the user.
            If Not m_IgnoreClicks And m_HasSIPTrunk Then

                success = True
                Cursor = Cursors.WaitCursor
                bChangedState = True

                currVal = m_UseSIPTrunk
                selVal = (cboSIPMode.SelectedIndex = 1)

                ' Choosing the mode already in effect changes nothing.
                If selVal <> currVal Then

                    'save any changes to current data
                    'are there any changes to the current data?
                    If Not SaveData(cancel) Then
                        'if data was not saved then see if we can navigate away
                        If cancel Then
                            'changes not validated...cancel navigation
                            success = False
                        Else
                            ' The cursor is shown as normal while the question is on screen and
                            ' set back to the wait cursor afterwards.
                            Cursor = Cursors.Default
                            'changes could not be saved...allow user to decide
                            If MsgBox("The current settings could not be saved at this time.  Do you want to continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No Then
                                success = False
                            End If
                        End If
                    End If

                    Cursor = Cursors.WaitCursor

                    If success Then

                        ' The trunk state, the box's update flag and, when needed, the
                        ' address-list sync are written in one transaction. The first step that
                        ' fails skips the rest, and then the transaction is rolled back instead of
                        ' committed.
                        If Not dbAccess.Transaction_Begin(DevTrans) Then
                            success = False
                        Else

                            'set properties item to store the value
                            If success Then
                                If Not dbAccess.Properties_SetSIPTrunkState(m_MacNum, selVal) Then
                                    success = False
                                End If
                            End If

                            If success Then
                                If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                    success = False
                                End If
                            End If

                            If success Then
                                ' DEVINFO(m_DevType).SIPAddressItem decides whether the SIP
                                ' address list is resynchronized for the new mode; rcList receives
                                ' a list from that sync and is later handed to
                                ' SetListUpdateRequired.
                                If DEVINFO(m_DevType).SIPAddressItem Then
                                    If Not dbAccess.SIPAddressList_Synchronize(m_MacNum, rcList) Then
                                        success = False
                                    End If
                                End If
                            End If

                            'commit transaction
                            If success Then
                                ' A failed commit is treated like any other failed step, so the
                                ' combo is put back below.
                                success = dbAccess.Transaction_Commit
                            Else
                                dbAccess.Transaction_Rollback()
                            End If

                        End If

                        ' The main form is told that this device needs an update, and it gets the
                        ' list returned by the sync, which stays Nothing when no sync ran.
                        If success Then
                            'set form state to show we have to update 
                            'indicate an update is required for fw state to sync
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                            'if we changed the identity list then indicate the change to ensure the update goes through
                            frmMaine.DefInstance.SetListUpdateRequired(True, rcList)

                        Else
                            Cursor = Cursors.Default
                            MsgBox("Unable to switch to the selected SIP Mode.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
                        End If

                    End If

                    ' m_UseSIPTrunk changes only after the database write has succeeded, and
                    ' LoadData(True) then rebuilds the form for the new mode.
                    If success Then
                        'store new setting
                        m_UseSIPTrunk = selVal
                        'force a reload of data
                        LoadData(True)
                        ' The mode change can leave SIP address conflicts, and the main form is
                        ' told when any exist.
                        If dbAccess.SIPAddress_ConflictsExist Then
                            frmMaine.DefInstance.SetConflictsExist(True)
                        End If
                    Else
                        'if update failed the revert to previous value
                        m_IgnoreClicks = True
                        ' m_IgnoreClicks is raised around this line so that setting the combo does
                        ' not run this handler again. For example, a failed switch to index 1 sets
                        ' the combo back to 0.
                        cboSIPMode.SelectedIndex = If(currVal, 1, 0)
                        m_IgnoreClicks = False
                    End If
                End If
            End If

        Catch ex As Exception
            'ensure we roll back the transaction if running
            dbAccess.Transaction_Rollback(DevTrans)
            Trace.WriteLine(ex.ToString)
        Finally
            If bChangedState Then Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub cboStrobeGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStrobeGroup.SelectedIndexChanged

        Dim isSet As Boolean

        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

            ' chkSendAudio is enabled only when a strobe group with a non-blank ItemVal is
            ' selected. No selection, a blank value or an exception leaves isSet False, and the
            ' Finally block applies that, even for changes made by code.
            If Me.cboStrobeGroup.SelectedItem IsNot Nothing Then
                If Not String.IsNullOrWhiteSpace(DirectCast(Me.cboStrobeGroup.SelectedItem, clsItemForStrList).ItemVal) Then
                    isSet = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.chkSendAudio.Enabled = isSet
        End Try

    End Sub


    Private Sub cboTransport_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTransport.SelectedIndexChanged

        Dim success As Boolean
        Dim cancel As Boolean
        Dim resetBoxInfo As Boolean
        Dim currVal As VoipDeviceInfo.DeviceEnums.SIPTransports
        Dim selVal As VoipDeviceInfo.DeviceEnums.SIPTransports
        ' isBusy records that the wait cursor was set, so the Finally block resets the cursor only
        ' in that case.
        Dim isBusy As Boolean
        Dim DevTrans As String = ""

        Try

            ' The handler runs only when the database exposes a transport setting and the change
            ' came from the user.
            If Not m_IgnoreClicks And m_HasTransport Then

                success = True
                Cursor = Cursors.WaitCursor
                isBusy = True

                currVal = m_CurrTransport

                ' -1 stands for no selection: a selVal of -1 never starts a change, and a currVal
                ' of -1 is put back as an empty selection.
                If Me.cboTransport.SelectedItem Is Nothing Then
                    selVal = -1
                Else
                    selVal = DirectCast(Me.cboTransport.SelectedItem, clsItemForList).ItemVal
                End If

                ' The handler goes on only when a transport is selected and it differs from the
                ' one in effect.
                If (selVal = currVal) = False And selVal <> -1 Then

                    'save any changes to current data
                    'are there any changes to the current data?
                    If Not SaveData(cancel) Then
                        'if data was not saved then see if we can navigate away
                        If cancel Then
                            'changes not validated...cancel navigation
                            success = False
                        Else
                            Cursor = Cursors.Default
                            'changes could not be saved...allow user to decide
                            If MsgBox("The current settings could not be saved at this time.  Do you want to continue?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No Then
                                success = False
                            End If
                        End If
                    End If

                    Cursor = Cursors.WaitCursor

                    If success Then

                        If Not dbAccess.Transaction_Begin(DevTrans) Then
                            success = False
                        Else

                            'set properties item to store the value
                            If success Then
                                ' Properties_SetSIPTransport reports through resetBoxInfo whether
                                ' the box must be flagged for update, and only then is
                                ' Boxes_SetUpdateRequired called inside the same transaction.
                                If Not dbAccess.Properties_SetSIPTransport(m_MacNum, selVal, resetBoxInfo) Then
                                    success = False
                                End If
                            End If

                            If success Then
                                If resetBoxInfo Then
                                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                        success = False
                                    End If
                                End If
                            End If

                            'commit transaction
                            If success Then
                                success = dbAccess.Transaction_Commit
                            Else
                                dbAccess.Transaction_Rollback()
                            End If

                        End If

                        ' The main form is told an update is required whenever the transport was
                        ' stored, even when resetBoxInfo came back False.
                        If success Then
                            'indicate an update is required for fw state to sync
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        Else
                            Cursor = Cursors.Default
                            MsgBox("Unable to switch to the selected Transport.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
                        End If

                    End If

                    ' m_CurrTransport is updated only after a successful commit, and
                    ' LoadData(False) then refreshes the form.
                    If success Then
                        'store new setting
                        m_CurrTransport = selVal
                        'force a reload of data
                        LoadData(False)
                    Else
                        'if update failed the revert to previous value
                        m_IgnoreClicks = True
                        ' A failure puts back the previous transport with m_IgnoreClicks raised,
                        ' either as an empty selection or by value through SelectComboByValue.
                        If currVal = -1 Then
                            cboTransport.SelectedIndex = -1
                        Else
                            SelectComboByValue(Me.cboTransport, currVal)
                        End If
                        m_IgnoreClicks = False
                    End If
                End If
            End If

        Catch ex As Exception
            'ensure we roll back the transaction if running
            dbAccess.Transaction_Rollback(DevTrans)
            Trace.WriteLine(ex.ToString)
        Finally
            If isBusy Then Me.Cursor = Cursors.Default
        End Try

    End Sub


    Private Sub dgServers_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgServers.CurrentCellDirtyStateChanged

        Try

            ' This event fires when a cell first becomes dirty during editing, so the form counts
            ' as changed before the new value is committed.
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub dgServers_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgServers.CellValueChanged

        Dim newVal As String
        Dim origVal As String
        Dim defPort As Integer
        Dim DoTLS As Boolean
        Dim myrow As DataGridViewRow
        Dim tmpPort As Integer
        Dim hosttype As modUtility.IPHOST_TYPE

        newVal = ""
        origVal = ""

        Try

            If Not m_IgnoreClicks Then

                SetChangedState(True)

                ' origVal is the cell's stored text, with Nothing turned into an empty string;
                ' newVal is its trimmed form, which the column rules below may rewrite.
                myrow = dgServers.Rows(e.RowIndex)

                origVal = CStr(myrow.Cells(e.ColumnIndex).Value)
                If origVal Is Nothing Then origVal = ""

                newVal = Trim(origVal)

                Select Case e.ColumnIndex

                    Case Me.colServer.Index
                        ' An emptied server cell clears rows: on a row whose Tag is True every
                        ' server row is cleared through ClearServerRows(False), and on any other
                        ' row only that row is cleared.
                        If Strings.Len(newVal) = 0 Then
                            If CBool(myrow.Tag) Then
                                ClearServerRows(False)
                            Else
                                ClearServerRow(e.RowIndex)
                            End If
                        Else
                            ' Text that is a valid address and parses as an IP address is
                            ' reformatted by FixIP, while host names and invalid text keep their
                            ' trimmed value.
                            If ValidNetAddress(newVal, VoipDeviceInfo.DeviceEnums.AddrStyles.Unlimited, True, hosttype) Then
                                If hosttype = modUtility.IPHOST_TYPE.IPAddr Then
                                    newVal = FixIP(newVal)
                                End If
                            End If
                        End If

                        ' Edits on the row whose Tag is True re-check which server option
                        ' checkboxes are available.
                        If CBool(myrow.Tag) Then
                            SetAvailableServerOptions()
                        End If

                    Case Me.colPort.Index
                        ' The default port depends on whether the TLS transport is active. It
                        ' replaces an empty value, one that is not all digits, or one outside
                        ' PORT_MIN..PORT_MAX. For example, " 0050 " becomes "50" when 50 is in
                        ' range.
                        DoTLS = TlsTransportActive()
                        defPort = GetDefaultProxyPort(DoTLS)
                        If Strings.Len(newVal) = 0 Then
                            newVal = CStr(defPort)
                        ElseIf Not AllDigits(newVal) Then
                            newVal = CStr(defPort)
                        ElseIf Val(newVal) > PORT_MAX Then
                            newVal = CStr(defPort)
                        Else
                            tmpPort = CInt(Val(newVal))
                            If tmpPort < PORT_MIN Or tmpPort > PORT_MAX Then
                                newVal = CStr(defPort)
                            Else
                                newVal = CStr(tmpPort)
                            End If
                        End If

                End Select

                ' StrComp compares with the untrimmed original, so trimming alone also causes a
                ' write-back. The write is made with m_IgnoreClicks raised, so the
                ' CellValueChanged it raises skips the rules above.
                If StrComp(newVal, origVal) <> 0 Then

                    Try

                        m_IgnoreClicks = True

                        myrow.Cells(e.ColumnIndex).Value = newVal

                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        m_IgnoreClicks = False
                    End Try

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    Private Sub dgServers_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles dgServers.KeyDown

        Dim cell As System.Windows.Forms.DataGridViewCell
        Dim colNdx As Integer
        Dim DoTLS As Boolean

        Try

            ' Delete acts only on the first selected cell. A server cell is emptied and a port
            ' cell is reset to the default port for the active transport. Setting the value raises
            ' CellValueChanged, so an emptied server cell then goes through the row clearing
            ' there.
            If e.KeyCode = Keys.Delete AndAlso dgServers.SelectedCells.Count > 0 Then
                cell = dgServers.SelectedCells(0)
                colNdx = cell.ColumnIndex
                Select Case colNdx
                    Case Me.colServer.Index
                        cell.Value = ""
                    Case Me.colPort.Index
                        DoTLS = TlsTransportActive()
                        cell.Value = GetDefaultProxyPort(DoTLS)
                End Select
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    Private Sub dgServers_LostFocus(sender As Object, e As System.EventArgs) Handles dgServers.LostFocus

        Try
            ' With the selection cleared, the Delete key in the grid does nothing until a cell is
            ' selected again.
            dgServers.ClearSelection()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub dgServers_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgServers.CellBeginEdit

        Try
            ' Handlers from the previous edit are removed before a new edit starts;
            ' EditingControlShowing adds new ones for the cell being edited.
            ClearEditControl()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub dgServers_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgServers.EditingControlShowing

        Dim curCell As DataGridViewCell

        Try
            'removes handlers if previously assigned
            ClearEditControl()

            'get reference to the editing control
            m_EditCtrl = e.Control

            'get reference to current cell
            'and ensure handlers have been applied
            curCell = dgServers.CurrentCell

            If curCell IsNot Nothing Then
                ' Port cells get the digits-only key filter, and server cells get the text watcher
                ' only on the row whose Tag is True.
                Select Case curCell.ColumnIndex
                    Case Me.colPort.Index
                        'assign key press event to force numeric entry
                        AddHandler m_EditCtrl.KeyPress, AddressOf NumericCellKeyPress

                    Case Me.colServer.Index
                        'only optionally enabled if the row is checked
                        If CBool(curCell.OwningRow.Tag) Then
                            AddHandler m_EditCtrl.TextChanged, AddressOf ServerCtrl_TextChanged
                        End If

                End Select
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub ClearEditControl()
        Try
            ' RemoveHandler is called for both handlers whatever was added, since removing one
            ' that was never added has no effect; m_EditCtrl is cleared in the Finally block even
            ' if a removal throws.
            If m_EditCtrl IsNot Nothing Then
                RemoveHandler m_EditCtrl.KeyPress, AddressOf NumericCellKeyPress
                RemoveHandler m_EditCtrl.TextChanged, AddressOf ServerCtrl_TextChanged
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_EditCtrl = Nothing
        End Try
    End Sub


    Private Sub NumericCellKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Try
            'filter so only digits are allowed
            If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
                ' Control characters such as Backspace are still let through, so digits can be
                ' deleted while only digits can be typed.
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub ServerCtrl_TextChanged(sender As Object, e As System.EventArgs)

        Dim cell As DataGridViewCell

        Try

            'we cannot use the dgServers.CurrentCell to get the name or type
            'when a dropdown combo box is visible because the current cell 
            'changes on the mouse down event of the item...rather than the mouse up
            'ie...the item is selected when the mouse is clicked...not released

            'means we have to ignore events from the controls until it is finalized

            'ensures the control is in edit mode
            cell = dgServers.CurrentCell
            ' The handler acts only while the server cell of the row whose Tag is True is in edit
            ' mode and m_EditCtrl is the grid's live editing control, so events from a control
            ' left over from another cell are ignored.
            If cell IsNot Nothing AndAlso cell.IsInEditMode AndAlso _
                  CBool(cell.OwningRow.Tag) AndAlso _
                  cell.ColumnIndex = colServer.Index AndAlso _
                  (m_EditCtrl IsNot Nothing And dgServers.EditingControl IsNot Nothing) AndAlso _
                  Object.ReferenceEquals(m_EditCtrl, dgServers.EditingControl) Then

                'only optionally enabled if the row is checked
                If Strings.Len(m_EditCtrl.Text) = 0 Then
                    ' The Register and DNS SRV checkboxes follow the typed text as it changes,
                    ' before it is committed: empty text disables both and any text enables both.
                    Me.chkRegister.Enabled = False
                    Me.chkDNSSrv.Enabled = False
                Else
                    Me.chkRegister.Enabled = True
                    Me.chkDNSSrv.Enabled = True
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub lbExtensions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbExtensions.DoubleClick

        Try
            ' A double-click edits only when exactly one item is selected, which matches the check
            ' inside cmdEdit_Click.
            If Me.lbExtensions.SelectedItems.Count = 1 Then
                cmdEdit_Click(Me.lbExtensions, New EventArgs)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub lbExtensions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbExtensions.KeyDown

        Try

            ' Delete goes to cmdDelete_Click when one or more items are selected, and Enter goes
            ' to cmdEdit_Click only when exactly one is selected.
            If e.KeyCode = Keys.Delete Then
                If Me.lbExtensions.SelectedItems.Count > 0 Then
                    Me.cmdDelete_Click(Me.lbExtensions, New EventArgs)
                End If
            ElseIf e.KeyCode = Keys.Enter Then
                If Me.lbExtensions.SelectedItems.Count = 1 Then
                    cmdEdit_Click(Me.lbExtensions, New EventArgs)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub lbExtensions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbExtensions.SelectedIndexChanged

        Try
            If Not m_IgnoreClicks Then
                ' The buttons that depend on the extension selection are refreshed only for user
                ' selection changes.
                SetExtSelectedButtons()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub lstVIPChannels_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lstVIPChannels.ItemChecked

        Try

            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkAskGroup_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkAskGroup.CheckedChanged

        Try
            ' Changing the ask-group option also refreshes the group list state and the group
            ' warning, which depend on it.
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetGroupListState()
                SetGroupWarnState()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkNightRingBasic_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkNightRingBasic.CheckedChanged

        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                ' The night-ring controls that depend on this checkbox are refreshed together with
                ' the changed flag.
                SetNightRingBasicState()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkNightRingStation_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkNightRingStation.CheckedChanged

        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetNightRingStationState()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub chkDNSSrv_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkDNSSrv.CheckedChanged

        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                ' Turning DNS SRV on or off changes which server options are available, so they
                ' are worked out again.
                SetAvailableServerOptions()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub chkReqDialCode_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkReqDialCode.CheckedChanged

        Try

            If Not m_IgnoreClicks Then

                SetChangedState(True)

                'May need to update the startkey list
                If AllowTrunkDialCode() Then
                    FillStartKey(chkReqDialCode.Checked)
                Else
                    FillStartKey(False)
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkSRTP_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkSRTP.CheckedChanged

        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                ' The media encryption control that depends on SRTP is refreshed after a user
                ' change.
                SetEncryptMediaState()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub chkStorePlay_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkStorePlay.CheckedChanged

        Try

            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

            ' SetPlayCountState runs even for changes made by code, so the play count control
            ' matches the checkbox after data is loaded.
            SetPlayCountState()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub lvGroups_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvGroups.ItemChecked

        Dim groupName As String

        Try

            'get name of the group
            groupName = e.Item.Name

            ' m_GroupsChecked is kept in step with the checks even while clicks are ignored, so it
            ' matches the state set during loading; only user changes mark the form dirty and
            ' refresh the warning.
            If e.Item.Checked Then
                m_GroupsChecked.Add(groupName)
            Else
                m_GroupsChecked.Remove(groupName)
            End If

            If Not m_IgnoreClicks Then
                SetChangedState(True)
                SetGroupWarnState()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' A single handler for many edit, check and selection events: any of them marks the form
    ''' changed unless it was raised by code under m_IgnoreClicks.
    ''' </summary>
    Private Sub SetInfoChanged(sender As Object, e As System.EventArgs) _
                                Handles txtAutoDest.TextChanged, _
                                        txtOutboundProxy.TextChanged, _
                                        txtOutboundPort.TextChanged, _
                                        txtRealm.TextChanged, _
                                        txtUserName.TextChanged, _
                                        chkPreAnnAdv.CheckedChanged, _
                                        chkPreAnnBasic.CheckedChanged, _
                                        chkVOXSilence.CheckedChanged, _
                                        txtDesc.TextChanged, _
                                        txtSecret.TextChanged, _
                                        txtPhoneNumber.TextChanged, _
                                        txtSIPPort.TextChanged, _
                                        txtRTPAudioPort.TextChanged, _
                                        txtRTPAltPort.TextChanged, _
                                        cboCallTimer.TextChanged, _
                                        cboIdleTimeout.TextChanged, _
                                        cboRelayTone.SelectedIndexChanged, _
                                        txtRTPVideoPort.TextChanged, _
                                        cboRTPVideoPayload.TextChanged, _
                                        txtOptionsTimer.TextChanged, _
                                        txtFwdBusy.TextChanged, _
                                        cboBusyMessage.SelectedIndexChanged, _
                                        txtKeepAlive.TextChanged, _
                                        chkSendAudio.CheckedChanged, _
                                        txtSecAutoDest.TextChanged, _
                                        cboNightRingGroup.SelectedIndexChanged, _
                                        cboCallPriority.SelectedIndexChanged, _
                                        cboMaxCalls.SelectedIndexChanged, _
                                        chkValidateCert.CheckedChanged, _
                                        cboEncryptMedia.SelectedIndexChanged, _
                                        cboRingTimeout.TextChanged, _
                                        cboSwitchActivate.SelectedIndexChanged, _
                                        cboSwitchKey.SelectedIndexChanged, _
                                        cboInterKeyTimeout.SelectedIndexChanged, _
                                        cboFirstKeyTimeout.SelectedIndexChanged, _
                                        cboSwitchDeactivate.SelectedIndexChanged, _
                                        cboRelayDeactivate.SelectedIndexChanged, _
                                        cboRelayActivate.SelectedIndexChanged, _
                                        cboRelayKey.SelectedIndexChanged, _
                                        cboStartKey.SelectedIndexChanged, _
                                        txtPassCode.TextChanged, _
                                        cboNightRingTone.SelectedIndexChanged, _
                                        cboPlayCount.SelectedIndexChanged, _
                                        cboAnnounce.SelectedIndexChanged, _
                                        txtCIDName.TextChanged, _
                                        txtCIDNumber.TextChanged, _
                                        chkRegister.CheckedChanged

        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TextBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
                                    Handles txtCIDName.KeyPress, _
                                            txtUserName.KeyPress, _
                                            txtDesc.KeyPress
        Dim KeyAscii As Integer


        Try

            ' The character code goes through Allow_ToolString_Only, and a code of 0 afterwards
            ' marks the key as rejected, so the key press is swallowed.
            KeyAscii = AscW(e.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On an exception the key is swallowed rather than let through.
            e.Handled = True
        End Try

    End Sub

    Private Sub SIPAddress_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
                                    Handles txtAutoDest.KeyPress, _
                                            txtFwdBusy.KeyPress, _
                                            txtSecAutoDest.KeyPress
        Dim KeyAscii As Integer

        Try

            KeyAscii = AscW(e.KeyChar)
            ' The same pattern with Allow_SIP_Chars_Only: these SIP address fields pass True,
            ' while the phone number field passes False.
            Allow_SIP_Chars_Only(KeyAscii, True)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    Private Sub txtPhoneNumber_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) _
                                    Handles txtPhoneNumber.KeyPress
        Dim KeyAscii As Integer

        Try

            KeyAscii = AscW(e.KeyChar)
            ' The phone number uses the SIP character filter with False, the setting that differs
            ' from the address fields.
            Allow_SIP_Chars_Only(KeyAscii, False)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub


End Class
