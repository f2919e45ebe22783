Option Explicit On
Option Strict On

Imports VoipDeviceInfo.DeviceEnums

Friend Class clsRouter

	Public Const VIEW_MULTICAST As Integer = 0
	Public Const VIEW_UNICAST As Integer = 1

	Public Const MANUAL_DESC As String = "Manual"				' Description for addresses not defined in DB
	Public Const ANY_ADDR_DESC As String = "Any Address"		' Description for local listening address 0.0.0.0

	' The current active view
	Private Shared m_ActiveView As Integer = VIEW_MULTICAST
	Public Property ActiveView() As Integer
		Get
			Return m_ActiveView
		End Get
		Set(ByVal value As Integer)
			m_ActiveView = value
		End Set
	End Property

	' The current edit network object
	Private m_MacNum As String = ""
	Private m_MaxUnicastRoutes As Integer
	Private m_LocalNetwork As VoipDataAccess.DataItems.dbNetwork = Nothing
	Private m_IPNames As Dictionary(Of String, String) = Nothing

	' The local network item containing list of network ports (used to display ports)
	Public ReadOnly Property LocalNetwork() As VoipDataAccess.DataItems.dbNetwork
		Get
			Return m_LocalNetwork
		End Get
	End Property

	Public ReadOnly Property MacNum() As String
		Get
			Return m_MacNum
		End Get
	End Property

	Public ReadOnly Property MaxUnicastRoutes() As Integer
		Get
			Return m_MaxUnicastRoutes
		End Get
	End Property

	''' <summary>
	''' All state is cleared first, so a failed call leaves nothing from a previously loaded
	''' device.
	''' </summary>
	Public Function InitializeData(ItemMac As String) As Boolean
		Try
			Dim Res As Boolean = True

			m_MacNum = ""
			m_MaxUnicastRoutes = 0
			m_LocalNetwork = Nothing
			m_IPNames = Nothing

			' A missing MAC skips the network and route loads, but IP names are still loaded
			' and False is returned.
			If ItemMac Is Nothing Then
				Res = False
			ElseIf ItemMac.Length = 0 Then
				Res = False
			Else
				' m_MacNum must be set here, before InitializeMaxUnicastRoutes, which reads
				' the field rather than its parameter.
				m_MacNum = ItemMac

				' NOTE: MaxUnicastRoutes uses LocalNetwork.IPAddr to determine if maxroutes is 1
				'		and adjusts the value accordingly.  Therefore, LocalNetwork must be loaded
				'		before the maxroutes value
				If Not (InitializeLocalNetwork(ItemMac)) Then
					Res = False
				End If

				' Each step runs even if an earlier one failed. The result is False if any of
				' them failed.
				If Not (InitializeMaxUnicastRoutes(ItemMac)) Then
					Res = False
				End If
			End If

			If Not (InitializeIPNames()) Then
				Res = False
			End If

			Return Res
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	' Initialize the local network information
	Private Function InitializeLocalNetwork(ItemMac As String) As Boolean
		Dim Res As Boolean
		Try

			Res = True

			' On failure the Finally block resets m_LocalNetwork to Nothing, so callers never
			' see a partly loaded item.
			If Not (modVIPTool.dbAccess.Network_GetItem(m_LocalNetwork, ItemMac)) Then
				Res = False								' Failed to retrieve network item

			Else
				' If DHCP is enabled, then get the address from the box item
				If m_LocalNetwork.EditDHCP Then
					Dim PreferredIPAddr As String = modVIPTool.dbAccess.Boxes_GetIPAddress(ItemMac)
					' The stored EditIP is kept when the box has no defined address.
					If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(PreferredIPAddr) Then
						m_LocalNetwork.EditIP = PreferredIPAddr
					End If
				End If
			End If

			Return Res
		Catch ex As Exception
			Res = False
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			If Res = False Then
				m_LocalNetwork = Nothing
			End If
		End Try
	End Function
	Private Function InitializeIPNames() As Boolean
		Dim Res As Boolean

		Try
			Res = True

			If Not (modVIPTool.dbAccess.Boxes_GetLoadedIPNames(m_IPNames)) Then
				Res = False
			End If

			Return Res
		Catch ex As Exception
			Res = False
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			If Res = False Then
				m_IPNames = Nothing
			End If
		End Try
	End Function
	''' <summary>
	''' m_MaxUnicastRoutes stays 0 when the feature is absent or not positive. A successful
	''' query that returns no feature set still counts as success.
	''' </summary>
	Private Function InitializeMaxUnicastRoutes(ItemMac As String) As Boolean
		Dim Res As Boolean
		Dim MaxRoutes As Integer
		Dim FeatureSet As VoipDeviceInfo.FeatureSet = Nothing

		Try
			Res = True
			m_MaxUnicastRoutes = 0

			Dim IPRouteTypes As List(Of VoipDeviceInfo.DeviceEnums.FeatureTypes) = VoipDeviceInfo.DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.UTM)
			If Not (modVIPTool.dbAccess.Features_GetDeviceSet(FeatureSet, m_MacNum, IPRouteTypes, False)) Then
				Res = False
			ElseIf FeatureSet IsNot Nothing Then
				If FeatureSet.Supports(FeatureTypes.UTM_MaxRoutes) Then
					MaxRoutes = FeatureSet.Item(FeatureTypes.UTM_MaxRoutes).FeatData
					If MaxRoutes > 0 Then
						m_MaxUnicastRoutes = MaxRoutes
					End If
				End If
			End If

			Return Res
		Catch ex As Exception
			Res = False
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	' Verify if a network port can be routed (can be converted to a unicast address)
	Public Function CanRoutePortType(AddrType As NetPortTypes) As Boolean
		Dim Res As Boolean

		Try
			Res = False

			' Control is not routable, even though GetDefaultRouterPort gives it a port.
			Select Case AddrType
				Case NetPortTypes.V2CtlPort, NetPortTypes.V2AudioPort, _
					NetPortTypes.SetupPort, NetPortTypes.SecSetupPort, NetPortTypes.DebugPort, _
					NetPortTypes.DebugSecPort
					Res = True

				Case Else
					Res = False
			End Select

			Return Res

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function

	' Retrieve the default value to be used for a unicast route port
	Public Function GetDefaultRouterPort(AddrType As NetPortTypes) As Integer
		Dim Res As Integer

		Try
			Res = 0

			Select Case AddrType
				Case NetPortTypes.V1CtlPort
					Res = 5096

				Case NetPortTypes.V2CtlPort
					Res = 5099

				Case NetPortTypes.V2AudioPort
					Res = 5098

				Case NetPortTypes.SetupPort
					Res = 5097

				Case NetPortTypes.SecSetupPort
					Res = 5120

				Case NetPortTypes.DebugPort
					Res = 5121

				Case NetPortTypes.DebugSecPort
					Res = 5122

				' A return of 0 means the type has no default route port.
				Case Else
					' Invalid port type
					Res = 0
			End Select

			Return Res

		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return 0
		End Try
	End Function

	Public Function GetLocalAddress(AddrType As NetPortTypes) As String
		Dim Res As String

		Try
			Res = ""

			' Get the current network ip address 
			If m_LocalNetwork IsNot Nothing Then
				Res = m_LocalNetwork.GetAddress(AddrType)
			End If

			Return Res
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return ""
		End Try
	End Function

	Public Function GetLocalPort(AddrType As NetPortTypes) As Integer
		Dim Res As Integer

		Try
			Res = 0

			' Get the local network port
			If m_LocalNetwork IsNot Nothing Then
				Res = m_LocalNetwork.GetPort(AddrType)
			End If

			Return Res
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return 0
		End Try
	End Function

	''' <summary>
	''' Falls back to MANUAL_DESC when no network is loaded or the address and port match no
	''' local port.
	''' </summary>
	Public Function GetMulticastDesc(Addr As String, Port As Integer) As String
		Dim Res As String

		Try
			Res = ""

			' Get the description based on local multicast ports
			If m_LocalNetwork IsNot Nothing Then
				Res = VoipDeviceInfo.DeviceInfo.GetNetPortDesc(m_LocalNetwork.GetNetPortType(Addr, Port))
			End If

			' Check if the manual description should be used instead
			If String.IsNullOrWhiteSpace(Res) Then
				Res = MANUAL_DESC
			End If

			Return Res
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return MANUAL_DESC
		End Try
	End Function

	' Retrieve the description to be used for a unicast address
	Public Function GetUnicastDesc(Addr As String) As String
		Dim Res As String

		Try
			Res = ""

			If Addr = "0.0.0.0" Then
				Res = ANY_ADDR_DESC
			Else
				If m_IPNames IsNot Nothing AndAlso m_IPNames.ContainsKey(Addr) Then
					Res = m_IPNames.Item(Addr)
				End If

				' Unknown or blank-named addresses give MANUAL_DESC. A Nothing address also
				' ends in MANUAL_DESC through the catch.
				If String.IsNullOrWhiteSpace(Res) Then
					Res = MANUAL_DESC
				End If
			End If

			Return Res
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return MANUAL_DESC
		End Try
	End Function

	' Validate if the IP address is the same as the current edit network IP
	Public Function IsLocalAddress(IPAddr As String) As Boolean
		Dim Res As Boolean

		Try
			Res = False

			' If the IP address refers to the same network as the current edit network,
			' then we can use the port values on the current network
			If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(IPAddr) AndAlso m_LocalNetwork IsNot Nothing Then
				' This is a plain string comparison. Under DHCP, EditIP may hold the box's
				' address instead of the stored one.
				If IPAddr = m_LocalNetwork.EditIP Then
					Res = True
				End If
			End If

			Return Res
		Catch ex As Exception
			Trace.WriteLine(ex.ToString())
			Return False
		End Try
	End Function
End Class
