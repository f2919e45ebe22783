Namespace DataItems

   ''' <summary>
   ''' Represents the results of an attempt to read the last-deployed channel restrictions from the device memory
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbLockdown

      ''' <summary>
      ''' Key used to access the database record
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property MacNum As String = ""

      ''' <summary>
      ''' Key used to specify the serial number of the device being restricted
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property ItemMac As String = ""

      ''' <summary>
      ''' Key used to specify which input/control code is being restricted
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property ItemIndex As Integer = 0

      ''' <summary>
      ''' Specific control allowed on this input
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property DialCode As String = ""

   End Class

End Namespace
