' Plain data holder for a miscellaneous dial-code item, keyed by MAC number, item index and item
' type, with a dial code and description attached. It has no behaviour beyond field access, and
' every string field starts as an empty string rather than Nothing.
Option Explicit On
Option Strict On
Option Infer Off

Namespace DataItems


    Public Class dbCodeMisc


        Private _MacNum As String = ""
        ''' <summary>
        ''' Index and type both default to 0 when the parameterless constructor is used.
        ''' </summary>
        Private _ItemIndex As Integer = 0
        Private _ItemType As Integer = 0
        Private _DialCode As String = ""
        Private _Description As String = ""

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal Value As String)
                _MacNum = Value
            End Set
        End Property

        Public Property ItemIndex() As Integer
            Get
                Return _ItemIndex
            End Get
            Set(ByVal Value As Integer)
                _ItemIndex = Value
            End Set
        End Property

        Public Property ItemType() As Integer
            Get
                Return _ItemType
            End Get
            Set(ByVal Value As Integer)
                _ItemType = Value
            End Set
        End Property

        Public Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal Value As String)
                _DialCode = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

        Sub New()

        End Sub

        ''' <summary>
        ''' Sets only the three key fields. DialCode and Description stay empty strings until they
        ''' are assigned.
        ''' </summary>
        Sub New(ByVal Mac As String, ByVal Index As Integer, ByVal TypeVal As Integer)
            _MacNum = Mac
            _ItemIndex = Index
            _ItemType = TypeVal

        End Sub


    End Class
End Namespace
