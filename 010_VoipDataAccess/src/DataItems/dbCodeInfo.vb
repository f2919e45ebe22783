' Pairs a dial code with its description, both defaulting empty.
Namespace DataItems
Public Class dbCodeInfo

#Region "Public Properties"

	Public Property DialCode As String = ""
	Public Property Description As String = ""

#End Region

End Class
End Namespace
