' Presents three on/off job options as check boxes and persists them through the GetBoolFromReg
' and SaveBoolToReg helpers. Loading fills each box from its stored value, with a default per key,
' and warns if any read failed. OK saves all three and ends the dialog with OK only when every
' write succeeded. Cancel ends it without saving, and Defaults changes only the boxes.
Imports System.Windows.Forms

Namespace Contacts
Friend Class frmJobSettings

    Private Sub frmJobSettings_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Icon = My.Resources.ExportIcon
            ' The form still opens on failure, showing whatever values were read.
            If Not InitializeFormSettings() Then
                MsgBox("Errors occurred and the current settings may be incorrectly displayed.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Settings Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' Storage is untouched until OK; these values are fixed here rather than taken from
            ' the REG_DEF_ constants.
            Me.chkStatusBar.Checked = True
            Me.chkAddContacts.Checked = True
            Me.chkClearInfo.Checked = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' On failure DialogResult stays unset, so the dialog remains open and the user can
            ' retry or cancel.
            If SaveFormSettings() Then
                Me.DialogResult = DialogResult.OK
            Else
                MsgBox("Error occurred and the settings could not be completely saved.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Settings Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Function InitializeFormSettings() As Boolean
        Dim encounteredErrors As Boolean
        Try
            Dim returnSuccess As Boolean = True

            ' The error flag is checked after each read, so one failure marks the whole load
            ' failed while the later boxes still load.
            Me.chkStatusBar.Checked = GetBoolFromReg(REG_KEY_JOB_STATUS_BAR, REG_DEF_JOB_STATUS_BAR, encounteredErrors)
            If encounteredErrors Then returnSuccess = False

            Me.chkAddContacts.Checked = GetBoolFromReg(REG_KEY_AUTO_ADD_CONTACTS, REG_DEF_AUTO_ADD_CONTACTS, encounteredErrors)
            If encounteredErrors Then returnSuccess = False

            Me.chkClearInfo.Checked = GetBoolFromReg(REG_KEY_CLEAR_JOB_INFO, REG_DEF_CLEAR_JOB_INFO, encounteredErrors)
            If encounteredErrors Then returnSuccess = False

            Return returnSuccess

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    Private Function SaveFormSettings() As Boolean
        Try
            Dim returnSuccess As Boolean = True
            Me.Cursor = Cursors.WaitCursor
            ' Each write is attempted even if an earlier one failed, so a partial save is possible
            ' and is reported as failure.
            If Not SaveBoolToReg(REG_KEY_JOB_STATUS_BAR, Me.chkStatusBar.Checked) Then
                returnSuccess = False
            End If
            If Not SaveBoolToReg(REG_KEY_AUTO_ADD_CONTACTS, Me.chkAddContacts.Checked) Then
                returnSuccess = False
            End If
            If Not SaveBoolToReg(REG_KEY_CLEAR_JOB_INFO, Me.chkClearInfo.Checked) Then
                returnSuccess = False
            End If
            Return returnSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Restores the cursor on success, failure or exception alike.
            Me.Cursor = Cursors.Default
        End Try
    End Function
End Class
End Namespace
