' Holds free-text comments for one MAC number. Both fields start as empty strings, so reading them
' before assignment never gives Nothing.
Option Explicit On
Option Strict On
Option Infer Off

Namespace DataItems


    Public Class dbComments

        Private _MacNum As String = ""
        Private _Comments As String = ""

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal Value As String)
                _MacNum = Value
            End Set
        End Property

        Public Property Comments() As String
            Get
                Return _Comments
            End Get
            Set(ByVal Value As String)
                _Comments = Value
            End Set
        End Property

        Sub New()

        End Sub

    End Class
End Namespace
