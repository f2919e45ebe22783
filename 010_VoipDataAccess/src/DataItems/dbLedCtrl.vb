' Holds integer speaker-fault and line-fault values for one device, keyed by MacNum.
Namespace DataItems
Public Class dbLedCtrl
    Public Property MacNum As String = ""
    Public Property SpeakerFault As Integer = 0
    Public Property LineFault As Integer = 0
End Class 'dbLedCtrl
End Namespace
