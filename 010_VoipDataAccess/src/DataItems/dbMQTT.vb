Namespace DataItems
   ''' <summary>
   ''' Holds data necessary to configure the optional MQTT messaging setup on an 848(A/T)
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbMQTT

      ''' <summary>
      ''' Primary key to access the record (serial number of 848)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property MacNum As String = ""
      Property MQTTEnabled As Boolean = False
      Property MQTTServer As String = ""
      ''' <summary>
      ''' The default of 0 is not a port a client can connect to, so a real port must be set
      ''' whenever MQTTEnabled is True.
      ''' </summary>
      Property MQTTPort As Integer = 0
      ''' <summary>
      ''' For future use
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property UserName As String = ""
      ''' <summary>
      ''' For future use
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property Passwd As String = ""
      ''' <summary>
      ''' Topic and AreaID are stored as given. Nothing here checks their format or that they are
      ''' filled in.
      ''' </summary>
      Property Topic As String = ""
      Property AreaID As String = ""

   End Class

End Namespace
