' Flat settings record for one SIP channel of a device, keyed by MacNum and Channel, grouping
' phone number, credentials, proxy and port, timer, media security and volume options. Holds no
' logic; every string starts empty, every integer zero and every flag False.
Namespace DataItems
Public Class dbSIPChannel
    Property MacNum As String = ""
    Property Channel As Integer = 0
    Property PhoneNumber As String = ""
    Property AutoDestination As String = ""
    Property SecAutoDestination As String = ""
    Property UserName As String = ""
    Property Secret As String = ""
    Property Realm As String = ""
    Property CIDName As String = ""
    Property CIDNumber As String = ""
    Property ProxyAddress As String = ""
    Property RegisterProxy As Boolean = False
    Property ProxyPort As Integer = 0
    ''' <summary>
    ''' Each TLS port field here pairs with the plain port field just above it, and both default to
    ''' zero.
    ''' </summary>
    Property ProxyPortTLS As Integer = 0
    Property SIPPort As Integer = 0
    Property SIPPortTLS As Integer = 0
    Property RTPPort As Integer = 0
    Property VOXSilence As Boolean = False
    Property OutboundProxy As String = ""
    Property OutboundPort As Integer = 0
    Property OutboundPortTLS As Integer = 0
    Property Description As String = ""
    Property IdleTimeout As Integer = 0
    Property CallTimer As Integer = 0
    Property DNSSrv As Boolean = False
    Property RelayTone As String = ""
    Property RTPVideoPort As Integer = 0
    Property RTPVideoPayload As Integer = 0
    Property OptionsTimer As Integer = 0
    Property KeepAliveTimer As Integer = 0
    Property BusyMessage As String = ""
    Property VIPChannels As Integer = 0
    Property ReqDialCode As Boolean = False
    Property ValidateCert As Boolean = False
    Property SRTP As Boolean = False
    Property EncryptMedia As Boolean = False
    Property RingTimeout As Integer = 0
    ''' <summary>
    ''' Receive and transmit volumes are independent integers, and this class enforces no range on
    ''' them.
    ''' </summary>
    Property SIPRecVol As Integer = 0
    Property SIPXmtVol As Integer = 0

End Class
End Namespace
