Namespace DataItems
   ''' <summary>
   ''' Represents a preset range of static IP addresses for a particular situation (e.g. construction trailer)
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbIPPool

      ''' <summary>
      ''' Initial IP address available in the DHCP service that will be assigned in the given environment
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property IPAddr As String = ""

      ''' <summary>
      ''' Component of the IP address that will be incremented to assign the next address. MUST be present as a component of Start and End
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property SeqNum As String = ""

   End Class

End Namespace
