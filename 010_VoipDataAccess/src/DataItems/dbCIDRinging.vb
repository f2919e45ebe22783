' Plain holder of MacNum, FromMin, FromMax and Destination strings, defaulting empty.
Namespace DataItems
Public Class dbCIDRinging

	Public Property MacNum As String = ""
	Public Property FromMin As String = ""
	Public Property FromMax As String = ""
	Public Property Destination As String = ""

End Class
End Namespace
