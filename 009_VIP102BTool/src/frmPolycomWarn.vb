''' <summary>
''' Warns that saving new paging groups creates dial code conflicts, and lists those groups. The
''' dialog returns Yes to save anyway and No to go back.
''' </summary>
Friend Class frmPolycomWarn

    Private m_BadGroupNames As List(Of String) = Nothing

    ''' <summary>
    ''' The names of the new groups whose numbers conflict with existing dial codes.
    ''' </summary>
    Public Property BadGroupNames As List(Of String)
        Get
            Return m_BadGroupNames
        End Get
        Set(ByVal value As List(Of String))
            m_BadGroupNames = value
        End Set
    End Property

    Private Sub frmPolycomWarn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            lblMsg.ForeColor = FAIL_COLOR
            lstGroups.Items.Clear()
            If m_BadGroupNames IsNot Nothing Then
                For Each GroupName As String In m_BadGroupNames
                    lstGroups.Items.Add(GroupName)
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
