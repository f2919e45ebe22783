Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports FluentFTP
Imports Renci.SshNet
Imports Renci.SshNet.Common

''' <summary>
''' Log lines of the file clients, written into the log of the caller's log writer.
''' </summary>
Friend Class ClientLog

    ''' <summary>
    ''' Wraps the FluentFTP and SSH.NET clients for one device at a time and maps connect failures
    ''' to ConnectResults. ClientLog passes messages to an optional writer and is shared by the
    ''' client classes that create these transfers. FtpTransfer holds one FtpClient. SshTransfer
    ''' holds an SSH session beside either an SCP or an SFTP client, all built from one
    ''' ConnectionInfo, and keeps a remote folder in m_Dir that file paths and commands are resolved
    ''' against. Both Open methods close any earlier connection first, and on failure they close
    ''' again and classify the error with LoginFailure.
    ''' </summary>
    Private m_Writer As Nortavio.LogWriters.StaticLogWriter = Nothing

    Public Sub SetWriter(ByVal Writer As Nortavio.LogWriters.StaticLogWriter)
        m_Writer = Writer
    End Sub

    Public Sub Write(ByVal Message As String)
        ' Messages are dropped while no writer is set.
        If m_Writer IsNot Nothing Then m_Writer.WriteMessage(Message)
    End Sub

End Class

''' <summary>
''' FTP transfers with one device through FluentFTP.
''' </summary>
Friend Class FtpTransfer

    Private m_Client As FtpClient = Nothing
    Private ReadOnly m_Log As ClientLog

    Public Sub New(ByVal Log As ClientLog)
        m_Log = Log
    End Sub

    ''' <summary>
    ''' Connects and logs in. A refused login gives Failed; no answer gives TimeOut.
    ''' </summary>
    Public Function Open(ByVal Settings As ClientSettings) As ConnectResults
        Close()
        Try
            ' A port of zero or less falls back to FTP_PORT.
            Dim Port As Integer = If(Settings.Port > 0, Settings.Port, FTP_PORT)
            m_Client = New FtpClient(Settings.IPAddr, Settings.UserName, Settings.Password, Port)
            m_Client.Config.ConnectTimeout = Settings.ConnectTimeout
            m_Client.Config.DataConnectionConnectTimeout = Settings.ConnectTimeout
            ' Called after the client exists, because SetTimeout does nothing while m_Client is
            ' Nothing.
            SetTimeout(Settings.CommandTimeout)
            ' Active mode uses PORT data connections, and otherwise the connections are passive.
            ' The ASCII or binary choice applies to uploads and downloads alike.
            m_Client.Config.DataConnectionType = If(Settings.ActiveMode, FtpDataConnectionType.PORT, FtpDataConnectionType.PASV)
            m_Client.Config.UploadDataType = If(Settings.AsciiMode, FtpDataType.ASCII, FtpDataType.Binary)
            m_Client.Config.DownloadDataType = m_Client.Config.UploadDataType
            m_Client.Connect()
            m_Log.Write(String.Format("FTP login to {0}:{1} accepted", Settings.IPAddr, Port))
            Return ConnectResults.Okay
        Catch ex As Exception
            ' Closing leaves m_Client as Nothing, so IsOpen is False after a failed login.
            Close()
            Return LoginFailure(ex, m_Log)
        End Try
    End Function

    Public Sub SetTimeout(ByVal Timeout As Integer)
        ' Zero or less keeps FluentFTP's own timeouts.
        If m_Client Is Nothing OrElse Timeout <= 0 Then Exit Sub
        m_Client.Config.ReadTimeout = Timeout
        m_Client.Config.DataConnectionReadTimeout = Timeout
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return m_Client IsNot Nothing AndAlso m_Client.IsConnected
        End Get
    End Property

    Public Function ChangeDirectory(ByVal RemoteDir As String, ByVal CheckForDir As Boolean) As Boolean
        ' Checking first turns a missing folder into a logged False instead of an exception from
        ' SetWorkingDirectory.
        If CheckForDir AndAlso Not m_Client.DirectoryExists(RemoteDir) Then
            m_Log.Write("Directory not found: " & RemoteDir)
            Return False
        End If
        m_Client.SetWorkingDirectory(RemoteDir)
        Return True
    End Function

    Public Function GetFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByRef MissingFile As Boolean) As Boolean
        ' MissingFile is set only here; a download that fails for another reason gives False and
        ' leaves MissingFile unchanged.
        If Not m_Client.FileExists(RemoteFile) Then
            MissingFile = True
            Return False
        End If
        ' Any status other than Success, such as a skipped download, counts as failure.
        Return m_Client.DownloadFile(LocalPath, RemoteFile, FtpLocalExists.Overwrite) = FtpStatus.Success
    End Function

    Public Function PutFile(ByVal LocalPath As String, ByVal RemoteFile As String) As Boolean
        Return m_Client.UploadFile(LocalPath, RemoteFile, FtpRemoteExists.Overwrite) = FtpStatus.Success
    End Function

    Public Function PutBytes(ByVal Data As Byte(), ByVal RemoteFile As String) As Boolean
        Return m_Client.UploadBytes(Data, RemoteFile, FtpRemoteExists.Overwrite) = FtpStatus.Success
    End Function

    Public Sub Close()
        ' Errors while disconnecting are ignored, so m_Client is always cleared afterwards.
        Try
            If m_Client IsNot Nothing Then
                If m_Client.IsConnected Then m_Client.Disconnect()
                m_Client.Dispose()
            End If
        Catch ex As Exception
        End Try
        m_Client = Nothing
    End Sub

    ''' <summary>
    ''' Sorts a failed connect: a refused password is Failed, anything else TimeOut.
    ''' </summary>
    Friend Shared Function LoginFailure(ByVal ex As Exception, ByVal Log As ClientLog) As ConnectResults
        Dim Inner As Exception = ex
        ' Unwraps nested AggregateException layers down to the first other exception, so a wrapped
        ' authentication error is still recognised.
        Do While TypeOf Inner Is AggregateException AndAlso Inner.InnerException IsNot Nothing
            Inner = Inner.InnerException
        Loop
        Log.Write("Connect failed: " & Inner.Message)
        ' The exception types of both libraries are matched here because the SSH path reuses this
        ' method.
        If TypeOf Inner Is Exceptions.FtpAuthenticationException OrElse TypeOf Inner Is SshAuthenticationException Then
            Return ConnectResults.Failed
        End If
        Return ConnectResults.TimeOut
    End Function

End Class

''' <summary>
''' SCP or SFTP transfers with one device through SSH.NET, with an SSH session beside them for
''' folder checks and commands.
''' </summary>
Friend Class SshTransfer

    Private m_Ssh As SshClient = Nothing
    Private m_Scp As ScpClient = Nothing
    Private m_Sftp As SftpClient = Nothing
    ''' <summary>
    ''' Remote folder set by ChangeDirectory, held as the absolute path the server reported. When it
    ''' is empty, paths and commands are used as given.
    ''' </summary>
    Private m_Dir As String = ""
    Private ReadOnly m_Log As ClientLog

    Public Sub New(ByVal Log As ClientLog)
        m_Log = Log
    End Sub

    ''' <summary>
    ''' Connects and logs in for SFTP (UseSftp) or SCP.
    ''' </summary>
    Public Function Open(ByVal Settings As ClientSettings, ByVal UseSftp As Boolean) As ConnectResults
        Close()
        Try
            Dim Port As Integer = If(Settings.Port > 0, Settings.Port, SSH_PORT)
            ' The SSH session and the transfer client share this ConnectionInfo, so both log in
            ' with the same user and password.
            Dim Info As New ConnectionInfo(Settings.IPAddr, Port, Settings.UserName, New PasswordAuthenticationMethod(Settings.UserName, Settings.Password))
            ' At least one second: a ConnectTimeout of 0 gives 1000 ms, and 5000 stays 5000 ms.
            Info.Timeout = TimeSpan.FromMilliseconds(Math.Max(Settings.ConnectTimeout, 1000))
            m_Ssh = New SshClient(Info)
            ' The SSH session connects before the transfer client, so a refused password fails
            ' here and no transfer client is made.
            m_Ssh.Connect()
            If UseSftp Then
                m_Sftp = New SftpClient(Info)
                m_Sftp.Connect()
            Else
                m_Scp = New ScpClient(Info)
                m_Scp.Connect()
            End If
            SetTimeout(Settings.CommandTimeout)
            ' Cleared so that a folder from an earlier session does not prefix the new session's
            ' paths.
            m_Dir = ""
            m_Log.Write(String.Format("{0} login to {1}:{2} accepted ({3})", If(UseSftp, "SFTP", "SCP"), Settings.IPAddr, Port, ServerVersion))
            Return ConnectResults.Okay
        Catch ex As Exception
            Close()
            Return FtpTransfer.LoginFailure(ex, m_Log)
        End Try
    End Function

    Public ReadOnly Property ServerVersion As String
        Get
            If m_Ssh Is Nothing OrElse m_Ssh.ConnectionInfo Is Nothing Then Return String.Empty
            Return m_Ssh.ConnectionInfo.ServerVersion
        End Get
    End Property

    Public Sub SetTimeout(ByVal Timeout As Integer)
        If Timeout <= 0 Then Exit Sub
        Dim Span As TimeSpan = TimeSpan.FromMilliseconds(Timeout)
        ' Sets the operation timeout of whichever transfer client exists; values of zero or less
        ' were already ignored above.
        If m_Scp IsNot Nothing Then m_Scp.OperationTimeout = Span
        If m_Sftp IsNot Nothing Then m_Sftp.OperationTimeout = Span
    End Sub

    Public ReadOnly Property IsOpen As Boolean
        Get
            ' Checks only the SSH session, not the SCP or SFTP client.
            Return m_Ssh IsNot Nothing AndAlso m_Ssh.IsConnected
        End Get
    End Property

    Public Function ChangeDirectory(ByVal RemoteDir As String) As Boolean
        If m_Sftp IsNot Nothing Then
            m_Sftp.ChangeDirectory(RemoteDir)
            ' WorkingDirectory gives the absolute path the server resolved. A missing folder
            ' throws from ChangeDirectory, and the exception reaches the caller.
            m_Dir = m_Sftp.WorkingDirectory
            Return True
        End If
        Dim Output As String = ""
        ' RunCommand prefixes the current folder, so relative names resolve from it. With m_Dir
        ' "/a" and RemoteDir "b", the command is "cd '/a' && cd 'b' && pwd" and m_Dir becomes
        ' "/a/b" once the trailing newline of pwd is trimmed.
        If RunCommand("cd " & Quote(RemoteDir) & " && pwd", Output) Then
            m_Dir = Output.Trim
            Return True
        End If
        m_Log.Write("Directory not found: " & RemoteDir)
        Return False
    End Function

    Public Function GetFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByRef MissingFile As Boolean) As Boolean
        Dim RemotePath As String = FullPath(RemoteFile)
        Try
            ' File.Create makes or empties the local file before the download. It sits inside the
            ' Try, so a local file error also gives False.
            Using Local As FileStream = File.Create(LocalPath)
                If m_Sftp IsNot Nothing Then
                    m_Sftp.DownloadFile(RemotePath, Local)
                Else
                    m_Scp.Download(RemotePath, Local)
                End If
            End Using
            Return True
        Catch ex As Exception
            ' SFTP reports a missing file by exception type, while SCP reports it only through the
            ' message text, so both are checked.
            If TypeOf ex Is SftpPathNotFoundException OrElse ex.Message.IndexOf("No such file", StringComparison.OrdinalIgnoreCase) >= 0 Then
                MissingFile = True
            End If
            m_Log.Write(String.Format("Get {0} failed: {1}", RemotePath, ex.Message))
            Try
                ' Removes the partial local file; any failure to delete it is ignored.
                File.Delete(LocalPath)
            Catch
            End Try
            Return False
        End Try
    End Function

    Public Function PutFile(ByVal LocalPath As String, ByVal RemoteFile As String) As Boolean
        ' The local file is opened outside PutStream's Try, so a missing local file throws to the
        ' caller.
        Using Local As FileStream = File.OpenRead(LocalPath)
            Return PutStream(Local, RemoteFile)
        End Using
    End Function

    Public Function PutBytes(ByVal Data As Byte(), ByVal RemoteFile As String) As Boolean
        Using Local As New MemoryStream(Data)
            Return PutStream(Local, RemoteFile)
        End Using
    End Function

    Private Function PutStream(ByVal Source As Stream, ByVal RemoteFile As String) As Boolean
        Dim RemotePath As String = FullPath(RemoteFile)
        Try
            If m_Sftp IsNot Nothing Then
                ' True lets SFTP replace an existing remote file.
                m_Sftp.UploadFile(Source, RemotePath, True)
            Else
                m_Scp.Upload(Source, RemotePath)
            End If
            Return True
        Catch ex As Exception
            m_Log.Write(String.Format("Put {0} failed: {1}", RemotePath, ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one command in the current folder; True when it exits with 0.
    ''' </summary>
    Public Function RunCommand(ByVal CommandStr As String, ByRef ResultStr As String) As Boolean
        ResultStr = String.Empty
        If m_Ssh Is Nothing Then Return False
        Dim Text As String = CommandStr
        ' Each SshCommand starts without the state of earlier ones, so the folder is set again in
        ' front of every command. With m_Dir "/etc/x", the command "ls" runs as "cd '/etc/x' &&
        ' ls".
        If Not String.IsNullOrEmpty(m_Dir) Then Text = "cd " & Quote(m_Dir) & " && " & CommandStr
        Using Cmd As SshCommand = m_Ssh.CreateCommand(Text)
            Cmd.Execute()
            ResultStr = Cmd.Result
            ' ResultStr is filled before the exit status is checked, so output is returned even
            ' when the command fails.
            Return Cmd.ExitStatus = 0
        End Using
    End Function

    Private Function FullPath(ByVal RemoteFile As String) As String
        ' Absolute names and an unset folder pass through unchanged. Otherwise one slash joins the
        ' two, so "/cfg/" and "a.txt" give "/cfg/a.txt".
        If RemoteFile.StartsWith("/") OrElse String.IsNullOrEmpty(m_Dir) Then Return RemoteFile
        Return m_Dir.TrimEnd("/"c) & "/" & RemoteFile
    End Function

    Public Sub Close()
        ' SCP and SFTP are closed before the SSH session, each in its own Try, so a failure in one
        ' still lets the others close. m_Dir is left as it is for Open to reset.
        For Each Client As BaseClient In New BaseClient() {m_Scp, m_Sftp, m_Ssh}
            Try
                If Client IsNot Nothing Then
                    If Client.IsConnected Then Client.Disconnect()
                    Client.Dispose()
                End If
            Catch ex As Exception
            End Try
        Next
        m_Scp = Nothing
        m_Sftp = Nothing
        m_Ssh = Nothing
    End Sub

    ''' <summary>
    ''' Puts a value in single quotes for the device shell.
    ''' </summary>
    Friend Shared Function Quote(ByVal Value As String) As String
        ' Each embedded quote becomes '\'', which ends the quoted text, adds an escaped quote and
        ' reopens the quotes: a'b becomes 'a'\''b'.
        Return "'" & Value.Replace("'", "'\''") & "'"
    End Function

End Class
