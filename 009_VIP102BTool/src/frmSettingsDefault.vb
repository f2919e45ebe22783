Option Strict On
Option Explicit On

''' <summary>
''' Shows three save-default options from the registry as checkboxes, lets the user change or reset
''' them, and writes them back when OK is pressed. Load fills the boxes through
''' InitializeFormSettings, and OK saves them through SaveFormSettings, closing only if that reports
''' success. The DNS and Security boxes are hidden on load and are never read or written here.
''' </summary>
Friend Class frmSettingsDefault

    Private Sub frmSettingsDefault_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            lblMsg.ForeColor = WORK_COLOR

            ' A False result still leaves the form open, showing whatever values were read.
            If Not InitializeFormSettings() Then
                MsgBox("Errors occurred and the current settings may be incorrectly displayed.", MsgBoxStyle.Exclamation, "Settings Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Only changes the checkboxes; nothing reaches the registry until OK is clicked.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            chkBoxName.Checked = True
            chkHostName.Checked = True
            chkSetup.Checked = True
            chkDNS.Checked = True
            chkSecurity.Checked = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' On a failed save the form stays open, so the user can retry or cancel.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If SaveFormSettings() Then
                Me.Close()
            Else
                MsgBox("Error occurred and the settings could not be completely saved.", MsgBoxStyle.Exclamation, "Settings Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Function InitializeFormSettings() As Boolean
        Try
            Dim fError As Boolean
            Dim fNoProblems As Boolean

            ' Starts true and is cleared by any read that sets fError, so one failed key makes the
            ' whole load report a problem while the later keys are still read.
            fNoProblems = True

            'not used currently
            chkNetwork.Checked = True
            chkNetwork.Enabled = False

            chkBoxName.Checked = GetBoolFromReg(REG_KEY_DEF_SAVE_BOXNAME, True, fError)
            If fError Then fNoProblems = False

            chkHostName.Checked = GetBoolFromReg(REG_KEY_DEF_SAVE_HOSTNAME, True, fError)
            If fError Then fNoProblems = False

            chkSetup.Checked = GetBoolFromReg(REG_KEY_DEF_SAVE_SETUP, True, fError)
            If fError Then fNoProblems = False

            Return fNoProblems
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            'not used currently
            chkDNS.Visible = False
            chkSecurity.Visible = False
        End Try

    End Function

    Private Function SaveFormSettings() As Boolean
        Try
            Me.Cursor = Cursors.WaitCursor

            ' An exception here skips the remaining writes, but values already written stay saved.
            SaveBoolToReg(REG_KEY_DEF_SAVE_BOXNAME, chkBoxName.Checked)
            SaveBoolToReg(REG_KEY_DEF_SAVE_HOSTNAME, chkHostName.Checked)
            SaveBoolToReg(REG_KEY_DEF_SAVE_SETUP, chkSetup.Checked)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Restores the cursor whether or not the writes succeeded.
            Me.Cursor = Cursors.Default
        End Try

    End Function

End Class
