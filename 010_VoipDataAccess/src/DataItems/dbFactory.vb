' Plain data holder for a device's factory description, with hardware counts as integers and
' firmware, platform and upgrade-script details as strings; it has no behaviour.
Option Explicit On
Option Infer Off

Namespace DataItems

Public Class dbFactory

   Public Property MacNum As String = ""
   Public Property Model As String = ""
   ''' <summary>
   ''' Counts start at 0, so an unfilled object describes a unit with no ports of any kind.
   ''' </summary>
   Public Property Channels As Integer = 0
   Public Property Inputs As Integer = 0
   Public Property Relays As Integer = 0
   Public Property VirtRelays As Integer = 0
   Public Property AuxInputs As Integer = 0
   Public Property SerialPorts As Integer = 0
   Public Property Flashers As Integer = 0
   Public Property InputChannels As Integer = 0
   Public Property InputConfig As Integer = 0
   Public Property FirmwareTag As String = ""
   Public Property PlatformRev As String = ""
   Public Property PlatformTag As String = ""
   Public Property UpgradeScript As String = ""
   Public Property HasScriptTag As Boolean = False

End Class

End Namespace
