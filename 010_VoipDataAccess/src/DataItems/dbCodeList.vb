' Plain holder keyed by MacNum that also carries an item's own ItemMac, index, type, DevType, dial
' code and description.
Namespace DataItems
Public Class dbCodeList
    ' Contains elements from the Codes table.

#Region "Public Properties"

	Public Property MacNum As String = ""
	Public Property ItemMac As String = ""
	Public Property ItemIndex As Integer = 0
	Public Property ItemType As Integer = 0
	Public Property DevType As Integer = 0
	Public Property DialCode As String = ""
	Public Property Description As String = ""

#End Region

End Class
End Namespace
