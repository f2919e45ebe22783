' Plain settings record for a sign identified by MacNum, holding clock, text colour, brightness,
' light-sensor and eco options as auto-properties with no logic; every field defaults to empty,
' zero or False.
Namespace DataItems
Public Class dbSign
    Property MacNum As String = ""
    Property ClockColor As Integer = 0
    Property ClockFormat As Integer = 0
    Property MinBrightness As Integer = 0
    Property MaxBrightness As Integer = 0
    Property LowRaw As Integer = 0
    Property HighRaw As Integer = 0
    Property IgnoreLight As Boolean = False
    Property EcoMode As Boolean = False
    Property EcoMinutes As Integer = 0
    Property TextColor As Integer = 0
    Property TimedBrightness As Boolean = False
    Property Language As Integer = 0
End Class
End Namespace
