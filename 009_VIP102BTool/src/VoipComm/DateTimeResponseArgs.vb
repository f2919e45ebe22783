' Event arguments for a date/time reply, holding MAC and call identifiers, an error flag that
' starts at OK_FLAG, and the received date.
Namespace VoipComm
Friend Class DateTimeResponseArgs : Inherits System.EventArgs

    Public Const OK_FLAG As Integer = 0

    Public Property MacNum As String

    Public Property CallID As String

    Public Property ErrorFlag As Integer

    Public Property CurrDateTime As Date

    Public ReadOnly Property HasDateTime As Boolean
        Get
            ' Nothing here means Date's default value (midnight, 1 January 0001), so an unassigned
            ' CurrDateTime counts as no date.
            If CurrDateTime = Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Sub New()

        MacNum = ""
        CallID = ""
        ErrorFlag = OK_FLAG

    End Sub

End Class
End Namespace
