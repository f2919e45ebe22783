' Holds one named choice of an enumeration as plain properties with empty or zero defaults. The
' properties are the set it belongs to, its position in that set, the display text and the integer
' value.
Namespace DataItemsLSS
Public Class dbParamEnum
    Private _EnumSet As Integer = 0
    Public Property EnumSet() As Integer
        Get
            Return _EnumSet
        End Get
        Set(ByVal value As Integer)
            _EnumSet = value
        End Set
    End Property

    ''' <summary>
    ''' Index and value are separate, so an entry at EnumIndex 2 may carry any EnumValue, such as
    ''' 10.
    ''' </summary>
    Private _EnumIndex As Integer = 0
    Public Property EnumIndex() As Integer
        Get
            Return _EnumIndex
        End Get
        Set(ByVal value As Integer)
            _EnumIndex = value
        End Set
    End Property
    Private _EnumText As String = ""
    Public Property EnumText() As String
        Get
            Return _EnumText
        End Get
        Set(ByVal value As String)
            _EnumText = value
        End Set
    End Property
    Private _EnumValue As Integer = 0
    Public Property EnumValue() As Integer
        Get
            Return _EnumValue
        End Get
        Set(ByVal value As Integer)
            _EnumValue = value
        End Set
    End Property
End Class
End Namespace
