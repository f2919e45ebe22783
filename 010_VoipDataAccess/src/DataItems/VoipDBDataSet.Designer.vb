Option Strict Off
Option Explicit On

Namespace DataItems
    Public Class dbFlashGroup

        Private _MacNum As String = ""
        Private _GroupID As String = ""
        Private _FlashState As Boolean = False

#Region "Constructor"
        Public Sub New()

        End Sub

#End Region

#Region "Properties"

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property GroupID() As String
            Get
                Return _GroupID
            End Get
            Set(ByVal value As String)
                _GroupID = value
            End Set
        End Property
        Public Property FlashState() As Boolean
            Get
                Return _FlashState
            End Get
            Set(ByVal value As Boolean)
                _FlashState = value
            End Set
        End Property


#End Region

    End Class

    Public Class dbGroup

        Private _MacNum As String = ""
        Private _GroupID As String = ""
        Private _GroupName As String = ""
        Private _Priority As Integer = 0
        Private _MulticastAddr As String = ""
        Private _MulticastPort As Integer = 0
        Private _ScopeID As Integer = 0

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property GroupID() As String
            Get
                Return _GroupID
            End Get
            Set(ByVal value As String)
                _GroupID = value
            End Set
        End Property
        Public Property GroupName() As String
            Get
                Return _GroupName
            End Get
            Set(ByVal value As String)
                _GroupName = value
            End Set
        End Property
        Public Property Priority() As Integer
            Get
                Return _Priority
            End Get
            Set(ByVal value As Integer)
                _Priority = value
            End Set
        End Property
        Public Property MulticastAddr() As String
            Get
                Return _MulticastAddr
            End Get
            Set(ByVal value As String)
                _MulticastAddr = value
            End Set
        End Property
        Public Property MulticastPort() As Integer
            Get
                Return _MulticastPort
            End Get
            Set(ByVal value As Integer)
                _MulticastPort = value
            End Set
        End Property
        Public Property ScopeID() As Integer
            Get
                Return _ScopeID
            End Get
            Set(ByVal value As Integer)
                _ScopeID = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Dim strDesc As String = ""

            Try
                strDesc = _GroupID
                If _GroupName.Length > 0 Then
                    strDesc += " - " + _GroupName
                End If

                Return strDesc
            Catch ex As Exception
                Return strDesc
            End Try
        End Function
    End Class

    Public Class dbGroupDTMF

        Private _MacNum As String = ""
        Private _Channel As Integer = 0
        Private _GroupID As String = ""
        Private _AutoDTMF As String = ""
        Private _AutoSIP As String = ""

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property Channel() As Integer
            Get
                Return _Channel
            End Get
            Set(ByVal value As Integer)
                _Channel = value
            End Set
        End Property
        Public Property GroupID() As String
            Get
                Return _GroupID
            End Get
            Set(ByVal value As String)
                _GroupID = value
            End Set
        End Property
        Public Property AutoDTMF() As String
            Get
                Return _AutoDTMF
            End Get
            Set(ByVal value As String)
                _AutoDTMF = value
            End Set
        End Property
        Public Property AutoSIP() As String
            Get
                Return _AutoSIP
            End Get
            Set(ByVal value As String)
                _AutoSIP = value
            End Set
        End Property

    End Class

    Public Class dbGroupSelect

        Private _MacNum As String = ""
        Private _BaseIndex As Integer = 0
        Private _InputNum As Integer = 0
        Private _GroupID As String = ""

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property BaseIndex() As Integer
            Get
                Return _BaseIndex
            End Get
            Set(ByVal value As Integer)
                _BaseIndex = value
            End Set
        End Property
        Public Property InputNum() As Integer
            Get
                Return _InputNum
            End Get
            Set(ByVal value As Integer)
                _InputNum = value
            End Set
        End Property
        Public Property GroupID() As String
            Get
                Return _GroupID
            End Get
            Set(ByVal value As String)
                _GroupID = value
            End Set
        End Property

    End Class

    Public Class dbHuntGroup
        Implements ICloneable

        Private _MacNum As String = ""
        Private _ItemIndex As Integer = 0
        Private _ItemMode As Integer = 0
        Private _DialCode As String = ""
        Private _HuntOrder As Integer = 0

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property ItemIndex() As Integer
            Get
                Return _ItemIndex
            End Get
            Set(ByVal value As Integer)
                _ItemIndex = value
            End Set
        End Property
        Public Property ItemMode() As Integer
            Get
                Return _ItemMode
            End Get
            Set(ByVal value As Integer)
                _ItemMode = value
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
        Public Property HuntOrder() As Integer
            Get
                Return _HuntOrder
            End Get
            Set(ByVal value As Integer)
                _HuntOrder = value
            End Set
        End Property

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone
        End Function
        Public Function Clone() As dbHuntGroup
            Return Me.MemberwiseClone()
        End Function

    End Class

    Public Class dbHWSettings
        Implements ICloneable

        Private _MacNum As String = ""
        Private _PageSource As Integer = 0
        Private _PageDest As Integer = 0
        Private _AbsoluteTimeout As Integer = 0
        Private _SilenceTimeout As Integer = 0
        Private _MusicVolume As Double = 0
        Private _AlertVolume As Double = 0

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property PageSource() As Integer
            Get
                Return _PageSource
            End Get
            Set(ByVal value As Integer)
                _PageSource = value
            End Set
        End Property
        Public Property PageDest() As Integer
            Get
                Return _PageDest
            End Get
            Set(ByVal value As Integer)
                _PageDest = value
            End Set
        End Property
        Public Property AbsoluteTimeout() As Integer
            Get
                Return _AbsoluteTimeout
            End Get
            Set(ByVal value As Integer)
                _AbsoluteTimeout = value
            End Set
        End Property
        Public Property SilenceTimeout() As Integer
            Get
                Return _SilenceTimeout
            End Get
            Set(ByVal value As Integer)
                _SilenceTimeout = value
            End Set
        End Property
        Public Property MusicVolume() As Double
            Get
                Return _MusicVolume
            End Get
            Set(ByVal value As Double)
                _MusicVolume = value
            End Set
        End Property
        Public Property AlertVolume() As Double
            Get
                Return _AlertVolume
            End Get
            Set(ByVal value As Double)
                _AlertVolume = value
            End Set
        End Property

        ReadOnly Property DestDesc As String
            Get
                Select Case Me.PageDest
                    Case 0
                        Return "Talkback Page Out"
                    Case 1
                        Return "One-Way Page Out"
                    Case Else
                        Return String.Format("Unknown ({0})", Me.PageDest)
                End Select
            End Get
        End Property

        ReadOnly Property SourceDesc As String
            Get
                Select Case Me.PageSource
                    Case 0
                        Return "FXO"
                    Case 1
                        Return "FXS"
                    Case Else
                        Return String.Format("Unknown ({0})", Me.PageSource)
                End Select
            End Get
        End Property

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone
        End Function
        Public Function Clone() As dbHWSettings
            Return Me.MemberwiseClone()
        End Function

    End Class

    Public Class dbHybridInput

        Private _MacNum As String = ""
        Private _InputNum As Integer = 0
        Private _InputFunction As Integer = 0
        Private _GroupID As String = ""
        Private _RelayNum As Integer = 0
        Private _SetSysTime As String = ""

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property InputNum() As Integer
            Get
                Return _InputNum
            End Get
            Set(ByVal value As Integer)
                _InputNum = value
            End Set
        End Property
        Public Property InputFunction() As Integer
            Get
                Return _InputFunction
            End Get
            Set(ByVal value As Integer)
                _InputFunction = value
            End Set
        End Property
        Public Property GroupID() As String
            Get
                Return _GroupID
            End Get
            Set(ByVal value As String)
                _GroupID = value
            End Set
        End Property
        Public Property RelayNum() As Integer
            Get
                Return _RelayNum
            End Get
            Set(ByVal value As Integer)
                _RelayNum = value
            End Set
        End Property
        Public Property SetSysTime() As String
            Get
                Return _SetSysTime
            End Get
            Set(ByVal value As String)
                _SetSysTime = value
            End Set
        End Property

    End Class

    Public Class dbHybridProps

        Private _MacNum As String = ""
        Private _AccessDialCode As String = ""
        Private _DetectCardFaults As Boolean = False
        Private _CrossPointsReset As Boolean = False
        Private _ConfirmationTone As Boolean = False
        Private _OWPreAnnounce As Boolean = False
        Private _SwitchFailNotify As Boolean = False
        Private _RingbackTimeout As Integer = 0
        Private _QueueTimeout As Integer = 0
        Private _DigitalCorrect As Boolean = False
        Private _DigitalInterval As Integer = 0
        Private _NTPCorrect As Boolean = False
        Private _NTPHour As Integer = 0
        Private _NTPMinutes As Integer = 0
        Private _AutoNumType As Integer = 0
        Private _FirstAutoCode As String = ""
        Private _AllowCodeConflicts As Boolean = False
        Private _MicVOX As Boolean = False
        Private _DirectCtrlSense As Integer = 0
        Private _SilencePeriod As Integer = 0
        Private _EmergLevel As Integer = 0
        Private _EmergRelayLevel As Integer = 0
        Private _SignGroup As String = ""
        Private _EmergXferPage As Boolean = False
        Private _EmergXferGroup As String = ""
        Private _EmergXferTimeout As Integer = 0
        Private _AppServerAddr As String = ""
        Private _AppServerPort As Integer = 0
        Private _CodecType As Integer = 0

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property
        Public Property AccessDialCode() As String
            Get
                Return _AccessDialCode
            End Get
            Set(ByVal value As String)
                _AccessDialCode = value
            End Set
        End Property
        Public Property DetectCardFaults() As Boolean
            Get
                Return _DetectCardFaults
            End Get
            Set(ByVal value As Boolean)
                _DetectCardFaults = value
            End Set
        End Property
        Public Property CrossPointsReset() As Boolean
            Get
                Return _CrossPointsReset
            End Get
            Set(ByVal value As Boolean)
                _CrossPointsReset = value
            End Set
        End Property
        Public Property ConfirmationTone() As Boolean
            Get
                Return _ConfirmationTone
            End Get
            Set(ByVal value As Boolean)
                _ConfirmationTone = value
            End Set
        End Property
        Public Property OWPreAnnounce() As Boolean
            Get
                Return _OWPreAnnounce
            End Get
            Set(ByVal value As Boolean)
                _OWPreAnnounce = value
            End Set
        End Property
        Public Property SwitchFailNotify() As Boolean
            Get
                Return _SwitchFailNotify
            End Get
            Set(ByVal value As Boolean)
                _SwitchFailNotify = value
            End Set
        End Property
        Public Property RingbackTimeout() As Integer
            Get
                Return _RingbackTimeout
            End Get
            Set(ByVal value As Integer)
                _RingbackTimeout = value
            End Set
        End Property
        Public Property QueueTimeout() As Integer
            Get
                Return _QueueTimeout
            End Get
            Set(ByVal value As Integer)
                _QueueTimeout = value
            End Set
        End Property
        Public Property DigitalCorrect() As Boolean
            Get
                Return _DigitalCorrect
            End Get
            Set(ByVal value As Boolean)
                _DigitalCorrect = value
            End Set
        End Property
        Public Property DigitalInterval() As Integer
            Get
                Return _DigitalInterval
            End Get
            Set(ByVal value As Integer)
                _DigitalInterval = value
            End Set
        End Property
        Public Property NTPCorrect() As Boolean
            Get
                Return _NTPCorrect
            End Get
            Set(ByVal value As Boolean)
                _NTPCorrect = value
            End Set
        End Property
        Public Property NTPHour() As Integer
            Get
                Return _NTPHour
            End Get
            Set(ByVal value As Integer)
                _NTPHour = value
            End Set
        End Property
        Public Property NTPMinutes() As Integer
            Get
                Return _NTPMinutes
            End Get
            Set(ByVal value As Integer)
                _NTPMinutes = value
            End Set
        End Property
        Public Property AutoNumType() As Integer
            Get
                Return _AutoNumType
            End Get
            Set(ByVal value As Integer)
                _AutoNumType = value
            End Set
        End Property
        Public Property FirstAutoCode() As String
            Get
                Return _FirstAutoCode
            End Get
            Set(ByVal value As String)
                _FirstAutoCode = value
            End Set
        End Property
        Public Property AllowCodeConflicts() As Boolean
            Get
                Return _AllowCodeConflicts
            End Get
            Set(ByVal value As Boolean)
                _AllowCodeConflicts = value
            End Set
        End Property
        Public Property MicVOX() As Boolean
            Get
                Return _MicVOX
            End Get
            Set(ByVal value As Boolean)
                _MicVOX = value
            End Set
        End Property
        Public Property DirectCtrlSense() As Integer
            Get
                Return _DirectCtrlSense
            End Get
            Set(ByVal value As Integer)
                _DirectCtrlSense = value
            End Set
        End Property
        Public Property SilencePeriod() As Integer
            Get
                Return _SilencePeriod
            End Get
            Set(ByVal value As Integer)
                _SilencePeriod = value
            End Set
        End Property
        Public Property EmergLevel() As Integer
            Get
                Return _EmergLevel
            End Get
            Set(ByVal value As Integer)
                _EmergLevel = value
            End Set
        End Property
        Public Property EmergRelayLevel() As Integer
            Get
                Return _EmergRelayLevel
            End Get
            Set(ByVal value As Integer)
                _EmergRelayLevel = value
            End Set
        End Property
        Public Property SignGroup() As String
            Get
                Return _SignGroup
            End Get
            Set(ByVal value As String)
                _SignGroup = value
            End Set
        End Property
        Public Property EmergXferPage() As Boolean
            Get
                Return _EmergXferPage
            End Get
            Set(ByVal value As Boolean)
                _EmergXferPage = value
            End Set
        End Property
        Public Property EmergXferGroup() As String
            Get
                Return _EmergXferGroup
            End Get
            Set(ByVal value As String)
                _EmergXferGroup = value
            End Set
        End Property
        Public Property EmergXferTimeout() As Integer
            Get
                Return _EmergXferTimeout
            End Get
            Set(ByVal value As Integer)
                _EmergXferTimeout = value
            End Set
        End Property
        Public Property AppServerAddr() As String
            Get
                Return _AppServerAddr
            End Get
            Set(ByVal value As String)
                _AppServerAddr = value
            End Set
        End Property
        Public Property AppServerPort() As Integer
            Get
                Return _AppServerPort
            End Get
            Set(ByVal value As Integer)
                _AppServerPort = value
            End Set
        End Property
        Public Property CodecType() As Integer
            Get
                Return _CodecType
            End Get
            Set(ByVal value As Integer)
                _CodecType = value
            End Set
        End Property

    End Class

    Public Class dbICData

        Private _MacNum As String = ""
        Private _CfgData As String = ""

        Public Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property

        Public Property CfgData() As String
            Get
                Return _CfgData
            End Get
            Set(ByVal value As String)
                _CfgData = value
            End Set
        End Property

    End Class

End Namespace
