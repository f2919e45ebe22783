Option Explicit On
Option Strict On

''' <summary>
''' Base of classes that keep a log file of their own work. m_Log is handed on to helper objects
''' (the file clients), so they write into the same log; clearing or moving the log affects
''' them too.
''' </summary>
Public MustInherit Class BaseLogWriter

    Protected m_Log As Nortavio.LogWriters.StaticLogWriter = New Nortavio.LogWriters.StaticLogWriter

    ' The current log path; "" while logging is off.
    Public ReadOnly Property LogFileName() As String
        Get
            If m_Log Is Nothing Then Return ""
            Return m_Log.LogFileName
        End Get
    End Property

    ' Starts a new log at FilePath, replacing an older file of that name at the first write.
    ' An empty path turns logging off.
    Protected Sub InitBaseLogFile(ByVal FilePath As String)
        SetLogFile(FilePath, False)
    End Sub

    ' Logs to FilePath from now on, appending to it or starting it afresh.
    Public Sub SetLogFile(ByVal FilePath As String, ByVal Append As Boolean)
        If m_Log Is Nothing Then Exit Sub
        m_Log.LogFileName = FilePath
        m_Log.AppendFile = Append
    End Sub

    ' Turns logging off until a log file is set again.
    Protected Sub ClearLogFile()
        SetLogFile("", True)
    End Sub

    Protected Function WriteToLog(ByVal msgStr As String) As Boolean
        If m_Log Is Nothing Then Return False
        Return m_Log.WriteMessage(msgStr)
    End Function

    Protected Function WriteException(ByVal ex As Exception) As Boolean
        If m_Log Is Nothing Then Return False
        Return m_Log.WriteException(ex)
    End Function

End Class
