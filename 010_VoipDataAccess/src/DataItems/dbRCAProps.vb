' Holds a MacNum with flags, multicast strings, port numbers and a set of gain integers, all
' starting at False, empty or zero.
Namespace DataItems
Public Class dbRCAProps

    Public Property MacNum As String = ""
    Public Property UseMainNetMask As Boolean = False
    Public Property UseMainGateway As Boolean = False

    Public Property RcaCtlMcast As String = ""
    Public Property RcaCtlPort As Integer = 0
    Public Property RcaScanPort As Integer = 0

    Public Property OWMcast As String = ""
    Public Property OWPort As Integer = 0
    Public Property HFPort As Integer = 0

    ''' <summary>
    ''' These gain and length values are plain integers, and the class neither checks nor limits
    ''' their range.
    ''' </summary>
    Public Property PreAnnLen As Integer = 0
    Public Property HFGainToSpkr As Integer = 0
    Public Property HFGainFromSpkr As Integer = 0
    Public Property HFGainPrivacy As Integer = 0
    Public Property HFGainPreAnn As Integer = 0
    Public Property HFGainConf As Integer = 0
    Public Property OWGainToSpkr As Integer = 0
    Public Property OWGainPreAnn As Integer = 0

End Class
End Namespace
