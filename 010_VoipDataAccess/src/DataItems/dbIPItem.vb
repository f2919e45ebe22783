Namespace DataItems
   ''' <summary>
   ''' Links a device to a specific static IP address
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbIPItem

      ''' <summary>
      ''' Unique serial number (primary key)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property MacNum As String = ""

      ''' <summary>
      ''' Configured static IP for this device
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property IPAddr As String = ""

   End Class

End Namespace
