' Describes one device model as plain properties: its ID, name, type, description, and counts of
' channels, inputs, relays, virtual relays, auxiliary inputs and serial ports, plus a CategoryID.
Namespace DataItems
   ''' <summary>
   ''' Specifies the properties of a specific device model
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbModelInfo

      Property ModelID As Integer = 0
      Property Model As String = ""
      Property DevType As Integer = 0
      Property Channels As Integer = 0
      Property InputChannels As Integer = 0
      Property Inputs As Integer = 0
      Property Relays As Integer = 0
      Property VirtRelays As Integer = 0
      Property AuxInputs As Integer = 0
      Property SerialPorts As Integer = 0
      Property ModelDesc As String = ""
      Property CategoryID As Integer = 0

   End Class
End Namespace
