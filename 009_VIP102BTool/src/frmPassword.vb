' Shows a password dialog in one of two modes: the main tool password, or an extra password for
' devices that failed password checks. The caller sets ShowAsMain, SingleDevice, NumBadPasswd and
' RememberFlag before showing the form, because Load reads them to pick the checkboxes and
' message. On OK the password goes to PASS_TRACK: UpdateToolPassword in main mode, AddExtraPasswd
' otherwise. After the dialog closes, the caller reads WasEntered and EnteredPasswd, which are set
' only when PASS_TRACK accepted the password.
Option Strict On
Option Explicit On

Friend Class frmPassword
    Inherits Form

    ''' <summary>
    ''' Load and Cancel both reset these two fields, so a closed dialog reports an entry only after
    ''' a successful OK.
    ''' </summary>
    Private m_EnteredPasswd As String = ""
    Private m_WasEntered As Boolean = False

    ''' <summary>
    ''' Load reads these only once, so changing them after the form is shown has no effect on its
    ''' layout or message.
    ''' </summary>
    Public Property ShowAsMain As Boolean = True
    Public Property NumBadPasswd As Integer = 0
    Public Property SingleDevice As Boolean = False

    Public Property RememberFlag As Boolean = True

    Private Sub frmPassword_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            m_EnteredPasswd = ""
            m_WasEntered = False
            Me.Icon = My.Resources.BoxGray
            ' Typed input is capped at eight characters.
            Me.txtPassword.MaxLength = 8
            Me.lblMsg.ForeColor = WORK_COLOR


            If (Me.ShowAsMain) Then
                ' Showing as Main Password
                Me.chkDefault.Visible = True
                Me.chkDefault.Enabled = True
                Me.chkDefault.Checked = False
                Me.chkRemember.Visible = True
                Me.chkRemember.Enabled = True
                Me.chkRemember.Checked = Me.RememberFlag
                Me.lblMsg.Text = "Please enter the main password that should be used for device access."
            Else
                ' Showing as additional password required or changed
                Me.chkDefault.Checked = False
                Me.chkRemember.Checked = False
                Me.chkRemember.Visible = False
                Me.chkRemember.Enabled = False

                ' The default choice is hidden when no main password exists or the extra passwords
                ' already hold the default, so the same default cannot be added twice.
                If (Len(PASS_TRACK.MainPasswd) = 0) Then
                    Me.chkDefault.Visible = False
                    Me.chkDefault.Enabled = False
                ElseIf (PASS_TRACK.ExtraPasswdContainsDefault()) Then
                    Me.chkDefault.Visible = False
                    Me.chkDefault.Enabled = False
                Else
                    ' Centres the checkbox in GroupBox1; for example, a box 300 wide and a
                    ' checkbox 120 wide give Left = 90.
                    Me.chkDefault.Left = (Me.GroupBox1.Width - Me.chkDefault.Width) \ 2
                    Me.chkDefault.Visible = True
                    Me.chkDefault.Enabled = True
                End If

                Dim Msg As String
                Dim NumBP As Integer
                ' A single device overrides NumBadPasswd, and NumBP = 1 makes the closing sentence
                ' singular.
                If (Me.SingleDevice) Then
                    NumBP = 1
                    Msg = "The selected device cannot be accessed due to password restrictions.  "
                Else
                    NumBP = Me.NumBadPasswd
                    ' For example, NumBP = 3 gives "There are 3 devices that cannot be
                    ' accessed..." and the plural ending; 0 gives the vaguer "Devices exist".
                    If (NumBP = 0) Then
                        Msg = "Devices exist "
                    ElseIf (NumBP = 1) Then
                        Msg = "There is 1 device "
                    Else
                        Msg = "There are " & CStr(NumBP) & " devices "
                    End If
                    Msg &= "that cannot be accessed due to password restrictions.  "
                End If

                Msg &= "Please enter the additional password required to access "
                If (NumBP = 1) Then
                    Msg &= "this device or change its password as necessary."
                Else
                    Msg &= "these devices or change their passwords as necessary."
                End If
                Me.lblMsg.Text = Msg
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even when setup throws, so a failed load never leaves a stale password behind.
            m_EnteredPasswd = ""
            m_WasEntered = False
        End Try
    End Sub

    Public ReadOnly Property EnteredPasswd As String
        Get
            Return m_EnteredPasswd
        End Get
    End Property

    Public ReadOnly Property WasEntered As Boolean
        Get
            Return m_WasEntered
        End Get
    End Property

    ''' <summary>
    ''' Checking the default choice empties and disables the text box, so cmdOK_Click sends an empty
    ''' string; unchecking it brings back Remember only in main mode.
    ''' </summary>
    Private Sub chkDefault_CheckedChanged(sender As Object, e As EventArgs) Handles chkDefault.CheckedChanged
        Try
            If (Me.chkDefault.Checked) Then
                Me.txtPassword.Text = ""
                Me.txtPassword.Enabled = False
                Me.chkRemember.Enabled = False
                Me.chkRemember.Visible = False
            Else
                Me.txtPassword.Enabled = True
                Me.chkRemember.Enabled = Me.ShowAsMain
                Me.chkRemember.Visible = Me.ShowAsMain
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            ' Cancelling leaves WasEntered False, which the caller can tell apart from a
            ' successful entry.
            m_EnteredPasswd = ""
            m_WasEntered = False
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim Msg As String = ""
        Dim Passwd As String = ""
        Try
            Dim OkToProceed As Boolean = False
            Dim PasswordOK As Boolean = True
            ' With the default checked, Passwd stays "" and the empty-password check is skipped,
            ' so the empty string is what is passed on for the default choice.
            If (Not Me.chkDefault.Checked) Then
                Passwd = Me.txtPassword.Text
                If (Len(Passwd) = 0) Then
                    PasswordOK = False
                    Msg = "A valid password must be entered."
                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Password")
                End If
            End If

            If (PasswordOK) Then
                If Me.ShowAsMain Then
                    ' Only main mode passes the Remember state; extra passwords ignore
                    ' chkRemember.
                    If PASS_TRACK.UpdateToolPassword(Passwd, Me.chkRemember.Checked) Then
                        OkToProceed = True
                    End If
                Else
                    If PASS_TRACK.AddExtraPasswd(Passwd) Then
                        OkToProceed = True
                    End If
                End If

                ' The form closes only on success; after a rejection it stays open so the user can
                ' try again.
                If (OkToProceed) Then
                    m_EnteredPasswd = Passwd
                    m_WasEntered = True
                    Me.Close()
                Else
                    If (Me.ShowAsMain) Then
                        Msg = "The main password could not be set at this time."
                    Else
                        Msg = "Errors occurred and the password entered could not be processed."
                    End If
                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Password Error")
                End If
            End If

        Catch ex As Exception
            ' Exceptions are only traced, and the form stays open with the fields unchanged.
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
