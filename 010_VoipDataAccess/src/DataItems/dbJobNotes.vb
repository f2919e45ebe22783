Namespace DataItems

   ''' <summary>
   ''' Holds the additional information about the job that isn't part of the dbJobInfo object
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbJobNotes

      ''' <summary>
      ''' Matches dbJobInfo.JobNum for the job these notes belong to.
      ''' </summary>
      Property JobNum As Integer = 0
      Property JobNotes As String = ""

   End Class

End Namespace
