' Carries one row of settings as logic-free auto-properties keyed by MacNum. Presence, BCD and
' RS485 each pair an enable flag with an integer interval, and NTP correction has a separate hour
' and minute.
Namespace DataItems
Public Class dbClockGateway
    ' Contains elements from the clockgate table.

#Region "Public Properties"

	Public Property MacNum As String = ""
	Public Property NTPDaemon As Boolean = False
	Public Property DaytimeDaemon As Boolean = False
	Public Property PresenceEnable As Boolean = False
	Public Property PresenceInterval As Integer = 0
	Public Property BCDEnable As Boolean = False
	Public Property BCDInterval As Integer = 0
	Public Property RS485Enable As Boolean = False
	Public Property RS485Interval As Integer = 0
	Public Property NTPCorrect As Boolean = False
	Public Property NTPHour As Integer = 0
	Public Property NTPMinutes As Integer = 0
	Public Property LCDTimeFormat As Integer = 0
	Public Property RestoreLCD As Integer = 0
	Public Property NTPSynchInt As Integer = 0
	''' <summary>
	''' DST dates and times are plain strings, so nothing here checks their format; parsing is left
	''' to the code that fills or reads them.
	''' </summary>
	Public Property DSTStartDate As String = ""
	Public Property DSTStartTime As String = ""
	Public Property DSTEndDate As String = ""
	Public Property DSTEndTime As String = ""
	Public Property DSTTimeOffset As Integer = 0

#End Region

End Class
End Namespace
