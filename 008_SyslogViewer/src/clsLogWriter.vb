' Appends timestamped lines to a text file, opening and closing the file under a shared lock for
' each write. WriteException and WriteMessage use the same timestamp format, the same append flag
' and the same stack option. Neither writes anything while LogFile is empty, and both report
' success or any failure as a Boolean instead of throwing. Each successful write sets AppendFile
' back to True, so setting it to False affects only the next write.
Option Explicit On
Option Strict On

Imports System
Imports System.IO

Friend Class clsLogWriter
	
	Dim m_Append As Boolean = True
	Dim m_LogFile As String = ""
	Dim m_WriteStack As Boolean = False
	
	' this is to lock the file so that only one writer can write at a time. 
	' not doing this would open up the application to a possible lock exception
	Private ReadOnly m_FileLock As Object = New Object
	
	Public Sub New()
		
		Try
			m_Append = True
			m_LogFile = ""
			m_WriteStack = False
			
		Catch ex As Exception
		End Try
		
	End Sub
	
	Public Sub New(ByVal FileName As String)
		
		Try
			m_Append = True
			m_LogFile = FileName
			m_WriteStack = False
			
		Catch ex As Exception
		End Try
		
	End Sub
	
	Public Property AppendFile() As Boolean
		Get
			Return m_Append
		End Get
		Set(ByVal value As Boolean)
			m_Append = value
		End Set
	End Property
	
	Public Property LogFile() As String
		Get
			Return m_LogFile
		End Get
		Set(ByVal value As String)
			m_LogFile = value
		End Set
	End Property
	
	Public Property WriteStack() As Boolean
		Get
			Return m_WriteStack
		End Get
		Set(ByVal value As Boolean)
			m_WriteStack = value
		End Set
	End Property
	
       ''' <summary>
       ''' write an error message
       ''' </summary>
       ''' <param name="ex">the error object to log</param>
       ''' <returns>boolean</returns>
       Public Function WriteException(ByVal ex As Exception) As Boolean
           Dim tmpStr As String
           Dim sWriter As StreamWriter = Nothing

           Try

               ' An empty path means logging is off, and the call returns False without touching
               ' any file.
               If m_LogFile = "" Then Return False

               ' The backslashes escape the slashes and colons, so they stay literal whatever the
               ' culture's date and time separators are.
               tmpStr = String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", System.DateTime.Now) & " " & ex.Message

               If Not ex.TargetSite Is Nothing Then
                   ' TargetSite is the method that threw; its declaring type name and method name
                   ' follow the message.
                   tmpStr &= " " & ex.TargetSite.DeclaringType.Name & " " & ex.TargetSite.Name
               End If

               ' The stack trace is added on the same line after a space, and only when WriteStack
               ' is on.
               If m_WriteStack = True AndAlso ex.StackTrace IsNot Nothing Then
                   tmpStr &= " " & ex.StackTrace
               End If

               SyncLock m_FileLock

                   ' The StreamWriter constructor creates the file if needed; m_Append chooses
                   ' between appending and overwriting.
                   sWriter = New StreamWriter(m_LogFile, m_Append)

                   sWriter.WriteLine(tmpStr)

                   ' With WriteStack on, a blank line separates one entry from the next.
                   If m_WriteStack = True Then
                       sWriter.WriteLine("")
                   End If

                   sWriter.Flush()

                   sWriter.Close()
                   sWriter = Nothing

               End SyncLock

               ' This is reached only after a successful write, so an overwrite requested through
               ' AppendFile is used once.
               m_Append = True

               Return True

           Catch
               ' Any failure, such as an unwritable path, becomes a False result, and the caller
               ' sees no exception.
               Return False
           Finally
               ' If the write threw before Close, the writer is still set here and is closed under
               ' the same lock.
               SyncLock m_FileLock
                   If Not sWriter Is Nothing Then
                       sWriter.Close()
                       sWriter = Nothing
                   End If
               End SyncLock
           End Try

       End Function
	
       ''' <summary>
       ''' write a message 
       ''' </summary>
       ''' <param name="msgStr">the string to log</param>
       ''' <returns>boolean</returns>
       Public Function WriteMessage(ByVal msgStr As String) As Boolean
           Dim tmpStr As String
           Dim sWriter As StreamWriter = Nothing

           Try

               ' This follows the same empty-path rule, format, locking and append reset as
               ' WriteException, with the caller's text in place of the exception details.
               If m_LogFile = "" Then Return False

               tmpStr = String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", System.DateTime.Now) & " " & msgStr

               SyncLock m_FileLock

                   sWriter = New StreamWriter(m_LogFile, m_Append)

                   sWriter.WriteLine(tmpStr)

                   If m_WriteStack = True Then
                       sWriter.WriteLine("")
                   End If

                   sWriter.Flush()

                   sWriter.Close()
                   sWriter = Nothing

               End SyncLock

               m_Append = True

               Return True

           Catch
               Return False
           Finally
               SyncLock m_FileLock
                   If Not sWriter Is Nothing Then
                       sWriter.Close()
                       sWriter = Nothing
                   End If
               End SyncLock
           End Try

       End Function

   End Class
