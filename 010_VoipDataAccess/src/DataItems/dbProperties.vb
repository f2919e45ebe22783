' Carries one flat set of values under a MacNum: integers, flags and strings, each given a default
' of 0, False or an empty string, so a new instance holds no Nothing until something assigns it.
' The class has no logic of its own, and any range or meaning of these numbers is left to the code
' that fills and reads them.
Namespace DataItems
Public Class dbProperties

    Public Property MacNum As String = ""
    Public Property LogLevel As Integer = 0
    Public Property BoxTimeZone As Integer = 0
    Public Property TimeOffset As Integer = 0
    Public Property UseDST As Boolean = False
    Public Property PreDelay As Integer = 0
    Public Property PostDelay As Integer = 0
    Public Property DoorTime As Integer = 0
    Public Property HoldTime As Integer = 0
    Public Property Threshold As Integer = 0
    Public Property XmtDelay As Integer = 0
    Public Property SIPTrunk As Boolean = False
    Public Property Fmt24Hour As Boolean = False
    Public Property RelayCtl As Integer = 0
    Public Property SIPActive As Boolean = False
    Public Property GMCastActive As Boolean = False
    ''' <summary>
    ''' HoursOffset and MinsOffset are separate integers beside TimeOffset and BoxTimeZone, and
    ''' nothing here keeps them consistent with one another.
    ''' </summary>
    Public Property HoursOffset As Integer = 0
    Public Property MinsOffset As Integer = 0
    Public Property PosixString As String = ""
    Public Property InputConfig As Integer = 0
    Public Property SIPTransport As Integer = 0
    Public Property GfSupervision As Boolean = False
    Public Property GfSupLogMsg As String = ""
    Public Property GfSupRptInterval As Integer = 0
    Public Property GfSupExtDialCode As String = ""
    Public Property SpeakerType As Integer = 0
    Public Property DisablePageOverride As Boolean = False
    Public Property OutputFilter As Integer = 0
    Public Property SIPDevCert As String = ""
    Public Property ExtStatusEnabled As Boolean = False
    Public Property ExtStatusBankID As Integer = 0
    Public Property GlobalPageVol As Integer = 0
    Public Property MCLoopBlocking As Boolean = False

End Class
End Namespace
