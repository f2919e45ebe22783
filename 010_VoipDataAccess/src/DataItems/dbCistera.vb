' Plain settings holder keyed by MacNum: enable flag, server, port and volume, defaulting to
' empty, False or zero.
Namespace DataItems
Public Class dbCistera

	Public Property MacNum As String = ""
	Public Property CistEnabled As Boolean = False
	Public Property CistServer As String = ""
	Public Property CistPort As Integer = 0
	Public Property CistVolume As Integer = 0

End Class
End Namespace
