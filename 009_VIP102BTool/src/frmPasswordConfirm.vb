''' <summary>
''' Collects a non-empty password from the user and returns it through EnteredPasswd with a
''' DialogResult. Before showing the form, the caller may set MaxLength, MessageTitle and
''' MessageString; Load applies each one only if it is positive or non-blank. OK stores the typed
''' text and sets DialogResult to OK, while Cancel clears the stored text and sets it to Cancel.
''' </summary>
Friend Class frmPasswordConfirm

#Region " Form Load Events "

    Private m_EnteredPasswd As String = String.Empty
    Public Property MaxLength() As Int32 = 0
    Public Property MessageTitle() As String = String.Empty
    Public Property MessageString() As String = String.Empty

    Private Sub frmPasswordConfirm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Load any data needed.
        Try
            Me.Icon = My.Resources.BoxGray
            Me.lblMsg.ForeColor = WORK_COLOR
            ' The default of zero leaves the text box's own limit in place.
            If (Me.MaxLength > 0) Then Me.txtPassword.MaxLength = Me.MaxLength
            If Not String.IsNullOrWhiteSpace(Me.MessageTitle) Then Me.Text = Me.MessageTitle
            If Not String.IsNullOrWhiteSpace(Me.MessageString) Then Me.lblMsg.Text = Me.MessageString

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Public ReadOnly Property EnteredPasswd() As String
        Get
            Return Me.m_EnteredPasswd
        End Get
    End Property

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try

            ' After Cancel, EnteredPasswd reads as empty.
            Me.m_EnteredPasswd = String.Empty
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim bhs_Passwd As String = ""

        Try
            bhs_Passwd = txtPassword.Text()
            ' Only fully empty input is rejected, so a password of spaces passes. On rejection
            ' DialogResult stays unset and focus returns to the box.
            If (bhs_Passwd.Length = 0) Then
                MsgBox("Please enter a valid password.", vbExclamation, "Password Required")
                Me.txtPassword.Focus()
            Else
                Me.m_EnteredPasswd = bhs_Passwd
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
