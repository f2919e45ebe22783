' Combines a box's identity, capability flags and software version numbers with one channel's dial
' code, description and five volume levels. Every property has a settable default of empty, zero
' or False.
#Region "Imports"

Imports VoipDeviceInfo.VersFuncs
#End Region

Namespace DataItems
Public Class dbChannelVolume

#Region "Public Properties"

	Public Property MacNum As String = ""
	Public Property BoxName As String = ""
	Public Property DevType As Integer = 0
	Public Property IPAddr As String = ""

	Public Property OneWayFlag As Boolean = False
	Public Property LineOutFlag As Boolean = False
	Public Property NumChannels As Integer = 0
	Public Property SoftwareMajor As Integer = 0
	Public Property SoftwareMinor As Integer = 0
	Public Property SoftwareBuild As Integer = 0
	Public Property WasVerified As Boolean = False

	Public Property Channel As Integer = 0
	Public Property DialCode As String = ""
	Public Property Description As String = ""
	Public Property RecVol As Integer = 0
	Public Property XmtVol As Integer = 0
	Public Property PageVol As Integer = 0
	Public Property ExtRecVol As Integer = 0
	Public Property ExtXmtVol As Integer = 0
#End Region

#Region "Public Methods"

	''' <summary>
	''' Reads the auto-property backing fields directly, so the three stored integers reach
	''' BuildVersion in major, minor, build order.
	''' </summary>
	Public Function GetVersion() As Version
		Return BuildVersion(_SoftwareMajor, _SoftwareMinor, _SoftwareBuild)
	End Function
#End Region
End Class
End Namespace
