' Holds a lightweight subset of dbBox: MAC, IP, name, device type and the replaced flag.
Namespace DataItems
Public Class dbBoxBasic
    Public Property MacNum As String = ""
    Public Property IPAddr As String = ""
    Public Property BoxName As String = ""
    Public Property DevType As Integer = 0
    Public Property WasReplaced As Boolean = False

    ''' <summary>
    ''' Uses the same display fallback as dbBox, showing the name, or the MAC when the name is
    ''' blank.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            If String.IsNullOrWhiteSpace(_BoxName) Then
                Return _MacNum
            Else
                Return _BoxName
            End If
        Catch ex As Exception
            Return _MacNum
        End Try
    End Function
End Class 'dbBoxBasic
End Namespace
