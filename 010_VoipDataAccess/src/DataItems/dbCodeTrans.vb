Option Explicit On
Option Strict On
Option Infer Off

Namespace DataItems


    ''' <summary>
    ''' Maps a DialCode to a Destination for one MacNum. All fields start as "" and are not checked.
    ''' </summary>
    Public Class dbCodeTrans

        Private _MacNum As String = ""
        Private _DialCode As String = ""
        Private _Destination As String = ""

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal Value As String)
                ' The setter stores Value as given, so assigning Nothing makes the getter return
                ' Nothing rather than the initial empty string.
                _MacNum = Value
            End Set
        End Property

        Public Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal Value As String)
                ' No trimming or case change happens here, so the value read back is exactly the
                ' text assigned, spacing and case included.
                _DialCode = Value
            End Set
        End Property

        Public Property Destination() As String
            Get
                Return _Destination
            End Get
            Set(ByVal Value As String)
                ' Each setter works on its own, so an instance can hold a DialCode with an empty
                ' Destination.
                _Destination = Value
            End Set
        End Property

    End Class
End Namespace
