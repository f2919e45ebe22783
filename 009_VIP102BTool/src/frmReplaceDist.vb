' Shows a step list filled from GetReplaceStepStrings and closes through either button, with the
' Canceled property telling the caller which one was used: Cancel sets the flag, Continue leaves
' it False.
Imports StepListControl
Friend Class frmReplaceDist

    Private m_Canceled As Boolean = False
    Private Sub frmReplaceDist_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.lblMsg.ForeColor = WORK_COLOR

            Dim theList As List(Of String) = GetReplaceStepStrings()

            Me.StepList1.SetupControl(theList, StepListControl.StepList.LoadToEnum.SecondStr)

            Me.Icon = My.Resources.BoxGray

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even when setup throws, so each load starts with Canceled False.
            m_Canceled = False
        End Try
    End Sub
    Public ReadOnly Property Canceled() As Boolean
        Get
            Return m_Canceled
        End Get
    End Property

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            m_Canceled = True
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdContinue_Click(sender As Object, e As EventArgs) Handles cmdContinue.Click
        Try
            ' Leaves m_Canceled False, so the caller sees Continue as not canceled.
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
