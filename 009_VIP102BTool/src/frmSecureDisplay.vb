' Shows five on/off options read from the registry as check boxes, lets the user edit them, and
' writes them back when OK is pressed. On load, InitializeFormSettings reads each value with its
' fallback, sets the enabled state of the four dependent boxes from the main box, and then clears
' the change flag. Every check box change sets m_InfoChanged, and SaveFormSettings writes only
' when that flag is set, then asks the main form to refresh. Exceptions in the handlers are
' written to Trace instead of being raised.
Option Strict On
Option Explicit On

Friend Class frmSecureDisplay

    ''' <summary>
    ''' Gates both the registry writes and the main form refresh; it is cleared after loading so
    ''' that filling the boxes does not count as an edit.
    ''' </summary>
    Private m_InfoChanged As Boolean

    Private Sub frmSecureDisplay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Icon = My.Resources.ShieldIcon
            ' False means at least one value fell back to its default or a read threw; the form
            ' still opens with whatever was filled in.
            If Not InitializeFormSettings() Then
                MsgBox("Errors occurred and the current settings may be incorrectly displayed.", _
                            MsgBoxStyle.Exclamation, "Settings Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

#Region "Control Handlers"
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Only changes the boxes on screen; nothing is stored until OK, and the change flag is set
    ''' only if some box actually changes value.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            chkDisplayMain.Checked = True
            chkSummary.Checked = True
            chkRequired.Checked = False
            chkUnchangeable.Checked = False
            chkIndeterminate.Checked = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' On failure the dialog stays open, so the user can retry or cancel.
            If SaveFormSettings() Then
                Close()
            Else
                MsgBox("Error occurred and the settings could not be completely saved.", MsgBoxStyle.Exclamation, "Settings Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Besides marking a change, this enables or disables the four dependent boxes to follow the
    ''' main box.
    ''' </summary>
    Private Sub chkDisplayMain_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisplayMain.CheckedChanged
        Try
            m_InfoChanged = True
            SetupStatesForMain()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub HandleItemChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSummary.CheckedChanged, _
                                                chkRequired.CheckedChanged, _
                                                chkUnchangeable.CheckedChanged, _
                                                chkIndeterminate.CheckedChanged
        m_InfoChanged = True
    End Sub
#End Region

#Region "Helper Methods"
    Private Function InitializeFormSettings() As Boolean
        Dim bDefault As Boolean
        Try
            ' Starts True, and any read whose bDefault shows the fallback was used turns it False,
            ' but reading continues so all five boxes still get filled.
            InitializeFormSettings = True

            chkDisplayMain.Checked = GetBoolFromReg(REG_KEY_COMM_STATUS, REG_DEF_COMM_STATUS, bDefault)
            If bDefault Then InitializeFormSettings = False

            chkSummary.Checked = GetBoolFromReg(REG_KEY_COMM_SUMMARY, REG_DEF_COMM_SUMMARY, bDefault)
            If bDefault Then InitializeFormSettings = False

            chkRequired.Checked = GetBoolFromReg(REG_KEY_COMM_REQUIRED, REG_DEF_COMM_REQUIRED, bDefault)
            If bDefault Then InitializeFormSettings = False

            chkUnchangeable.Checked = GetBoolFromReg(REG_KEY_COMM_IGNORE_UNCHANGE, REG_DEF_COMM_IGNORE_UNCHANGE, bDefault)
            If bDefault Then InitializeFormSettings = False

            chkIndeterminate.Checked = GetBoolFromReg(REG_KEY_COMM_IGNORE_INDETER, REG_DEF_COMM_IGNORE_INDETER, bDefault)
            If bDefault Then InitializeFormSettings = False

        Catch ex As Exception
            InitializeFormSettings = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs even after an exception, so the enabled states match the main box and the flag
            ' set by the CheckedChanged events above is cleared.
            SetupStatesForMain()
            m_InfoChanged = False
        End Try
    End Function

    Private Function SaveFormSettings() As Boolean
        Dim bRefresh As Boolean

        Try
            SaveFormSettings = True
            Cursor = Cursors.WaitCursor

            ' With no edits nothing is written and the result stays True, so OK right after
            ' opening simply closes.
            If m_InfoChanged Then
                bRefresh = True

                ' Each write is tried even if an earlier one failed; any single failure makes the
                ' result False.
                If Not SaveBoolToReg(REG_KEY_COMM_STATUS, chkDisplayMain.Checked) Then
                    SaveFormSettings = False
                End If

                If Not SaveBoolToReg(REG_KEY_COMM_SUMMARY, chkSummary.Checked) Then
                    SaveFormSettings = False
                End If

                If Not SaveBoolToReg(REG_KEY_COMM_REQUIRED, chkRequired.Checked) Then
                    SaveFormSettings = False
                End If

                If Not SaveBoolToReg(REG_KEY_COMM_IGNORE_UNCHANGE, chkUnchangeable.Checked) Then
                    SaveFormSettings = False
                End If

                If Not SaveBoolToReg(REG_KEY_COMM_IGNORE_INDETER, chkIndeterminate.Checked) Then
                    SaveFormSettings = False
                End If
            End If

        Catch ex As Exception
            SaveFormSettings = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' bRefresh is set before the writes, so the main form refreshes even when a write
            ' failed or threw.
            If bRefresh Then
                frmMaine.DefInstance.RefreshSecureComm()
            End If
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Dependent boxes are disabled while the main box is unchecked, but their checked values are
    ''' kept and still saved.
    ''' </summary>
    Private Sub SetupStatesForMain()
        Try
            Dim bState As Boolean = chkDisplayMain.Checked

            chkSummary.Enabled = bState
            chkRequired.Enabled = bState
            chkUnchangeable.Enabled = bState
            chkIndeterminate.Enabled = bState
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region

End Class
