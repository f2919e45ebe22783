' Plain holder keyed by MacNum, with the multicast control and monitor endpoints each split into a
' string address and an integer port.
Namespace DataItems
Public Class dbClockInfo
    ' Contains elements from the clockinfo table.

#Region "Public Properties"

	Public Property MacNum As String = ""

	Public Property ServerMode As Boolean = False
	Public Property NTPRate As Integer = 0
	Public Property NTPErrorRate As Integer = 0
	Public Property MCastCtlAddr As String = ""
	Public Property MCastCtlPort As Integer = 0
	Public Property MonitorAddr As String = ""
	Public Property MonitorPort As Integer = 0
	Public Property DynNtpSetting As Boolean = False

#End Region

End Class
End Namespace
