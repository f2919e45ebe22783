' Data carriers for parsed syslog messages: clsSyslog fills a clsSyslogMsg field by field and
' wraps it in a SyslogEventArgs for its SyslogPresent event. clsSyslogMsg starts with empty
' strings, zeros and Date.MinValue, so fields a message never set read as those defaults, and
' ShortCapID gives a shortened CapID for display.
Option Explicit On


Namespace Syslog
''' <summary>
''' Carries one clsSyslogMsg to SyslogPresent handlers; handlers can read it through the SyslogMsg
''' property.
''' </summary>
Friend Class SyslogEventArgs
    Inherits EventArgs

    'syslog event args
    Private _SyslogMsg As CAPDebugger.Syslog.clsSyslogMsg
    '
    Public Sub New(ByVal MyItem As CAPDebugger.Syslog.clsSyslogMsg)
        '
        Try
            _SyslogMsg = MyItem

        Catch ex As Exception
            ErrorLog.WriteException(ex)

        End Try
        '
    End Sub

    Public Property SyslogMsg() As CAPDebugger.Syslog.clsSyslogMsg
        Get
            Return _SyslogMsg
        End Get
        Set(value As CAPDebugger.Syslog.clsSyslogMsg)
            _SyslogMsg = value
        End Set
    End Property

End Class

''' <summary>
''' Plain value holder with no validation, so ranges such as Facility 0 to 31 and Severity 0 to 7
''' hold only as the parser sets them.
''' </summary>
Friend Class clsSyslogMsg

    ''' <summary>
    ''' Longest CapID that ShortCapID returns unchanged.
    ''' </summary>
    Private Const MAX_CAP_ID_DISPLAY As Integer = 15
    ''' <summary>
    ''' Local time the datagram was received, as opposed to _TimeValue, which is parsed from the
    ''' sender's timestamp using the receive year.
    ''' </summary>
    Private _RecDateTime As DateTime
    Private _RawMessage As String
    Private _Facility As Integer
    Private _Severity As Integer
    ''' <summary>
    ''' The sender's 15-character timestamp text exactly as received.
    ''' </summary>
    Private _TimeStamp As String
    Private _TimeValue As Date
    Private _Hostname As String
    Private _SourceIP As String
    Private _Tag As String
    ''' <summary>
    ''' Stays empty, and _MessageID stays 0, for messages whose tag is not in the tag filter.
    ''' </summary>
    Private _CapID As String
    Private _MessageID As Integer
    Private _MessageText As String


    Public Sub New()
        Me.RecDateTime = Date.MinValue
        Me.RawMessage = ""
        Me.Facility = 0
        Me.Severity = 0
        Me.TimeStamp = ""
        Me.TimeValue = Date.MinValue
        Me.Hostname = ""
        Me.SourceIP = ""
        Me.Tag = ""
        Me.CapID = ""
        Me.MessageID = 0
        Me.MessageText = ""

    End Sub

    Public Property RecDateTime As DateTime
        Get
            Return _RecDateTime
        End Get
        Set(value As DateTime)
            _RecDateTime = value
        End Set
    End Property

    Public Property RawMessage As String
        Get
            Return _RawMessage
        End Get
        Set(value As String)
            _RawMessage = value
        End Set
    End Property

    Public Property Facility As Integer
        Get
            Return _Facility
        End Get
        Set(value As Integer)
            _Facility = value
        End Set
    End Property

    Public Property Severity As Integer
        Get
            Return _Severity
        End Get
        Set(value As Integer)
            _Severity = value
        End Set
    End Property

    Public Property TimeStamp As String
        Get
            Return _TimeStamp
        End Get
        Set(value As String)
            _TimeStamp = value
        End Set
    End Property

    Public Property TimeValue As Date
        Get
            Return _TimeValue
        End Get
        Set(value As Date)
            _TimeValue = value
        End Set
    End Property

    Public Property Hostname As String
        Get
            Return _Hostname
        End Get
        Set(value As String)
            _Hostname = value
        End Set
    End Property

    Public Property SourceIP As String
        Get
            Return _SourceIP
        End Get
        Set(value As String)
            _SourceIP = value
        End Set
    End Property

    Public Property Tag As String
        Get
            Return _Tag
        End Get
        Set(value As String)
            _Tag = value
        End Set
    End Property

    Public Property CapID As String
        Get
            Return _CapID
        End Get
        Set(value As String)
            _CapID = value
        End Set
    End Property

    Public Property MessageID As Integer
        Get
            Return _MessageID
        End Get
        Set(value As Integer)
            _MessageID = value
        End Set
    End Property

    Public Property MessageText As String
        Get
            Return _MessageText
        End Get
        Set(value As String)
            _MessageText = value
        End Set
    End Property

    ''' <summary>
    ''' IDs longer than 15 characters become the first 6, "...", and the last 6, so a 20-character
    ''' ID shrinks to 15 characters; shorter IDs and Nothing are returned unchanged.
    ''' </summary>
    Public Function ShortCapID() As String
        '
        Try
            Dim ShortID As String = Me._CapID
            '
            If Len(Me._CapID) > MAX_CAP_ID_DISPLAY Then
                Dim charCount As Integer = 6
                ShortID = Left(Me._CapID, charCount) & "..." & Right(Me._CapID, charCount)
            End If
            '
            Return ShortID
            '
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return Me._CapID
            '
        End Try

    End Function

End Class
End Namespace
