' Holds one row of admin settings: a MacNum string with an integer ringback timeout and codec
' type. Each property is a plain get and set over its own private field, with no checks.
Namespace DataItems

    ''' <summary>
    ''' DataItems class to store data from admin properties table
    ''' </summary>
    Public Class dbAdminProps
        ''' <summary>
        ''' Starts the string empty and both integers at zero, so a new instance never returns
        ''' Nothing before data is loaded.
        ''' </summary>
        Public Sub New()
            Me.MacNum = ""
            Me.RingbackTimeout = 0
            Me.CodecType = 0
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

        Public Property RingbackTimeout() As Integer
            Get
                Return _RingbackTimeout
            End Get
            Set(ByVal Value As Integer)
                _RingbackTimeout = Value
            End Set
        End Property
        Private _RingbackTimeout As Integer

        Public Property CodecType() As Integer
            Get
                Return _CodecType
            End Get
            Set(ByVal Value As Integer)
                _CodecType = Value
            End Set
        End Property
        Private _CodecType As Integer

    End Class

End Namespace
