Namespace DataItems
   ''' <summary>
   ''' Represents a single file stored in the embedded server of a device
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbManagedFile

      ''' <summary>
      ''' Key used to reference the database primary key (serial number)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property MacNum As String = ""

      ''' <summary>
      ''' Enumerated value indicating the type of file stored in this slot
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property FileType As Integer = 0

      ''' <summary>
      ''' Index of the designated folder in which the file is stored
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property SlotNum As Integer = 0

      ''' <summary>
      ''' Full file name of the stored file
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property FileName As String = ""

      ''' <summary>
      ''' User-entered descriptive text to differentiate similar files
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property Description As String = ""

      ''' <summary>
      ''' Actual size of the stored file in bytes (in the case of multiple versions of files, this is necessary to resend if the version changes)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property FileSize As Integer = 0

   End Class
End Namespace
