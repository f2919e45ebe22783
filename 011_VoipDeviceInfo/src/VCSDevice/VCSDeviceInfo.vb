' Defines one enumeration of card types, nested in a public module.
Namespace VCSDevice
Public Module VCSDeviceInfo
	Public Enum CardTypes
		''' <summary>
		''' As the first member, None holds the default value 0.
		''' </summary>
		None
		Unknown
		StationTB
		StationOW
		StationSuper
		StationHalf25V
		StationFull25V
	End Enum
End Module
End Namespace
