' Plain data records tied to one phone through a MAC string held in each record: virtual relays,
' VLAN setup, main phone settings, associated MAC and tag pairs, version text, volume offsets and
' dial codes. The classes share no state, and nothing in them checks that MacNum values across
' records agree. Each constructor sets strings to empty and numbers to zero or False, so a freshly
' built record holds no Nothing values. Only a few members do real work: relay display text, the
' VLAN enabled, multiple-method and equality checks, and merging version text into one display
' block.
Imports System.Runtime.InteropServices
Imports System.Text
Imports VoipDeviceInfo

#Region "VoIP Phone System Properties"

Namespace DataItems


#Region "Virtual Relay Data"

  ''' <summary>
  ''' One virtual relay entry for a phone. The relay number, description and password flag are
  ''' stored exactly as set, with no range or format checks.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class dbVirtRelay
    Private _MacNum As String
    Private _RelayNum As Integer
    Private _Description As String
    Private _NeedsPasswd As Boolean

    ''' <summary>
    ''' Assigns through the properties rather than the backing fields, so any logic later added to a
    ''' setter also runs for the defaults.
    ''' </summary>
    Public Sub New()
      MacNum = ""
      RelayNum = 0
      Description = ""
      NeedsPasswd = False
    End Sub

    <CLSCompliant(True)> _
    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(value As String)
        _MacNum = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property RelayNum() As Integer
      Get
        Return _RelayNum
      End Get
      Set(value As Integer)
        _RelayNum = value
      End Set
    End Property


    <CLSCompliant(True)> _
    Public Property Description() As String
      Get
        Return _Description
      End Get
      Set(value As String)
        _Description = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property NeedsPasswd() As Boolean
      Get
        Return _NeedsPasswd
      End Get
      Set(value As Boolean)
        _NeedsPasswd = value
      End Set
    End Property

    Overrides Function ToString() As String
      ' RelayNum is stored zero-based and shown one-based. RelayNum 0 with Description "Door"
      ' gives "1 - Door". A blank or whitespace-only description gives just "1".
      Dim RetVal As String = CStr(RelayNum + 1)
      If (String.IsNullOrWhiteSpace(Description) = False) Then
        RetVal = RetVal & " - " & Description
      End If

      Return RetVal
    End Function
  End Class


#End Region

#Region "VLAN Info Records"

  ''' <summary>
  ''' VLAN settings for one phone. The VLAN ID can come from a static ID, from DHCP or from LLDP.
  ''' The two read-only properties derive their answers from those three inputs only.
  ''' </summary>
  <System.CLSCompliant(True)> _
Public Class dbVLAN
  Private _MacNum As String
  Private _StaticID As Integer
  Private _VlanDHCP As Boolean
  Private _VlanLLDP As Boolean

  Private _VlanAppType As Integer
  Private _LLDPTimeout As Integer

  Public Sub New()
    MacNum = ""
    StaticID = 0
    VlanDHCP = False
    VlanLLDP = False
    VlanAppType = 0
    LLDPTimeout = 0
  End Sub

  <CLSCompliant(True)> _
  Public Property MacNum() As String
    Get
      Return _MacNum
    End Get
    Set(value As String)
      _MacNum = value
    End Set
  End Property

  <CLSCompliant(True)> _
  Public Property StaticID() As Integer
    Get
      Return _StaticID
    End Get
    Set(value As Integer)
      _StaticID = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property VlanDHCP() As Boolean
    Get
      Return _VlanDHCP
    End Get
    Set(value As Boolean)
      _VlanDHCP = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property VlanLLDP() As Boolean
    Get
      Return _VlanLLDP
    End Get
    Set(value As Boolean)
      _VlanLLDP = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property VlanAppType() As Integer
    Get
      Return _VlanAppType
    End Get
    Set(value As Integer)
      _VlanAppType = value
    End Set
  End Property

  <CLSCompliant(True)> _
  Public Property LLDPTimeout() As Integer
    Get
      Return _LLDPTimeout
    End Get
    Set(value As Integer)
      _LLDPTimeout = value
    End Set
  End Property

  ' Indicates whether VLAN mode is enabled (either using Static VID, DHCP or LLDP)
  Public ReadOnly Property IsEnabled() As Boolean
    Get
      ' A static ID counts only when it is above zero, so 0 or a negative value means no static
      ' ID. VlanAppType and LLDPTimeout play no part in whether VLAN is enabled.
      If (StaticID > 0) Or VlanDHCP Or VlanLLDP Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  ' Indicates whether multiple methods to obtain the VID are enabled
  Public ReadOnly Property MultipleMethods() As Boolean
    Get
      ' If static ID enabled, then check whether VLAN application (DHCP or LLDP) enabled
      If (StaticID > 0) Then
        If (VlanDHCP Or VlanLLDP) Then Return True
      Else
        ' If no static ID, then see if both DHCP and LLDP are both enabled
        If (VlanDHCP And VlanLLDP) Then Return True
      End If
      ' Worked cases. StaticID 10 with DHCP gives True. StaticID 10 alone gives False. StaticID 0
      ' with both DHCP and LLDP gives True. StaticID 0 with only LLDP gives False.
      Return False
    End Get
  End Property


  ' Routine to compare two dbVLAN objects
  Public Function IsEqual(obj As dbVLAN) As Boolean
    ' Compares all six stored fields and stops at the first difference. MacNum uses a binary
    ' comparison, so it is case-sensitive: "ab" and "AB" differ. A Nothing argument returns False.
    Try
      If (obj Is Nothing) Then Return False
      If (StrComp(MacNum, obj.MacNum, CompareMethod.Binary) <> 0) Then Return False
      If (StaticID <> obj.StaticID) Then Return False
      If (VlanDHCP <> obj.VlanDHCP) Then Return False
      If (VlanLLDP <> obj.VlanLLDP) Then Return False
      If (VlanAppType <> obj.VlanAppType) Then Return False
      If (LLDPTimeout <> obj.LLDPTimeout) Then Return False

      Return True
    Catch ex As Exception
      ' Any exception during the comparison is written to the trace output and reported as not
      ' equal.
      System.Diagnostics.Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

End Class


#End Region

#Region "VoIP Phone Main Settings"

  ''' <summary>
  ''' Main phone settings held as a plain property bag. Timeouts, volume and key strings are stored
  ''' as given, with no range or format checks. Because there is no equality helper here, callers
  ''' must compare fields themselves.
  ''' </summary>
  <System.CLSCompliant(True)> _
Public Class dbVoipPhone
  Private _MacNum As String
  Private _IdleTimeout As Integer
  Private _CallTimer As Integer
  Private _BusyMessage As String
  Private _FwdBusy As String
  Private _XmtVol As Integer
  Private _PassCode As String
  Private _StartKey As String
  Private _RelayKey As String
  Private _RelayActivate As String
  Private _RelayDeactivate As String
  Private _SwitchKey As String
  Private _SwitchActivate As String
  Private _SwitchDeactivate As String
  Private _FirstKeyTimeout As Integer
  Private _InterKeyTimeout As Integer

  Public Sub New()
    MacNum = ""
    IdleTimeout = 0
    CallTimer = 0
    BusyMessage = ""
    FwdBusy = ""
    XmtVol = 0
    PassCode = ""
    StartKey = ""
    RelayKey = ""
    RelayActivate = ""
    RelayDeactivate = ""
    SwitchKey = ""
    SwitchActivate = ""
    SwitchDeactivate = ""
    FirstKeyTimeout = 0
    InterKeyTimeout = 0
  End Sub


  <CLSCompliant(True)> _
  Public Property MacNum() As String
    Get
      Return _MacNum
    End Get
    Set(value As String)
      _MacNum = value
    End Set
  End Property

  <CLSCompliant(True)> _
  Public Property IdleTimeout() As Integer
    Get
      Return _IdleTimeout
    End Get
    Set(value As Integer)
      _IdleTimeout = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property CallTimer() As Integer
    Get
      Return _CallTimer
    End Get
    Set(value As Integer)
      _CallTimer = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property BusyMessage() As String
    Get
      Return _BusyMessage
    End Get
    Set(value As String)
      _BusyMessage = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property FwdBusy() As String
    Get
      Return _FwdBusy
    End Get
    Set(value As String)
      _FwdBusy = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property XmtVol() As Integer
    Get
      Return _XmtVol
    End Get
    Set(value As Integer)
      _XmtVol = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property PassCode() As String
    Get
      Return _PassCode
    End Get
    Set(value As String)
      _PassCode = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property StartKey() As String
    Get
      Return _StartKey
    End Get
    Set(value As String)
      _StartKey = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property RelayKey() As String
    Get
      Return _RelayKey
    End Get
    Set(value As String)
      _RelayKey = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property RelayActivate() As String
    Get
      Return _RelayActivate
    End Get
    Set(value As String)
      _RelayActivate = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property RelayDeactivate() As String
    Get
      Return _RelayDeactivate
    End Get
    Set(value As String)
      _RelayDeactivate = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property SwitchKey() As String
    Get
      Return _SwitchKey
    End Get
    Set(value As String)
      _SwitchKey = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property SwitchActivate() As String
    Get
      Return _SwitchActivate
    End Get
    Set(value As String)
      _SwitchActivate = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property SwitchDeactivate() As String
    Get
      Return _SwitchDeactivate
    End Get
    Set(value As String)
      _SwitchDeactivate = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property FirstKeyTimeout() As Integer
    Get
      Return _FirstKeyTimeout
    End Get
    Set(value As Integer)
      _FirstKeyTimeout = value
    End Set
  End Property

  <CLSCompliant(True)> _
Public Property InterKeyTimeout() As Integer
    Get
      Return _InterKeyTimeout
    End Get
    Set(value As Integer)
      _InterKeyTimeout = value
    End Set
  End Property


End Class

#End Region

#Region "VoIP Phone Associated MAC Addresses"

  ''' <summary>
  ''' Links another MAC address and a tag string to the owning phone's MacNum. Each instance holds
  ''' one pair.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class dbVMInfo
    Private _MacNum As String
    Private _ItemMac As String
    Private _ItemTag As String

    Public Sub New()
      MacNum = ""
      ItemMac = ""
      ItemTag = ""
    End Sub

    <CLSCompliant(True)> _
    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(value As String)
        _MacNum = value
      End Set
    End Property


    <CLSCompliant(True)> _
    Public Property ItemMac() As String
      Get
        Return _ItemMac
      End Get
      Set(value As String)
        _ItemMac = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property ItemTag() As String
      Get
        Return _ItemTag
      End Get
      Set(value As String)
        _ItemTag = value
      End Set
    End Property
  End Class

#End Region

#Region "Version information"

  ''' <summary>
  ''' Version text for a phone, kept as two free-form strings. These may contain several lines with
  ''' either LF or CRLF endings.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class dbVersionInfo
    Private _MacNum As String
    Private _VersionData As String
    Private _SshVersion As String

    Public Sub New()
      MacNum = ""
      VersionData = ""
      SshVersion = ""
    End Sub

    <CLSCompliant(True)> _
    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(value As String)
        _MacNum = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property VersionData() As String
      Get
        Return _VersionData
      End Get
      Set(value As String)
        _VersionData = value
      End Set
    End Property


    <CLSCompliant(True)> _
    Public Property SshVersion() As String
      Get
        Return _SshVersion
      End Get
      Set(value As String)
        _SshVersion = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public ReadOnly Property AnyInfo() As Boolean
      Get
        ' True as soon as either text holds a non-whitespace character. Nothing, empty and
        ' all-space values all count as no information.
        If (String.IsNullOrWhiteSpace(VersionData) = False) Then Return True
        If (String.IsNullOrWhiteSpace(SshVersion) = False) Then Return True
        Return False
      End Get
    End Property


    ''' <summary>
    ''' Normalizes both text fields so that later emptiness tests or storage see String.Empty
    ''' instead of Nothing or padding. Text that has real content is left untouched, including any
    ''' leading or trailing spaces it has.
    ''' </summary>
    Public Sub ClearWhitespace()
      Try
        ' Make sure null values are set to empty strings, rather than containing blank "white space"
        If (String.IsNullOrWhiteSpace(VersionData)) Then VersionData = String.Empty
        If (String.IsNullOrWhiteSpace(SshVersion)) Then SshVersion = String.Empty

      Catch ex As Exception

      End Try
    End Sub

#Region "Display Info"


    ''' <summary>
    ''' Builds one display block with the SSH version first and the version data second. Each
    ''' non-blank part ends with a line break. Blank parts are skipped, so no empty lines are added
    ''' for them.
    ''' </summary>
    Public Function GetAllForDispaly() As String
      Dim RetVal As String = String.Empty
      Dim strInfo As String

      Try
        Dim sb As New StringBuilder(500)

        ' get SSH version first (if any)
        For i As Integer = 1 To 2
          strInfo = String.Empty

          Select Case i
            Case 1
              strInfo = SshVersion

            Case 2
              strInfo = VersionData

            Case Else
              strInfo = String.Empty
          End Select

          If (String.IsNullOrWhiteSpace(strInfo)) Then Continue For

          ' Line endings are converted only when the text has no CRLF at all, so "a" & vbLf & "b"
          ' becomes "a" & vbCrLf & "b". Text that already has any CRLF keeps whatever bare LFs it
          ' also has.
          If Not strInfo.Contains(vbCrLf) Then strInfo = strInfo.Replace(vbLf, vbCrLf)
          If (String.IsNullOrWhiteSpace(strInfo)) Then Continue For

          sb.Append(strInfo)
          ' Adds CRLF only when the part does not already end in CR or LF, so parts never run
          ' together. Example: SshVersion "x" and VersionData "y" & vbLf give "x" & vbCrLf & "y" &
          ' vbCrLf.
          If Not (strInfo.EndsWith(vbCr) Or strInfo.EndsWith(vbLf)) Then sb.Append(vbCrLf)
        Next

        ' With both parts blank, the builder stays empty and the result stays String.Empty.
        If (sb.Length > 0) Then
          RetVal = sb.ToString
          If (String.IsNullOrWhiteSpace(RetVal)) Then RetVal = String.Empty
        End If

      Catch ex As Exception
        ' RetVal is assigned only after the text has been built, so an exception leaves the result
        ' as String.Empty.
        Trace.WriteLine(ex.ToString)
      End Try

      Return RetVal
    End Function


#End Region

  End Class

#End Region

#Region "Volume Offset Records"

  ''' <summary>
  ''' Five integer volume offsets for one phone: low, medium, high, emergency and absolute. They are
  ''' stored as given, with no range checks.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class dbVolumeOffsets
    Private _MacNum As String
    Private _VolOffLow As Integer
    Private _VolOffMed As Integer
    Private _VolOffHigh As Integer
    Private _VolOffEmerg As Integer
    Private _VolOffAbs As Integer

    Public Sub New()
      MacNum = ""
      VolOffLow = 0
      VolOffMed = 0
      VolOffHigh = 0
      VolOffEmerg = 0
      VolOffAbs = 0
    End Sub

    <CLSCompliant(True)> _
    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(value As String)
        _MacNum = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property VolOffLow() As Integer
      Get
        Return _VolOffLow
      End Get
      Set(value As Integer)
        _VolOffLow = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property VolOffMed() As Integer
      Get
        Return _VolOffMed
      End Get
      Set(value As Integer)
        _VolOffMed = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property VolOffHigh() As Integer
      Get
        Return _VolOffHigh
      End Get
      Set(value As Integer)
        _VolOffHigh = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property VolOffEmerg() As Integer
      Get
        Return _VolOffEmerg
      End Get
      Set(value As Integer)
        _VolOffEmerg = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property VolOffAbs() As Integer
      Get
        Return _VolOffAbs
      End Get
      Set(value As Integer)
        _VolOffAbs = value
      End Set
    End Property

  End Class

#End Region

#Region "Virtual Code Strings"

  ''' <summary>
  ''' One dial code string for a phone. Several codes for the same phone mean several instances that
  ''' share the same MacNum.
  ''' </summary>
  <System.CLSCompliant(True)> _
  Public Class dbVirtCode
    Private _MacNum As String
    Private _DialCode As String

    Public Sub New()
      MacNum = ""
      DialCode = ""
    End Sub

    <CLSCompliant(True)> _
    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(value As String)
        _MacNum = value
      End Set
    End Property

    <CLSCompliant(True)> _
    Public Property DialCode() As String
      Get
        Return _DialCode
      End Get
      Set(value As String)
        _DialCode = value
      End Set
    End Property
  End Class
#End Region

End Namespace
#End Region
