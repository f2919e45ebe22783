' Wraps each network adapter on the machine into a small record holding its id, description,
' status, type and first IPv4 address, and skips loopback and tunnel adapters. Shared helpers list
' the adapters through NetworkInterface.GetAllNetworkInterfaces and fill in the address through
' GetInterfaceAddress. GetCurrentInterface chooses the adapter whose id matches the one read
' through GetStringFromReg. GetLocalIPAddress reads that choice and raises the shared
' GotLocalIPAddress event with the result. Errors are written to Trace and swallowed, so callers
' get empty lists, Nothing or defaults instead of exceptions.
Option Explicit On
Option Strict On

Imports System.Net.Sockets
Imports System.Net.NetworkInformation

Friend Class clsNetInterface

	Public Sub New()
		ID = ""
		MainDesc = ""
		IPAddr = Nothing
		Status = OperationalStatus.Unknown
		InterfaceType = NetworkInterfaceType.Unknown
	End Sub

	Public Property ID() As String
	Public Property MainDesc() As String
	Public Property IPAddr() As System.Net.IPAddress
	Public Property Status() As OperationalStatus
	Public Property InterfaceType() As NetworkInterfaceType
	Public ReadOnly Property StatusDesc() As String
		Get
			Dim Res As String = ""
			Try
				' IsDefined guards against numeric values outside the enum, so those give an empty
				' string.
				If [Enum].IsDefined(GetType(OperationalStatus), Status) Then
					Res = [Enum].GetName(GetType(OperationalStatus), Status)
				End If
			Catch ex As Exception
			End Try
			Return Res
		End Get
	End Property
	Public ReadOnly Property TypeDesc() As String
		Get
			Dim Res As String = ""
			Try
				' Unknown is treated like an undefined value, so ToString adds no type prefix for
				' it.
				If InterfaceType <> NetworkInterfaceType.Unknown Then
					If [Enum].IsDefined(GetType(NetworkInterfaceType), InterfaceType) Then
						Res = [Enum].GetName(GetType(NetworkInterfaceType), InterfaceType)
					End If
				End If
			Catch ex As Exception
			End Try
			Return Res
		End Get
	End Property

	Public Overrides Function ToString() As String
		Dim Res As String
		If String.IsNullOrWhiteSpace(MainDesc) Then
			Res = "Network Interface"
		Else
			Res = MainDesc
		End If

		' For example, an Ethernet adapter described as "Adapter A" gives "Ethernet : Adapter A",
		' and an Unknown adapter with a blank description gives "Network Interface".
		Dim TypeDesc As String = Me.TypeDesc
		If Not (String.IsNullOrWhiteSpace(TypeDesc)) Then
			Res = TypeDesc & " : " & Res
		End If

		Return Res
	End Function

	' ======================================================================
	' ======================================================================
	Public Shared Event GotLocalIPAddress(sender As Object, e As System.Net.IPAddress)
	' ======================================================================
	' ======================================================================
	Public Shared Function GetAllInterfaces() As List(Of clsNetInterface)
		Dim Res As New List(Of clsNetInterface)

		Try
			For Each NInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
				' Skip the loopback interface
				If NInterface.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso NInterface.NetworkInterfaceType <> NetworkInterfaceType.Tunnel Then
					Dim NewItem As New clsNetInterface
					NewItem.ID = NInterface.Id
					NewItem.MainDesc = NInterface.Description
					NewItem.Status = NInterface.OperationalStatus
					NewItem.InterfaceType = NInterface.NetworkInterfaceType
					' IPAddr stays Nothing when the adapter has no suitable IPv4 address, whereas
					' GetCurrentInterface substitutes IPAddress.Any.
					NewItem.IPAddr = GetInterfaceAddress(NInterface)
					Res.Add(NewItem)
				End If
			Next
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return Res
	End Function

	Public Shared Function GetCurrentInterface() As clsNetInterface
		Dim CurItem As clsNetInterface = Nothing
		Dim MatchItem As clsNetInterface = Nothing

		Try
			Dim MatchID As String = GetStringFromReg(REG_KEY_NETWORK_INTERFACE, "")

			For Each NInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
				' Skip the loopback interface
				If NInterface.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso NInterface.NetworkInterfaceType <> NetworkInterfaceType.Tunnel Then
					CurItem = New clsNetInterface
					CurItem.ID = NInterface.Id
					CurItem.MainDesc = NInterface.Description
					CurItem.Status = NInterface.OperationalStatus
					CurItem.InterfaceType = NInterface.NetworkInterfaceType

					Dim CurAddress As System.Net.IPAddress = GetInterfaceAddress(NInterface)
					CurItem.IPAddr = If(CurAddress, System.Net.IPAddress.Any)

					' An exact id match wins and ends the scan. Otherwise the first adapter seeds
					' the choice, and a later Up adapter replaces one that is not Up. With
					' adapters Down A, Up B, Up C and no stored id, B is returned.
					If Len(MatchID) > 0 And StrComp(MatchID, CurItem.ID, CompareMethod.Binary) = 0 Then
						MatchItem = CurItem
						Exit For
					ElseIf MatchItem Is Nothing Then
						MatchItem = CurItem
					ElseIf CurItem.Status = OperationalStatus.Up AndAlso MatchItem.Status <> OperationalStatus.Up Then
						MatchItem = CurItem
					End If
				End If
			Next

			' Return the current matching interface
			Return MatchItem
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			' Any failure during the scan yields Nothing, so callers must check before using the
			' result.
			Return Nothing
		End Try
	End Function

	Public Shared Function GetInterfaceStatus(InterfaceID As String) As OperationalStatus
		Dim Res As OperationalStatus = OperationalStatus.Unknown

		Try
			For Each NInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
				' The binary comparison is case-sensitive. An id that matches no adapter leaves
				' the result as Unknown.
				If StrComp(NInterface.Id, InterfaceID, CompareMethod.Binary) = 0 Then
					Res = NInterface.OperationalStatus
					Exit For
				End If
			Next

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return Res
	End Function

	Public Shared Function GetLocalIPAddress() As System.Net.IPAddress
		Dim Res As System.Net.IPAddress = System.Net.IPAddress.Any
		Try
			Dim Item As clsNetInterface = GetCurrentInterface()
			If Item IsNot Nothing AndAlso Item.IPAddr IsNot Nothing Then
				Res = Item.IPAddr
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			' Raising the event in Finally means subscribers are told the result even when the
			' lookup failed, in which case they receive 0.0.0.0.
			RaiseEvent GotLocalIPAddress(My.Application, Res)
		End Try
		Return Res
	End Function
	Private Shared Function GetInterfaceAddress(NInterface As System.Net.NetworkInformation.NetworkInterface) As System.Net.IPAddress
		Dim Res As System.Net.IPAddress = Nothing

		Try
			If NInterface IsNot Nothing Then
				Dim IPProperties As System.Net.NetworkInformation.IPInterfaceProperties = NInterface.GetIPProperties
				If IPProperties.UnicastAddresses.Count > 0 Then
					For Each UIPInfo As System.Net.NetworkInformation.UnicastIPAddressInformation In IPProperties.UnicastAddresses
						' Takes the first non-loopback IPv4 unicast address and ignores IPv6
						' entries.
						If Not (System.Net.IPAddress.IsLoopback(UIPInfo.Address)) AndAlso UIPInfo.Address.AddressFamily = AddressFamily.InterNetwork Then
							Res = UIPInfo.Address
							Exit For
						End If
					Next
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return Res
	End Function
End Class
