Option Explicit On
Option Strict On

Imports System.IO

Namespace Global.Nortavio.LogWriters

    ''' <summary>
    ''' Writes timestamped lines to LogFileName, opening and closing the file on each call. An
    ''' empty LogFileName turns logging off. Failures return False instead of throwing.
    ''' </summary>
    Public Class StaticLogWriter

        Private m_Append As Boolean = True
        Private m_LogFileName As String = ""

        ' One lock for all writers, so writers that share a file never open it at the same time.
        Private Shared ReadOnly m_FileLock As New Object

        ' False makes the next write start the file afresh; appending resumes after it.
        Public Property AppendFile() As Boolean
            Get
                Return m_Append
            End Get
            Set(ByVal value As Boolean)
                m_Append = value
            End Set
        End Property

        Public Property LogFileName() As String
            Get
                Return m_LogFileName
            End Get
            Set(ByVal value As String)
                m_LogFileName = If(value, "")
            End Set
        End Property

        Public Function WriteMessage(ByVal msgStr As String) As Boolean
            Try
                If m_LogFileName = "" Then Return False

                Dim tmpStr As String = String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", DateTime.Now) & " " & msgStr
                SyncLock m_FileLock
                    Using sWriter As New StreamWriter(m_LogFileName, m_Append)
                        sWriter.WriteLine(tmpStr)
                    End Using
                    m_Append = True
                End SyncLock
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Function WriteException(ByVal ex As Exception) As Boolean
            Try
                Dim tmpStr As String = ex.Message
                If ex.TargetSite IsNot Nothing Then
                    tmpStr &= " " & ex.TargetSite.DeclaringType.Name & " " & ex.TargetSite.Name
                End If
                Return WriteMessage(tmpStr)
            Catch
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' A file stream for a log that, when a write would take the file past MaxLength, renames it
    ''' to the first numbered backup (name.1.ext, older ones move up to name.2.ext and so on, at
    ''' most MaxCount kept) and goes on in a new empty file.
    ''' </summary>
    Public Class FileStreamWithBackup
        Inherits Stream

        Private ReadOnly m_FileName As String
        Private ReadOnly m_MaxLength As Long
        Private ReadOnly m_MaxCount As Integer
        Private ReadOnly m_Share As FileShare
        Private m_Stream As FileStream

        Public Sub New(ByVal FileName As String, ByVal MaxLength As Long, ByVal MaxCount As Integer, _
                       ByVal Mode As FileMode, ByVal Share As FileShare)
            m_FileName = Path.GetFullPath(FileName)
            m_MaxLength = MaxLength
            m_MaxCount = MaxCount
            m_Share = Share
            m_Stream = New FileStream(m_FileName, Mode, FileAccess.Write, Share)
        End Sub

        Private Function BackupFileName(ByVal Index As Integer) As String
            Return Path.Combine(Path.GetDirectoryName(m_FileName), _
                                Path.GetFileNameWithoutExtension(m_FileName) & "." & Index.ToString & Path.GetExtension(m_FileName))
        End Function

        Private Sub RollOver()
            m_Stream.Close()
            If m_MaxCount > 0 Then
                If File.Exists(BackupFileName(m_MaxCount)) Then File.Delete(BackupFileName(m_MaxCount))
                For Index As Integer = m_MaxCount - 1 To 1 Step -1
                    If File.Exists(BackupFileName(Index)) Then File.Move(BackupFileName(Index), BackupFileName(Index + 1))
                Next
                File.Move(m_FileName, BackupFileName(1))
            Else
                File.Delete(m_FileName)
            End If
            m_Stream = New FileStream(m_FileName, FileMode.Create, FileAccess.Write, m_Share)
        End Sub

        Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            ' An empty file takes any write, so one entry longer than MaxLength still lands.
            If m_MaxLength > 0 AndAlso m_Stream.Length > 0 AndAlso m_Stream.Length + count > m_MaxLength Then
                RollOver()
            End If
            m_Stream.Write(buffer, offset, count)
        End Sub

        Public Overrides Sub Flush()
            m_Stream.Flush()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso m_Stream IsNot Nothing Then m_Stream.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return m_Stream.CanWrite
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Long
            Get
                Return m_Stream.Length
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Return m_Stream.Position
            End Get
            Set(ByVal value As Long)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
            Throw New NotSupportedException()
        End Function

        Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub SetLength(ByVal value As Long)
            Throw New NotSupportedException()
        End Sub

    End Class

    ''' <summary>
    ''' A trace listener that starts each line with the date and time; with AddBlankLines each
    ''' WriteLine entry is followed by a blank line.
    ''' </summary>
    Public Class DatedTextTraceListener
        Inherits TextWriterTraceListener

        Private m_AddBlankLines As Boolean = False
        Private m_AtLineStart As Boolean = True

        Public Sub New(ByVal LogStream As Stream)
            MyBase.New(LogStream)
        End Sub

        Public Property AddBlankLines() As Boolean
            Get
                Return m_AddBlankLines
            End Get
            Set(ByVal value As Boolean)
                m_AddBlankLines = value
            End Set
        End Property

        Private Function DatePrefix() As String
            Return String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss} ", DateTime.Now)
        End Function

        Public Overrides Sub Write(ByVal message As String)
            If m_AtLineStart Then message = DatePrefix() & message
            MyBase.Write(message)
            m_AtLineStart = False
        End Sub

        Public Overrides Sub WriteLine(ByVal message As String)
            If m_AtLineStart Then message = DatePrefix() & message
            MyBase.WriteLine(message)
            If m_AddBlankLines Then MyBase.WriteLine("")
            m_AtLineStart = True
        End Sub

    End Class

End Namespace
