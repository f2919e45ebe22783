' Stand-in for the third-party EnterpriseDT.Net.Ftp SecureFTPConnection component (no registry serves
' it). It holds only the members 009's job export (Contacts/JobExporter.vb) uses and hands the real
' work on to served packages: FluentFTP for FTP, SSH.NET for SFTP and SCP.
' LicenseOwner and LicenseKey are kept as given; nothing checks them.
' Events are raised on the worker thread that does the connect or transfer.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Threading.Tasks
Imports EnterpriseDT.Net
Imports FluentFTP
Imports Renci.SshNet

Namespace EnterpriseDT.Net.Ftp

    Public Class SecureFTPConnection
        Implements IDisposable

        'Public events
        Public Event BytesTransferred As EventHandler(Of BytesTransferredEventArgs)
        Public Event Uploaded As EventHandler(Of FTPFileTransferEventArgs)

        'Public properties
        Public Property LicenseOwner As String = ""
        Public Property LicenseKey As String = ""
        ''' <summary>
        ''' The value is stored but not read: connecting always logs in here, while the library with
        ''' AutoLogin False connects without logging in.
        ''' </summary>
        Public Property AutoLogin As Boolean = True
        ''' <summary>
        ''' The value is stored but not read, so events always come from the worker thread, while
        ''' the library with this True raises them on the GUI thread when one is available.
        ''' </summary>
        Public Property UseGuiThreadIfAvailable As Boolean = True
        Public Property ServerAddress As String = ""
        Public Property ServerPort As Integer = 21
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property TransferType As FTPTransferType = FTPTransferType.BINARY
        Public Property ServerValidation As SecureFTPServerValidationType = SecureFTPServerValidationType.None
        'Bytes between two BytesTransferred events
        Public Property TransferNotifyInterval As Long = 4096
        'Transfers are tried once; the count is kept as given
        Public Property RetryCount As Integer = 0
        Public Property ConnectMode As FTPConnectMode = FTPConnectMode.PASV
        Public Property Protocol As FileTransferProtocol = FileTransferProtocol.FTP
        'Folder that relative local paths are taken from
        Public Property LocalDirectory As String = ""

        ''' <summary>
        ''' Time-out in milliseconds for connecting and for each reply; 0 waits without limit.
        ''' A change applies to the open connection as well.
        ''' </summary>
        Public Property Timeout As Integer
            Get
                Return m_Timeout
            End Get
            Set(value As Integer)
                m_Timeout = value
                ApplyTimeout()
            End Set
        End Property

        Public ReadOnly Property IsConnected As Boolean
            Get
                Try
                    If Not m_FtpClient Is Nothing Then
                        Return m_FtpClient.IsConnected
                    ElseIf Not m_SshClient Is Nothing Then
                        Return m_SshClient.IsConnected
                    End If
                Catch ex As Exception

                End Try
                Return False
            End Get
        End Property

        'Public methods
        Public Function BeginConnect(callback As AsyncCallback, state As Object) As IAsyncResult
            CreateClient()
            Return StartWork(AddressOf ConnectClient, callback, state)
        End Function

        Public Sub EndConnect(asyncResult As IAsyncResult)
            EndWork(asyncResult)
        End Sub

        Public Function ChangeWorkingDirectory(directory As String) As Boolean
            Select Case Protocol
                Case FileTransferProtocol.FTP
                    GetFtpClient().SetWorkingDirectory(directory)
                Case FileTransferProtocol.SFTP
                    DirectCast(GetSshClient(), SftpClient).ChangeDirectory(directory)
                Case Else
                    'SCP has no directory command: the folder is put before each remote file name
                    GetSshClient()
                    m_ScpDirectory = directory
            End Select
            Return True
        End Function

        Public Function BeginUploadFile(localPath As String, remoteFile As String, callback As AsyncCallback, state As Object) As IAsyncResult
            m_Abort = False
            Return StartWork(Sub() UploadFile(localPath, remoteFile), callback, state)
        End Function

        Public Sub EndUploadFile(asyncResult As IAsyncResult)
            EndWork(asyncResult)
        End Sub

        ''' <summary>
        ''' Stops the running transfer: it ends at its next block with an exception from EndUploadFile.
        ''' With abruptClose the connection is dropped as well, so a transfer that waits on the
        ''' server ends at once.
        ''' </summary>
        Public Sub AbortAsynchronous(abruptClose As Boolean)
            m_Abort = True
            If abruptClose Then
                Close(True)
            End If
        End Sub

        ''' <summary>
        ''' Closes the connection: politely (QUIT / disconnect) or, with abruptClose, by dropping it.
        ''' </summary>
        Public Sub Close(abruptClose As Boolean)
            Dim OldFtp As FtpClient = Interlocked.Exchange(m_FtpClient, Nothing)
            Dim OldSsh As BaseClient = Interlocked.Exchange(m_SshClient, Nothing)

            Try
                If Not OldFtp Is Nothing Then
                    OldFtp.Config.DisconnectWithQuit = Not abruptClose
                    OldFtp.Dispose()
                End If
            Catch ex As Exception

            End Try
            Try
                If Not OldSsh Is Nothing Then
                    If Not abruptClose AndAlso OldSsh.IsConnected Then
                        OldSsh.Disconnect()
                    End If
                    OldSsh.Dispose()
                End If
            Catch ex As Exception

            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close(True)
        End Sub

        'Private methods
        Private Sub CreateClient()
            Close(True)
            m_ScpDirectory = ""

            Select Case Protocol
                Case FileTransferProtocol.FTP
                    Dim Client As New FtpClient(ServerAddress)
                    Client.Port = ServerPort
                    Client.Credentials = New NetworkCredential(UserName, Password)
                    If ConnectMode = FTPConnectMode.ACTIVE Then
                        Client.Config.DataConnectionType = FtpDataConnectionType.PORT
                    Else
                        Client.Config.DataConnectionType = FtpDataConnectionType.PASV
                    End If
                    If TransferType = FTPTransferType.ASCII Then
                        Client.Config.UploadDataType = FtpDataType.ASCII
                    Else
                        Client.Config.UploadDataType = FtpDataType.Binary
                    End If
                    m_FtpClient = Client
                Case FileTransferProtocol.SFTP, FileTransferProtocol.SCP
                    'ServerValidation None: the server's host key is taken as it comes
                    Dim Info As New ConnectionInfo(ServerAddress, ServerPort, UserName, New PasswordAuthenticationMethod(UserName, Password))
                    If Protocol = FileTransferProtocol.SFTP Then
                        m_SshClient = New SftpClient(Info)
                    Else
                        m_SshClient = New ScpClient(Info)
                    End If
                Case Else
                    Throw New NotSupportedException("Unsupported file transfer protocol " & CInt(Protocol))
            End Select
            ApplyTimeout()
        End Sub

        Private Sub ConnectClient()
            'AutoLogin: both clients log in as part of connecting
            Try
                If Not m_FtpClient Is Nothing Then
                    m_FtpClient.Connect()
                Else
                    GetSshClient().Connect()
                End If
            Catch ex As Exception
                'A refused login leaves the socket open: drop it, so IsConnected is False
                Close(True)
                Throw
            End Try
        End Sub

        Private Sub ApplyTimeout()
            Try
                Dim Ms As Integer = If(m_Timeout > 0, m_Timeout, System.Threading.Timeout.Infinite)
                Dim Client As FtpClient = m_FtpClient
                If Not Client Is Nothing Then
                    'FluentFTP: connect 0 is the system's own limit; reads take the longest wait it allows
                    Client.Config.ConnectTimeout = Math.Max(Ms, 0)
                    Client.Config.DataConnectionConnectTimeout = Math.Max(Ms, 0)
                    Client.Config.ReadTimeout = If(Ms > 0, Ms, Integer.MaxValue)
                    Client.Config.DataConnectionReadTimeout = If(Ms > 0, Ms, Integer.MaxValue)
                End If
                Dim Ssh As BaseClient = m_SshClient
                If Not Ssh Is Nothing Then
                    Ssh.ConnectionInfo.Timeout = TimeSpan.FromMilliseconds(Ms)
                    If TypeOf Ssh Is SftpClient Then
                        DirectCast(Ssh, SftpClient).OperationTimeout = TimeSpan.FromMilliseconds(Ms)
                    ElseIf TypeOf Ssh Is ScpClient Then
                        DirectCast(Ssh, ScpClient).OperationTimeout = TimeSpan.FromMilliseconds(Ms)
                    End If
                End If
            Catch ex As Exception

            End Try
        End Sub

        Private Sub UploadFile(localPath As String, remoteFile As String)
            Dim Succeeded As Boolean = False
            Dim FullLocalPath As String = localPath

            If Not Path.IsPathRooted(FullLocalPath) AndAlso Not String.IsNullOrEmpty(LocalDirectory) Then
                FullLocalPath = Path.Combine(LocalDirectory, FullLocalPath)
            End If

            Using Source As New ProgressStream(File.OpenRead(FullLocalPath), Me)
                Try
                    Select Case Protocol
                        Case FileTransferProtocol.FTP
                            Dim Status As FtpStatus = GetFtpClient().UploadStream(Source, remoteFile, FtpRemoteExists.Overwrite, False)
                            If Status <> FtpStatus.Success Then
                                Throw New IOException("Upload of " & remoteFile & " failed")
                            End If
                        Case FileTransferProtocol.SFTP
                            DirectCast(GetSshClient(), SftpClient).UploadFile(Source, remoteFile, True)
                        Case Else
                            Dim RemotePath As String = remoteFile
                            If m_ScpDirectory.Length > 0 AndAlso Not remoteFile.StartsWith("/") Then
                                RemotePath = m_ScpDirectory.TrimEnd("/"c) & "/" & remoteFile
                            End If
                            DirectCast(GetSshClient(), ScpClient).Upload(Source, RemotePath)
                    End Select
                    Succeeded = Not m_Abort

                Finally
                    Source.NotifyProgress(True)
                    RaiseEvent Uploaded(Me, New FTPFileTransferEventArgs(localPath, remoteFile, Source.BytesRead, Succeeded))
                End Try
            End Using

            If Not Succeeded Then
                Throw New OperationCanceledException("File transfer aborted")
            End If
        End Sub

        Private Function GetFtpClient() As FtpClient
            Dim Client As FtpClient = m_FtpClient
            If Client Is Nothing Then
                Throw New InvalidOperationException("Not connected")
            End If
            Return Client
        End Function

        Private Function GetSshClient() As BaseClient
            Dim Client As BaseClient = m_SshClient
            If Client Is Nothing Then
                Throw New InvalidOperationException("Not connected")
            End If
            Return Client
        End Function

        Private Function StartWork(Work As Action, callback As AsyncCallback, state As Object) As IAsyncResult
            Dim Worker As Task = Task.Factory.StartNew(Sub(s) Work(), state, CancellationToken.None, TaskCreationOptions.LongRunning, TaskScheduler.Default)
            If Not callback Is Nothing Then
                Worker.ContinueWith(Sub(t) callback(t))
            End If
            Return Worker
        End Function

        Private Sub EndWork(asyncResult As IAsyncResult)
            Try
                DirectCast(asyncResult, Task).Wait()
            Catch ex As AggregateException
                Throw ex.InnerException
            End Try
        End Sub

        Private Sub OnBytesTransferred(ByteCount As Long)
            RaiseEvent BytesTransferred(Me, New BytesTransferredEventArgs(ByteCount))
        End Sub

        ''' <summary>
        ''' The local file as the clients read it: counts the bytes, raises BytesTransferred every
        ''' TransferNotifyInterval bytes and stops the transfer once it is aborted.
        ''' </summary>
        Private Class ProgressStream
            Inherits Stream

            Public Sub New(Source As Stream, Owner As SecureFTPConnection)
                m_Source = Source
                m_Owner = Owner
            End Sub

            Public Property BytesRead As Long = 0

            Public Sub NotifyProgress(Always As Boolean)
                If Always OrElse BytesRead - m_LastNotify >= Math.Max(1L, m_Owner.TransferNotifyInterval) Then
                    m_LastNotify = BytesRead
                    m_Owner.OnBytesTransferred(BytesRead)
                End If
            End Sub

            Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
                If m_Owner.m_Abort Then
                    Throw New OperationCanceledException("File transfer aborted")
                End If
                Dim NumRead As Integer = m_Source.Read(buffer, offset, count)
                BytesRead += NumRead
                NotifyProgress(False)
                Return NumRead
            End Function

            Public Overrides ReadOnly Property CanRead As Boolean
                Get
                    Return True
                End Get
            End Property

            Public Overrides ReadOnly Property CanSeek As Boolean
                Get
                    Return m_Source.CanSeek
                End Get
            End Property

            Public Overrides ReadOnly Property CanWrite As Boolean
                Get
                    Return False
                End Get
            End Property

            Public Overrides ReadOnly Property Length As Long
                Get
                    Return m_Source.Length
                End Get
            End Property

            Public Overrides Property Position As Long
                Get
                    Return m_Source.Position
                End Get
                Set(value As Long)
                    m_Source.Position = value
                End Set
            End Property

            Public Overrides Sub Flush()
            End Sub

            Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
                Return m_Source.Seek(offset, origin)
            End Function

            Public Overrides Sub SetLength(value As Long)
                Throw New NotSupportedException()
            End Sub

            Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
                Throw New NotSupportedException()
            End Sub

            Protected Overrides Sub Dispose(disposing As Boolean)
                If disposing Then
                    m_Source.Dispose()
                End If
                MyBase.Dispose(disposing)
            End Sub

            Private ReadOnly m_Source As Stream
            Private ReadOnly m_Owner As SecureFTPConnection
            Private m_LastNotify As Long = 0
        End Class

        'Private declarations
        Private m_Timeout As Integer = 30000
        Private m_FtpClient As FtpClient = Nothing
        Private m_SshClient As BaseClient = Nothing
        Private m_ScpDirectory As String = ""
        Private m_Abort As Boolean = False

    End Class

End Namespace
