' Holds a device's full set of paging and line settings as plain values, all starting at zero,
' empty or False. It adds two indexed read-only properties that turn a hardware-config flag into a
' timeout in seconds. Flags 0 to 2 return fixed constants for each config. Flag 3 returns the
' stored AbsoluteTimeout or SilenceTimeout, so those two fields only affect the result under that
' flag.
Namespace DataItems

  Public Class dbUPIProps

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _MacNum As String = ""
    ''' <summary>
    ''' AbsoluteSecs returns this value unchanged for flag 3, with no unit conversion, so it has to
    ''' be stored in seconds for that result to be in seconds.
    ''' </summary>
    Private _AbsoluteTimeout As Integer = 0
    ''' <summary>
    ''' SilenceSecs returns this value unchanged for flag 3, in the same way.
    ''' </summary>
    Private _SilenceTimeout As Integer = 0
    ''' <summary>
    ''' PageSecCode and PassCode are plain strings, empty by default, and nothing here checks their
    ''' length or characters.
    ''' </summary>
    Private _PageSecCode As String = ""
    Private _PassCode As String = ""
    Private _ReverseFXSLeads As Boolean = False
    ''' <summary>
    ''' This is the only floating-point setting, so fractional levels are kept, unlike the Integer
    ''' volumes FXOOutRecVol and FXOOutXmtVol.
    ''' </summary>
    Private _PageVolume As Double = 0
    Private _CustomPageSound As Boolean = False
    ''' <summary>
    ''' StoreForward and IFMode match the fields of the same name on dbUPIModes; code that fills
    ''' both records has to set the values in both places.
    ''' </summary>
    Private _StoreForward As Integer = 0
    Private _ForwardRepeat As Integer = 0
    Private _PrePageAlertTone As Boolean = False
    Private _InterPageDelay As Integer = 0
    Private _DTMFSignaling As Boolean = False
    Private _DTMFDigits As Integer = 0
    Private _DelayAfterDTMF As Integer = 0
    Private _PotsPriority As Integer = 0
    Private _IFMode As Integer = 0
    Private _FXOOutCIDWait As Boolean = False
    Private _FXORPDest As Integer = 0
    Private _FXSRPDest As Integer = 0
    Private _FXOAutoDest As String = ""
    Private _FXSRingTimeout As Integer = 0
    Private _FXOOutHookDelay As Integer = 0
    Private _DialToneType As Integer = 0
    Private _FXOOutRecVol As Integer = 0
    Private _FXOOutXmtVol As Integer = 0
    ''' <summary>
    ''' Held as free text, separate from the integer DTMFDigits setting.
    ''' </summary>
    Private _AutoDTMF As String = ""

    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(ByVal value As String)
        _MacNum = value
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

    Public Property PageSecCode() As String
      Get
        Return _PageSecCode
      End Get
      Set(ByVal value As String)
        _PageSecCode = value
      End Set
    End Property

    Public Property PassCode() As String
      Get
        Return _PassCode
      End Get
      Set(ByVal value As String)
        _PassCode = value
      End Set
    End Property

    Public Property ReverseFXSLeads() As Boolean
      Get
        Return _ReverseFXSLeads
      End Get
      Set(ByVal value As Boolean)
        _ReverseFXSLeads = value
      End Set
    End Property

    Public Property PageVolume() As Double
      Get
        Return _PageVolume
      End Get
      Set(ByVal value As Double)
        _PageVolume = value
      End Set
    End Property

    Public Property CustomPageSound() As Boolean
      Get
        Return _CustomPageSound
      End Get
      Set(ByVal value As Boolean)
        _CustomPageSound = value
      End Set
    End Property

    Public Property StoreForward() As Integer
      Get
        Return _StoreForward
      End Get
      Set(ByVal value As Integer)
        _StoreForward = value
      End Set
    End Property

    Public Property ForwardRepeat() As Integer
      Get
        Return _ForwardRepeat
      End Get
      Set(ByVal value As Integer)
        _ForwardRepeat = value
      End Set
    End Property

    Public Property PrePageAlertTone() As Boolean
      Get
        Return _PrePageAlertTone
      End Get
      Set(ByVal value As Boolean)
        _PrePageAlertTone = value
      End Set
    End Property

    Public Property InterPageDelay() As Integer
      Get
        Return _InterPageDelay
      End Get
      Set(ByVal value As Integer)
        _InterPageDelay = value
      End Set
    End Property

    Public Property DTMFSignaling() As Boolean
      Get
        Return _DTMFSignaling
      End Get
      Set(ByVal value As Boolean)
        _DTMFSignaling = value
      End Set
    End Property

    Public Property DTMFDigits() As Integer
      Get
        Return _DTMFDigits
      End Get
      Set(ByVal value As Integer)
        _DTMFDigits = value
      End Set
    End Property

    Public Property DelayAfterDTMF() As Integer
      Get
        Return _DelayAfterDTMF
      End Get
      Set(ByVal value As Integer)
        _DelayAfterDTMF = value
      End Set
    End Property

    Public Property PotsPriority() As Integer
      Get
        Return _PotsPriority
      End Get
      Set(ByVal value As Integer)
        _PotsPriority = value
      End Set
    End Property

    Public Property IFMode() As Integer
      Get
        Return _IFMode
      End Get
      Set(ByVal value As Integer)
        _IFMode = value
      End Set
    End Property

    Public Property FXOOutCIDWait() As Boolean
      Get
        Return _FXOOutCIDWait
      End Get
      Set(ByVal value As Boolean)
        _FXOOutCIDWait = value
      End Set
    End Property

    Public Property FXORPDest() As Integer
      Get
        Return _FXORPDest
      End Get
      Set(ByVal value As Integer)
        _FXORPDest = value
      End Set
    End Property

    Public Property FXSRPDest() As Integer
      Get
        Return _FXSRPDest
      End Get
      Set(ByVal value As Integer)
        _FXSRPDest = value
      End Set
    End Property

    Public Property FXOAutoDest() As String
      Get
        Return _FXOAutoDest
      End Get
      Set(ByVal value As String)
        _FXOAutoDest = value
      End Set
    End Property

    Public Property FXSRingTimeout() As Integer
      Get
        Return _FXSRingTimeout
      End Get
      Set(ByVal value As Integer)
        _FXSRingTimeout = value
      End Set
    End Property

    Public Property FXOOutHookDelay() As Integer
      Get
        Return _FXOOutHookDelay
      End Get
      Set(ByVal value As Integer)
        _FXOOutHookDelay = value
      End Set
    End Property

    Public Property DialToneType() As Integer
      Get
        Return _DialToneType
      End Get
      Set(ByVal value As Integer)
        _DialToneType = value
      End Set
    End Property

    Public Property FXOOutRecVol() As Integer
      Get
        Return _FXOOutRecVol
      End Get
      Set(ByVal value As Integer)
        _FXOOutRecVol = value
      End Set
    End Property

    Public Property FXOOutXmtVol() As Integer
      Get
        Return _FXOOutXmtVol
      End Get
      Set(ByVal value As Integer)
        _FXOOutXmtVol = value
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

#End Region

#Region "Run Time Values"

    ''' <summary>Get the Absolute timeout in seconds, based on the NS540 hardware config</summary>
    ''' <param name="HW_Flag">0=Base, 1=Ext8, 2=Ext4, 3=Use Absolute Timeout</param>
    ''' <returns>Timeout, in seconds</returns>
    Default Public ReadOnly Property AbsoluteSecs(ByVal HW_Flag As Integer) As Integer
      Get
        ' Because this property is Default, props(1) is the same as props.AbsoluteSecs(1) and
        ' returns 16. For flags 0, 1 and 2 the fixed timeout falls as the flag rises: 128, 16,
        ' then 8 seconds.
        Dim Timeout As Integer
        Select Case HW_Flag
          Case 0 '128 seconds
            Timeout = &H80
          Case 1 '16 seconds
            Timeout = &H10
          Case 2 '8 seconds
            Timeout = &H8
          Case 3 '* 3+ minutes, based on v3.0 upgrade
            ' The stored value is returned as it is, so a negative number set through the property
            ' comes straight back out.
            Timeout = AbsoluteTimeout
          ' Any flag outside 0 to 3, negative or larger, gives 0, and a caller cannot tell that
          ' apart from a stored AbsoluteTimeout of 0 under flag 3.
          Case Else
            Timeout = 0
        End Select
        Return Timeout
      End Get
    End Property

    ''' <summary>
    ''' Works the same way as AbsoluteSecs, but it is not the default member, so it must be called
    ''' by name. For each flag from 0 to 2 it is shorter than the absolute timeout: 8 against 128, 4
    ''' against 16, and 2 against 8 seconds.
    ''' </summary>
    Public ReadOnly Property SilenceSecs(ByVal HW_Flag As Integer) As Integer
      Get
        Dim Timeout As Integer
        Select Case HW_Flag
          Case 0 '8.000 seconds
            Timeout = &H8
          Case 1 '4 seconds
            Timeout = &H4
          Case 2 '2 seconds
            Timeout = &H2
          Case 3 '* 9+ seconds, based on v3.0 upgrade
            Timeout = SilenceTimeout
          ' Out-of-range flags give 0 here too, so for such a flag both timeout properties return
          ' 0.
          Case Else
            Timeout = 0
        End Select
        Return Timeout
      End Get
    End Property
#End Region

  End Class

End Namespace
