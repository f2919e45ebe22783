' Extends dbLSSResource with five more settings: two integer modes, a GroupID kept as text, a
' MimicKey number and a flag. Each defaults to zero, empty or False.
Namespace DataItemsLSS
Public Class dbZoneAnnunciator
    Inherits dbLSSResource

    ''' <summary>
    ''' Mode and ProgMode are distinct fields, and setting one does not change the other.
    ''' </summary>
    Private _Mode As Integer = 0
    Public Property Mode() As Integer
        Get
            Return _Mode
        End Get
        Set(ByVal value As Integer)
            _Mode = value
        End Set
    End Property
    Private _GroupID As String = ""
    Public Property GroupID() As String
        Get
            Return _GroupID
        End Get
        Set(ByVal value As String)
            _GroupID = value
        End Set
    End Property
    Private _MimicKey As Integer = 0
    Public Property MimicKey() As Integer
        Get
            Return _MimicKey
        End Get
        Set(ByVal value As Integer)
            _MimicKey = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False, and no code in this class reads it, so its effect depends entirely on
    ''' callers.
    ''' </summary>
    Private _SilenceAudibleOnly As Boolean = False
    Public Property SilenceAudibleOnly() As Boolean
        Get
            Return _SilenceAudibleOnly
        End Get
        Set(ByVal value As Boolean)
            _SilenceAudibleOnly = value
        End Set
    End Property
    Private _ProgMode As Integer = 0
    Public Property ProgMode() As Integer
        Get
            Return _ProgMode
        End Get
        Set(ByVal value As Integer)
            _ProgMode = value
        End Set
    End Property
End Class
End Namespace
