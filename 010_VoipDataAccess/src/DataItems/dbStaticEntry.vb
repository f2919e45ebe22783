' Holds one static entry as five read/write values: a MAC string, a dial code, IP address text, a
' channel and a device type. It only stores and returns them.
Imports Nortavio.Common
Namespace DataItems

    Public Class dbStaticEntry
        ''' <summary>
        ''' The string fields start empty rather than Nothing, so their getters return an empty
        ''' string until a caller assigns Nothing.
        ''' </summary>
        Private _MacNum As String = ""
        Private _DialCode As String = ""
        Private _IPAddr As String = ""
        Private _Channel As Integer = 0
        Private _DevType As Integer = 0

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                ' Setters store the value exactly as given, with no trimming, format or null
                ' check, so callers must validate addresses and codes themselves.
                _MacNum = value
            End Set
        End Property
        Public Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal value As String)
                _DialCode = value
            End Set
        End Property
        Public Property IPAddr() As String
            Get
                Return _IPAddr
            End Get
            Set(ByVal value As String)
                _IPAddr = value
            End Set
        End Property
        Public Property Channel() As Integer
            Get
                ' An unassigned entry reports 0 here and in DevType, so it cannot be told apart
                ' from an explicitly set 0.
                Return _Channel
            End Get
            Set(ByVal value As Integer)
                _Channel = value
            End Set
        End Property

        Public Property DevType() As Integer
            Get
                Return _DevType
            End Get
            Set(ByVal value As Integer)
                _DevType = value
            End Set
        End Property
    End Class

End Namespace
