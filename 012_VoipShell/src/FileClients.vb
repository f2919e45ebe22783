Imports System.IO

''' <summary>
''' File client for FTP, SFTP and SCP (Insecure, SecureFTP, Secure). FTP goes through FluentFTP,
''' SFTP and SCP through SSH.NET. Only this client runs remote commands.
''' </summary>
Public Class EdtFileClient
    Implements IDisposable

    'Licence of the FTP component, kept as given for the transfers of the program
    Private Shared m_FTPLicense As LicenseInfo = Nothing

    ''' <summary>
    ''' Gives the program a file client per device over FTP, SFTP or SCP, handing each call to an
    ''' FtpTransfer or SshTransfer that writes its failures to the shared ClientLog. EdtFileClient
    ''' chooses the transfer in OpenConnection and holds at most one of m_Ftp and m_Ssh. Each later
    ''' call goes to whichever is set and returns False when neither is, and exceptions from the
    ''' transfers are caught, logged and turned into False. ScpFileClient keeps one SshTransfer for
    ''' its whole life and always opens it in SCP mode. SetLogWriter must come before a call for
    ''' that call's failures to be logged.
    ''' </summary>
    Private ReadOnly m_Log As New ClientLog
    Private m_Ftp As FtpTransfer = Nothing
    Private m_Ssh As SshTransfer = Nothing
    Private m_Timeout As Integer = 0

    Public Shared Sub SetFTPLicense(ByVal License As LicenseInfo)
        m_FTPLicense = License
    End Sub

    Public Sub SetLogWriter(ByVal LogWriter As Nortavio.LogWriters.StaticLogWriter)
        m_Log.SetWriter(LogWriter)
    End Sub

    ''' <summary>
    ''' Connects and logs in with ClientVals.Password over ClientVals.Protocol.
    ''' </summary>
    Public Function OpenConnection(ByVal ClientVals As ClientSettings) As ConnectResults
        ' Closing first keeps only one transfer alive. After a failed open the transfer object
        ' stays but its client is gone, so IsConnectionOpen reports False.
        CloseConnection()
        Select Case ClientVals.Protocol
            Case ShellProtocols.Insecure, ShellProtocols.FTP
                m_Ftp = New FtpTransfer(m_Log)
                Return m_Ftp.Open(ClientVals)
            Case ShellProtocols.SecureFTP, ShellProtocols.SFTP
                m_Ssh = New SshTransfer(m_Log)
                Return m_Ssh.Open(ClientVals, True)
            Case ShellProtocols.Secure, ShellProtocols.SCP
                m_Ssh = New SshTransfer(m_Log)
                Return m_Ssh.Open(ClientVals, False)
        End Select
        ' Any other protocol value falls through to here with no transfer set.
        m_Log.Write("Protocol not supported: " & GetProtocolDesc(ClientVals.Protocol))
        Return ConnectResults.Undefined
    End Function

    Public Function ChangeDirectory(ByVal RemoteDir As String, ByVal CheckForDir As Boolean) As Boolean
        Try
            If m_Ftp IsNot Nothing Then Return m_Ftp.ChangeDirectory(RemoteDir, CheckForDir)
            ' CheckForDir only matters for FTP; the SSH path checks the folder itself and gives
            ' False when it does not exist.
            If m_Ssh IsNot Nothing Then Return m_Ssh.ChangeDirectory(RemoteDir)
        Catch ex As Exception
            m_Log.Write(String.Format("Change directory to {0} failed: {1}", RemoteDir, ex.Message))
        End Try
        Return False
    End Function

    Public Function PerformGetFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByRef MissingFile As Boolean) As Boolean
        Try
            ' Reset first so MissingFile is True only when the transfer found the remote file
            ' absent; a failed download of an existing file leaves it False.
            MissingFile = False
            If m_Ftp IsNot Nothing Then Return m_Ftp.GetFile(LocalPath, RemoteFile, MissingFile)
            If m_Ssh IsNot Nothing Then Return m_Ssh.GetFile(LocalPath, RemoteFile, MissingFile)
        Catch ex As Exception
            m_Log.Write(String.Format("Get {0} failed: {1}", RemoteFile, ex.Message))
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Sends LocalPath as RemoteFile; with AllowRetry a failed transfer is tried once more.
    ''' </summary>
    Public Function PerformPutFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByVal AllowRetry As Boolean) As Boolean
        ' A False result and an exception both lead to the next attempt. With AllowRetry, a first
        ' attempt that throws is logged and the second can still return True.
        For Attempt As Integer = 1 To If(AllowRetry, 2, 1)
            Try
                If m_Ftp IsNot Nothing AndAlso m_Ftp.PutFile(LocalPath, RemoteFile) Then Return True
                If m_Ssh IsNot Nothing AndAlso m_Ssh.PutFile(LocalPath, RemoteFile) Then Return True
            Catch ex As Exception
                m_Log.Write(String.Format("Put {0} failed: {1}", RemoteFile, ex.Message))
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs a command on the device over the SSH session of SFTP or SCP; FTP has none.
    ''' </summary>
    Public Function RunSecureCommand(ByVal CommandStr As String, ByRef ResultStr As String) As Boolean
        ResultStr = String.Empty
        Try
            ' ResultStr gets the command's output even when the command exits non-zero and the
            ' call returns False.
            If m_Ssh IsNot Nothing Then Return m_Ssh.RunCommand(CommandStr, ResultStr)
        Catch ex As Exception
            m_Log.Write(String.Format("Command '{0}' failed: {1}", CommandStr, ex.Message))
        End Try
        Return False
    End Function

    Public Function SendStringToFile(ByVal MsgStr As String, ByVal EncryptString As Boolean, ByVal RemoteFile As String) As Boolean
        Try
            ' With EncryptString the remote file receives the crypt text, not the plain string.
            Dim Data As Byte() = CryptSupport.FileBytes(MsgStr, EncryptString)
            If m_Ftp IsNot Nothing Then Return m_Ftp.PutBytes(Data, RemoteFile)
            If m_Ssh IsNot Nothing Then Return m_Ssh.PutBytes(Data, RemoteFile)
        Catch ex As Exception
            m_Log.Write(String.Format("Write {0} failed: {1}", RemoteFile, ex.Message))
        End Try
        Return False
    End Function

    Public Sub SetTimeout(ByVal Timeout As Integer)
        m_Timeout = Timeout
        ' Both transfers ignore values of zero or less and keep their current timeouts.
        If m_Ftp IsNot Nothing Then m_Ftp.SetTimeout(Timeout)
        If m_Ssh IsNot Nothing Then m_Ssh.SetTimeout(Timeout)
    End Sub

    Public Function IsConnectionOpen() As Boolean
        Return (m_Ftp IsNot Nothing AndAlso m_Ftp.IsOpen) OrElse (m_Ssh IsNot Nothing AndAlso m_Ssh.IsOpen)
    End Function

    Public Function CloseConnection() As Boolean
        ' Can be called with nothing open; the fields are cleared either way, and the method
        ' returns True in every case.
        If m_Ftp IsNot Nothing Then m_Ftp.Close()
        If m_Ssh IsNot Nothing Then m_Ssh.Close()
        m_Ftp = Nothing
        m_Ssh = Nothing
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseConnection()
    End Sub

End Class

''' <summary>
''' File client for SCP (Secure) through SSH.NET.
''' </summary>
Public Class ScpFileClient
    Implements IDisposable

    Private ReadOnly m_Log As New ClientLog
    Private ReadOnly m_Ssh As SshTransfer

    Public Sub New()
        ' The same SshTransfer serves every open, and each Open closes the previous session first.
        m_Ssh = New SshTransfer(m_Log)
    End Sub

    Public Sub SetLogWriter(ByVal LogWriter As Nortavio.LogWriters.StaticLogWriter)
        m_Log.SetWriter(LogWriter)
    End Sub

    Public Function OpenConnection(ByVal ClientVals As ClientSettings) As ConnectResults
        Return m_Ssh.Open(ClientVals, False)
    End Function

    ''' <summary>
    ''' Version text the device's SSH server sent, e.g. "SSH-2.0-dropbear".
    ''' </summary>
    Public ReadOnly Property SshVersion As String
        Get
            ' Empty when no SSH session exists.
            Return m_Ssh.ServerVersion
        End Get
    End Property

    Public Function ChangeDirectory(ByVal RemoteDir As String) As Boolean
        Try
            ' SCP has no SFTP channel, so the folder is checked with a shell cd and remembered for
            ' later paths.
            Return m_Ssh.ChangeDirectory(RemoteDir)
        Catch ex As Exception
            m_Log.Write(String.Format("Change directory to {0} failed: {1}", RemoteDir, ex.Message))
            Return False
        End Try
    End Function

    Public Function PerformGetFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByRef MissingFile As Boolean) As Boolean
        MissingFile = False
        ' SshTransfer.GetFile catches its own transfer errors, so a failure comes back as False
        ' with the partial local file removed.
        Return m_Ssh.GetFile(LocalPath, RemoteFile, MissingFile)
    End Function

    Public Function PerformPutFile(ByVal LocalPath As String, ByVal RemoteFile As String) As Boolean
        Try
            Return m_Ssh.PutFile(LocalPath, RemoteFile)
        Catch ex As Exception
            m_Log.Write(String.Format("Put {0} failed: {1}", RemoteFile, ex.Message))
            Return False
        End Try
    End Function

    Public Function SendStringToFile(ByVal MsgStr As String, ByVal EncryptString As Boolean, ByVal RemoteFile As String) As Boolean
        ' PutBytes logs transfer errors and returns them as False.
        Return m_Ssh.PutBytes(CryptSupport.FileBytes(MsgStr, EncryptString), RemoteFile)
    End Function

    Public Sub SetTimeout(ByVal Timeout As Integer)
        m_Ssh.SetTimeout(Timeout)
    End Sub

    Public Function IsConnectionOpen() As Boolean
        Return m_Ssh.IsOpen
    End Function

    Public Function CloseConnection() As Boolean
        m_Ssh.Close()
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseConnection()
    End Sub

End Class
