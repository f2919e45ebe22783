Namespace DataItems

   ''' <summary>
   ''' Represents a dbJobInfo object and adds any additional properties such as notes
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbJobFull
      Inherits dbJobInfo

#Region " Properties "

      ''' <summary>
      ''' Full text (if any)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property JobNotes As String = ""

      ''' <summary>
      ''' List of contact objects associated with this job
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property JobContacts As List(Of dbContactJob) = Nothing

#End Region

   End Class

End Namespace
