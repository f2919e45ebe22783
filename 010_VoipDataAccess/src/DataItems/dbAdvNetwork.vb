' Holds one row of advanced network settings: a MacNum string, a multicast control method string,
' and two flags for multicast and subnet ARPs. Each property reads and writes its own private
' field with no checks or conversion.
Namespace DataItems

    ''' <summary>
    ''' DataItems class to store data from advanced network table
    ''' </summary>
    Public Class dbAdvNetwork
        ''' <summary>
        ''' Starts both strings empty and both flags False, so callers can read a new instance
        ''' before any data is loaded without checking the strings for Nothing.
        ''' </summary>
        Public Sub New()
            Me.MacNum = ""
            Me.MultiCtlMethod = ""
            Me.MulticastArps = False
            Me.SubnetArps = False
        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal Value As String)
                _MacNum = Value
            End Set
        End Property
        Private _MacNum As String

        Public Property MultiCtlMethod() As String
            Get
                Return _MultiCtlMethod
            End Get
            Set(ByVal Value As String)
                _MultiCtlMethod = Value
            End Set
        End Property
        Private _MultiCtlMethod As String

        Public Property MulticastArps() As Boolean
            Get
                Return _MulticastArps
            End Get
            Set(ByVal Value As Boolean)
                _MulticastArps = Value
            End Set
        End Property
        Private _MulticastArps As Boolean

        Public Property SubnetArps() As Boolean
            Get
                Return _SubnetArps
            End Get
            Set(ByVal Value As Boolean)
                _SubnetArps = Value
            End Set
        End Property
        Private _SubnetArps As Boolean

    End Class

End Namespace
