''' <summary>
''' Options dialog that loads application settings from the registry into check boxes, a text box
''' and a combo box, and writes them back when OK is pressed. Load fills the MRU size list, calls
''' InitializeOptions to read each stored value (with a default), and then syncs the dependent
''' controls. OK runs SaveOptions, which calls VerifyData first and only writes when validation
''' passes; on success it also pushes the new MRU size and filter behaviour to live objects. The
''' legacy communication check box drives whether the full shell option is shown and saved, and the
''' MRU Clear button is enabled only while the shared MRU list holds files.
''' </summary>
Friend Class frmOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tracks the current DPI scale factor so that SetupButtonImages can pick large or small icons.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    ''' <summary>
    ''' The base scaling runs first so the controls have their new sizes. The scaler then records
    ''' the factor before the button images are chosen, because SetupButtonImages reads
    ''' UseLargeImages from it. Tab padding is scaled last. Any error is only traced, so a scaling
    ''' failure never stops the form from opening.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            Call SetupButtonImages()
            GuiScaler.ScaleTabControlPadding(TabControl1, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The MRU combo must be filled before InitializeOptions runs, because that function picks the
    ''' stored count by searching the combo items.
    ''' </summary>
    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ErrMsg As String
        Try
            ' MaxLength is the digit count of the upper limit: CStr(60) is "60", so at most two
            ' digits can be typed. VerifyData still enforces the 15 to 60 range.
            Me.Icon = My.Resources.BoxGray

            'sets the maximum update secs digits
            txtUpdateSecs.MaxLength = CStr(60).Length

            chkLegacyComm.Visible = True
            ' The note is added only when the running application's major version is 10 or higher.
            If My.Application.Info.Version.Major >= 10 Then
                chkLegacyComm.Text = chkLegacyComm.Text & " - ( Before v.10.0 )"
            End If

            'load list of possible numbers for MRU list
            cboNumEntries.Items.Clear()

            Dim Index As Integer
            For Index = 1 To 10
                cboNumEntries.Items.Add(Index)
            Next

            ' Selects 1 as a placeholder; InitializeOptions replaces it with the stored count or
            ' the fallback of 4.
            cboNumEntries.SelectedIndex = 0

            'initializes settings in dialog
            If Not InitializeOptions() Then
                ErrMsg = "Errors occurred and the current settings may be incorrectly displayed."
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Options Error")
            End If

            'sets up the tooltip
            ToolTip1.InitialDelay = 50
            ' Ten-second pop-up time so the two-line SSH explanation stays readable. The ErrMsg
            ' variable is reused here to hold the tooltip text.
            ToolTip1.AutoPopDelay = 10000
            ErrMsg = "This setting controls how commands are executed over SSH and should" & vbCrLf _
                & "only be changed if problems are encountered with the default mode."
            ToolTip1.SetToolTip(chkUseFullShell, ErrMsg)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs in Finally so the full shell visibility and the Clear button state stay correct
            ' even if loading failed part way.
            Call SetupFullShellControl()
            Call SetClearMRUState()
        End Try
    End Sub

    ''' <summary>
    ''' Closes without writing anything, so edits made in the dialog, including Restore Defaults,
    ''' are thrown away.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Try
            If Not (MRU_LIST Is Nothing) Then
                Me.Cursor = Cursors.WaitCursor
                ' Acts on the shared MRU list at once, not when OK is pressed, so Cancel does not
                ' undo it.
                MRU_LIST.ClearAllFiles()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Re-evaluated in Finally so the Clear button shows the real file count after a
            ' successful or failed clear, and the wait cursor is always restored.
            Call SetClearMRUState()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Resets only the controls. Nothing reaches the registry until OK is pressed, so Cancel after
    ''' this keeps the old settings.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Dim Answer As MsgBoxResult
        Dim ErrMsg As String
        Dim ComboIndex As Integer

        Try
            ErrMsg = "Restore all Options to the default values?"
            Answer = MsgBox(ErrMsg, MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo, "Restore Defaults")
            If Answer <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            chkScanPrompt.Checked = True
            chkWaitForReset.Checked = True
            chkScanConflicts.Checked = True
            chkUpdateConflicts.Checked = True
            chkFeatureConflicts.Checked = False
            chkScanConfirm.Checked = True
            chkUpdateConfirm.Checked = True
            chkResetConfirm.Checked = True

            chkViewStartup.Checked = True
            chkViewSubnets.Checked = True
            chkPasswdFlag.Checked = True
            chkTarUpdates.Checked = True
            ' Unchecking legacy comm can raise CheckedChanged, which shows the full shell box
            ' again. The Finally call repeats that sync in case the value did not change.
            chkLegacyComm.Checked = False
            chkUseFullShell.Checked = False

            chkClearNetworks.Checked = False
            chkClearToolSettings.Checked = False
            chkClearJobInfo.Checked = False
            chkClearCSR.Checked = False
            chkClearIgnore.Checked = True
            chkClearFilters.Checked = True

            txtUpdateSecs.Text = CStr(REG_DEF_DATA_UPDATE_SECS)

            If cboNumEntries.Items.Count > 0 Then
                For ComboIndex = 0 To cboNumEntries.Items.Count - 1
                    ' The combo holds Integer items 1 to 10, so this selects the entry for 4, the
                    ' same fallback InitializeOptions uses.
                    If cboNumEntries.Items(ComboIndex) = 4 Then
                        cboNumEntries.SelectedIndex = ComboIndex
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Call SetupFullShellControl()
        End Try
    End Sub

    ''' <summary>
    ''' The dialog closes only when SaveOptions reports success. If VerifyData already showed a
    ''' validation message, MsgShown is True and the generic error is skipped, so the user never
    ''' sees two boxes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean
        Dim ErrMsg As String

        Try
            If SaveOptions(MsgShown) Then
                Me.Close()
            Else
                If Not MsgShown Then
                    'shows general error
                    ErrMsg = "Error occurred and the options could not be completely saved."
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Options Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Modal child dialogs are disposed right after ShowDialog returns, because a form shown with
    ''' ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub cmdProtocols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProtocols.Click
        Dim SecureDisplay As frmSecureDisplay

        Try
            SecureDisplay = New frmSecureDisplay

            SecureDisplay.ShowDialog(Me)

            SecureDisplay.Dispose()
            SecureDisplay = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
        Dim SettingsDialog As frmSettingsDefault

        Try
            SettingsDialog = New frmSettingsDefault
            SettingsDialog.ShowDialog(Me)

            SettingsDialog.Dispose()
            SettingsDialog = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub chkLegacyComm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLegacyComm.CheckedChanged
        Try
            Call SetupFullShellControl()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Filters keystrokes for the update timeout box. Allow_Digits_Only may set KeyAscii to 0, and
    ''' that value marks the key as rejected.
    ''' </summary>
    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtUpdateSecs.KeyPress
        Dim KeyAscii As Integer

        Try
            KeyAscii = AscW(eventArgs.KeyChar)

            Call Allow_Digits_Only(KeyAscii)

            If KeyAscii = 0 Then
                eventArgs.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            ' Any error while checking a key rejects that key rather than letting unchecked input
            ' through.
            eventArgs.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Copies each stored setting, or its default when none is stored, into its control. ErrExist
    ''' starts True, and any read whose SavedValue output comes back True sets it to False. The
    ''' exception path also returns False. Load shows its warning whenever the result is False.
    ''' </summary>
    Private Function InitializeOptions() As Boolean
        Dim ErrExist As Boolean
        Dim ComboIndex As Integer
        Dim SavedValue As Boolean
        Dim TempValue As String
        Dim NumEntries As Integer

        Try
            'assume no initial errors
            ErrExist = True

            'prompts for adding new devices
            chkScanPrompt.Checked = GetBoolFromReg(REG_KEY_SCAN_PROMPT, REG_DEF_SCAN_PROMPT, SavedValue)
            If SavedValue Then ErrExist = False

            'waits for beacons after resetting devices
            chkWaitForReset.Checked = GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET, SavedValue)
            If SavedValue Then ErrExist = False

            'shows conflicts after scanning
            chkScanConflicts.Checked = GetBoolFromReg(REG_KEY_SCAN_CONFLICTS, REG_DEF_SCAN_CONFLICTS, SavedValue)
            If SavedValue Then ErrExist = False

            'shows conflicts after reading devices
            chkUpdateConflicts.Checked = GetBoolFromReg(REG_KEY_UPDATE_CONFLICTS, REG_DEF_UPDATE_CONFLICTS, SavedValue)
            If SavedValue Then ErrExist = False

            'shows feature conflicts
            chkFeatureConflicts.Checked = GetBoolFromReg(REG_KEY_FEATURE_CONFLICTS, REG_DEF_FEATURE_CONFLICTS, SavedValue)
            If SavedValue Then ErrExist = False

            'prompts for scanning a network
            chkScanConfirm.Checked = GetBoolFromReg(REG_KEY_SCAN_CONFIRM, REG_DEF_SCAN_CONFIRM, SavedValue)
            If SavedValue Then ErrExist = False

            'prompts for updates
            chkUpdateConfirm.Checked = GetBoolFromReg(REG_KEY_UPDATE_CONFIRM, REG_DEF_UPDATE_CONFIRM, SavedValue)
            If SavedValue Then ErrExist = False

            'prompts for resets
            chkResetConfirm.Checked = GetBoolFromReg(REG_KEY_RESET_CONFIRM, REG_DEF_RESET_CONFIRM, SavedValue)
            If SavedValue Then ErrExist = False

            'shows the startup screen
            chkViewStartup.Checked = GetBoolFromReg(REG_KEY_STARTSCREEN, REG_DEF_STARTSCREEN, SavedValue)
            If SavedValue Then ErrExist = False

            'sorts the devices by subnets
            chkViewSubnets.Checked = GetBoolFromReg(REG_KEY_VIEW_SUBNETS, REG_DEF_VIEW_SUBNETS, SavedValue)
            If SavedValue Then ErrExist = False

            'offers to remember passwords from new scans
            chkPasswdFlag.Checked = GetBoolFromReg(REG_KEY_PASSWD_REM_FLAG, REG_DEF_PASSWD_REM_FLAG, SavedValue)
            If SavedValue Then ErrExist = False

            'sets flag for sending data updates in tar files
            chkTarUpdates.Checked = GetBoolFromReg(REG_KEY_TAR_DATA_UPDATES, REG_DEF_TAR_DATA_UPDATES, SavedValue)
            If SavedValue Then ErrExist = False

            'use legacy secure communication library
            chkLegacyComm.Checked = GetBoolFromReg(REG_KEY_LEGACY_COMM, REG_DEF_LEGACY_COMM, SavedValue)
            If SavedValue Then ErrExist = False

            'use full shell session instead of exec channel
            chkUseFullShell.Checked = GetBoolFromReg(REG_KEY_FULL_SHELL, REG_DEF_FULL_SHELL, SavedValue)
            If SavedValue Then ErrExist = False

            'Clears the network definitions
            chkClearNetworks.Checked = GetBoolFromReg(REG_KEY_CLEAR_NETWORKS, REG_DEF_CLEAR_NETWORKS, SavedValue)
            If SavedValue Then ErrExist = False

            'Clears the tool network settings
            chkClearToolSettings.Checked = GetBoolFromReg(REG_KEY_CLEAR_TOOL_SETTINGS, REG_DEF_CLEAR_TOOL_SETTINGS, SavedValue)
            If SavedValue Then ErrExist = False

            'Clears the job information fields
            chkClearJobInfo.Checked = GetBoolFromReg(REG_KEY_CLEAR_JOB_INFO, REG_DEF_CLEAR_JOB_INFO, SavedValue)
            If SavedValue Then ErrExist = False

            'clears the Certificate Signing Request information
            chkClearCSR.Checked = GetBoolFromReg(REG_KEY_CLEAR_CSR, REG_DEF_CLEAR_CSR, SavedValue)
            If SavedValue Then ErrExist = False

            'Clears the ignore list
            chkClearIgnore.Checked = GetBoolFromReg(REG_KEY_CLEAR_IGNORE, REG_DEF_CLEAR_IGNORE, SavedValue)
            If SavedValue Then ErrExist = False

            'Clears the scan filters
            chkClearFilters.Checked = GetBoolFromReg(REG_KEY_CLEAR_FILTERS, REG_DEF_CLEAR_FILTERS, SavedValue)
            If SavedValue Then ErrExist = False

            'update timeout
            txtUpdateSecs.Text = GetStringFromReg(REG_KEY_DATA_UPDATE_SECS, CStr(REG_DEF_DATA_UPDATE_SECS), SavedValue)
            If SavedValue Then ErrExist = False

            'MRU list size
            TempValue = GetStringFromReg(REG_KEY_MRU_ENTRIES, CStr(clsMRUList.DEF_MRU_ENTRIES), SavedValue)
            If SavedValue Then ErrExist = False

            'find numeric entry
            NumEntries = Val(TempValue)
            If cboNumEntries.Items.Count > 0 Then
                For ComboIndex = 0 To cboNumEntries.Items.Count - 1
                    ' An exact match wins and ends the search. Until then, the item equal to 4 is
                    ' kept as a fallback. For a stored value of "7", index 3 (value 4) is selected
                    ' first, then index 6 (value 7) replaces it and the loop exits. For "25" or
                    ' "abc" nothing matches, so 4 stays selected.
                    If cboNumEntries.Items(ComboIndex) = NumEntries Then
                        cboNumEntries.SelectedIndex = ComboIndex
                        Exit For

                    ElseIf cboNumEntries.Items(ComboIndex) = 4 Then
                        cboNumEntries.SelectedIndex = ComboIndex
                    End If
                Next
            End If

            Return ErrExist

        Catch ex As Exception
            ErrExist = False
            Trace.WriteLine(ex.ToString)

            Return ErrExist
        Finally
            ' Runs even after an exception, so full shell visibility always matches whatever value
            ' legacy comm ended up with.
            Call SetupFullShellControl()
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when VerifyData passed and every step ran without an exception. MsgShown
    ''' is passed through from VerifyData so the caller knows whether a message was already
    ''' displayed.
    ''' </summary>
    Private Function SaveOptions(ByRef MsgShown As Boolean) As Boolean
        Dim ErrExist As Boolean
        Dim NumEntries As Integer
        Dim UpdateSecs As Integer
        Dim TempValue As Boolean

        Try
            MsgShown = False

            If VerifyData(MsgShown) Then
                Me.Cursor = Cursors.WaitCursor

                'prompt before adding new devices
                Call SaveBoolToReg(REG_KEY_SCAN_PROMPT, chkScanPrompt.Checked)

                'wait for beacons after resets
                Call SaveBoolToReg(REG_KEY_WAIT_FOR_RESET, chkWaitForReset.Checked)

                'show conflicts after scanning
                Call SaveBoolToReg(REG_KEY_SCAN_CONFLICTS, chkScanConflicts.Checked)

                'show conflicts after updates
                Call SaveBoolToReg(REG_KEY_UPDATE_CONFLICTS, chkUpdateConflicts.Checked)

                'prompt to begin scanning
                Call SaveBoolToReg(REG_KEY_SCAN_CONFIRM, chkScanConfirm.Checked)

                'prompt to begin updates
                Call SaveBoolToReg(REG_KEY_UPDATE_CONFIRM, chkUpdateConfirm.Checked)

                'prompt to begin resets
                Call SaveBoolToReg(REG_KEY_RESET_CONFIRM, chkResetConfirm.Checked)

                'view startup screen or not
                Call SaveBoolToReg(REG_KEY_STARTSCREEN, chkViewStartup.Checked)

                'sorts the devices by networks if defined
                Call SaveBoolToReg(REG_KEY_VIEW_SUBNETS, chkViewSubnets.Checked)

                'offers to remember passwords from new scans
                Call SaveBoolToReg(REG_KEY_PASSWD_REM_FLAG, chkPasswdFlag.Checked)

                'sends data updates in tar files
                Call SaveBoolToReg(REG_KEY_TAR_DATA_UPDATES, chkTarUpdates.Checked)

                'use legacy secure communication library
                Call SaveBoolToReg(REG_KEY_LEGACY_COMM, chkLegacyComm.Checked)

                'if not using legacy comm then save the full shell value
                If Not chkLegacyComm.Checked Then
                    ' When legacy comm is checked, the stored full shell value is left unchanged
                    ' rather than overwritten with the hidden box's state.
                    Call SaveBoolToReg(REG_KEY_FULL_SHELL, chkUseFullShell.Checked)
                End If

                'checks for feature conflicts
                If SaveBoolToReg(REG_KEY_FEATURE_CONFLICTS, chkFeatureConflicts.Checked) Then
                    ' The conflict check runs only when SaveBoolToReg reports success for this
                    ' key.
                    Call CheckForFeatureConflicts()
                End If

                'Clears the network definitions
                Call SaveBoolToReg(REG_KEY_CLEAR_NETWORKS, chkClearNetworks.Checked)

                'Clears the tool network settings
                Call SaveBoolToReg(REG_KEY_CLEAR_TOOL_SETTINGS, chkClearToolSettings.Checked)

                'Clears the job information fields
                Call SaveBoolToReg(REG_KEY_CLEAR_JOB_INFO, chkClearJobInfo.Checked)

                'Clears the Certificate Signing Request information
                Call SaveBoolToReg(REG_KEY_CLEAR_CSR, chkClearCSR.Checked)

                'Clears the ignore list
                Call SaveBoolToReg(REG_KEY_CLEAR_IGNORE, chkClearIgnore.Checked)

                'Clears the scan and network filters
                TempValue = chkClearFilters.Checked
                If SaveBoolToReg(REG_KEY_CLEAR_FILTERS, TempValue) Then
                    'notifies the filters in any open forms
                    If Not (frmNetworkDiag.BoxFilter Is Nothing) Then
                        ' An open diagnostic form's filter keeps its values exactly when clearing
                        ' filters is off, so the new choice applies without reopening that form.
                        frmNetworkDiag.BoxFilter.KeepValues = Not TempValue
                    End If
                End If

                'updates the update secs setting
                UpdateSecs = CInt(txtUpdateSecs.Text)
                If UpdateSecs > 0 Then
                    Call SaveStringToReg(REG_KEY_DATA_UPDATE_SECS, CStr(UpdateSecs))
                End If

                'number of MRU entries
                If cboNumEntries.SelectedIndex >= 0 Then
                    ' Items are Integers, so this is the chosen count itself (1 to 10), not the
                    ' index.
                    NumEntries = CInt(cboNumEntries.Items(cboNumEntries.SelectedIndex))
                    Call SaveStringToReg(REG_KEY_MRU_ENTRIES, CStr(NumEntries))

                    If Not (MRU_LIST Is Nothing) Then
                        ' Applied to the live MRU list and redrawn, so the menu reflects the new
                        ' size at once.
                        MRU_LIST.NumEntries = NumEntries
                        MRU_LIST.RefreshDisplay()
                    End If
                End If

                'all settings were saved
                ErrExist = True
            End If

            Return ErrExist
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            ' On an exception ErrExist is still False and MsgShown may be False, so cmdOK_Click
            ' shows its generic save error.
            Return ErrExist
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' The Clear button is enabled only when the shared MRU list exists and reports at least one
    ''' file.
    ''' </summary>
    Private Sub SetClearMRUState()
        Dim EnableCt As Boolean

        Try
            'only enable the count if there are files
            EnableCt = False
            If Not (MRU_LIST Is Nothing) Then
                If MRU_LIST.GetFileCount() > 0 Then EnableCt = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Set in Finally from a value that starts False, so an error while counting leaves the
            ' button disabled.
            cmdClear.Enabled = EnableCt
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            ' UseLargeImages comes from the factor last recorded in ScaleControl, so this must run
            ' after AdjustCurrentFactor.
            If m_Scaler.UseLargeImages Then
                cmdProtocols.Image = My.Resources.ShieldGreenLarge
            Else
                cmdProtocols.Image = My.Resources.ShieldGreenSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupFullShellControl()
        Try
            'full shell option is only relevant when not using legacy comms
            chkUseFullShell.Visible = Not chkLegacyComm.Checked

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the fields that need validation and returns True only if every check passed. On the
    ''' first failure it switches to the offending tab, focuses the control and shows one message,
    ''' setting MsgShown so the caller shows no second one.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim bReturn As Boolean
        Dim ErrMsg As String
        Dim NumValue As Integer
        Dim TempValue As String
        Dim TabSel As TabPage = Nothing
        Dim focusctl As Control = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor
            bReturn = False

            MsgShown = False
            ErrMsg = ""

            'tests the update timeout
            If ErrMsg = "" Then
                TempValue = Trim(txtUpdateSecs.Text)
                If Not IsDigitString(TempValue) Then
                    'assumes the default value instead
                    txtUpdateSecs.Text = CStr(REG_DEF_DATA_UPDATE_SECS)

                Else
                    'test seconds range
                    NumValue = CInt(TempValue)
                    ' Writing the converted number back normalizes the text, so "030" becomes "30"
                    ' before the range check and before SaveOptions reads it.
                    txtUpdateSecs.Text = CStr(NumValue)

                    'update seconds range
                    If NumValue < 15 Or NumValue > 60 Then
                        ErrMsg = "The Data Update Timeout must be between 15" _
                            & " and 60 seconds."
                        TabSel = TabMisc
                        focusctl = txtUpdateSecs
                    End If
                End If
            End If

            'returns success
            If ErrMsg = "" Then
                bReturn = True
            Else
                ' Switching tabs and focusing are best effort; their errors are swallowed so that
                ' Finally still shows the message.
                Try
                    If Not (TabSel Is Nothing) Then
                        TabControl1.SelectedTab = TabSel
                        If (Not (focusctl Is Nothing)) Then
                            If focusctl.Enabled Then focusctl.Focus()
                        End If
                    End If
                Catch ex As Exception

                Finally
                    MsgShown = True

                    ' The wait cursor is cleared before the modal message box so the user is not
                    ' shown a busy cursor while the box is open.
                    Me.Cursor = Cursors.Default
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End Try
            End If
            Return bReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bReturn
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
End Class
