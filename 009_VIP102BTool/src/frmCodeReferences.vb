''' <summary>
''' Asked when a dial code that other devices reference (code mappings) is changed. The caller sets
''' OldCode and NewCode, shows the dialog and reads Result: ModifyCodes moves the references to the
''' new code, ClearCodes clears them, KeepCodes leaves them, and CancelCodeChange (also the result
''' of closing the window) abandons the change.
''' </summary>
Friend Class frmCodeReferences

    Public Enum ReferenceResult As Integer
        CancelCodeChange
        ModifyCodes
        ClearCodes
        KeepCodes
    End Enum

    Public Property OldCode As String = ""
    Public Property NewCode As String = ""
    Public Property Result As ReferenceResult = ReferenceResult.CancelCodeChange

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmCodeReferences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            Me.Result = ReferenceResult.CancelCodeChange

            lblMsg.Text = "Other devices refer to the dial code '" & Me.OldCode & "'.  What should happen to these references " & _
                          "when the dial code is changed to '" & Me.NewCode & "'?"
            rbModify.Text = "Change the references to '" & Me.NewCode & "'"
            ' An empty new code means the code is being removed, so the references can only be
            ' cleared or kept.
            If String.IsNullOrEmpty(Me.NewCode) Then
                rbModify.Enabled = False
                rbClear.Checked = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If rbModify.Checked Then
                Me.Result = ReferenceResult.ModifyCodes
            ElseIf rbClear.Checked Then
                Me.Result = ReferenceResult.ClearCodes
            Else
                Me.Result = ReferenceResult.KeepCodes
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Result = ReferenceResult.CancelCodeChange
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
