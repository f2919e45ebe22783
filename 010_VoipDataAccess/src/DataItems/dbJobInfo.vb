Namespace DataItems

   ''' <summary>
   ''' Represents a row from the jobs table
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbJobInfo

      ''' <summary>
      ''' Upper limit for JobName. Nothing in this class enforces it, so code that saves a name must
      ''' trim or reject longer ones.
      ''' </summary>
      Public Const MAX_NAME_LENGTH As Integer = 80

#Region " Properties "

      ''' <summary>
      ''' Job Number (Primary key)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property JobNum As Integer = 0

      ''' <summary>
      ''' Job Name
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property JobName As String = ""

      ''' <summary>
      ''' Name configured for Behind The Scenes device
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property LastUploadName As String = ""

      ''' <summary>
      ''' Last time this job was deployed
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property LastUploadTime As String = ""

#End Region

   End Class

End Namespace
