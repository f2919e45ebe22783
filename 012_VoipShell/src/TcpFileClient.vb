Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' File client for the device's TCP file protocol (TcpFTP, port 4120 by default). The protocol has
''' no folders: names are taken by the device from its storage folder. Each request is one line of
''' ASCII text ending in LF, each answer a line starting with OK or ERR:
'''   LOGIN password        -> OK | ERR text     (with EncryptPasswd the SHA-256 hex of the password)
'''   GET name              -> OK size, then size bytes | ERR MISSING | ERR text
'''   PUT name size, bytes  -> OK | ERR text
'''   QUIT                  -> the device closes the connection
''' </summary>
Public Class TcpFileClient
    Implements IDisposable

    Private ReadOnly m_Log As New ClientLog
    ''' <summary>
    ''' Fixed at construction; with it set, LOGIN sends the SHA-256 hex of the password instead of
    ''' the password.
    ''' </summary>
    Private ReadOnly m_EncryptPasswd As Boolean
    Private m_Client As TcpClient = Nothing
    Private m_Stream As NetworkStream = Nothing
    ''' <summary>
    ''' Reply timeout in ms. It is used when ClientVals.CommandTimeout is zero or less, and
    ''' SetTimeout may change it before the connection exists.
    ''' </summary>
    Private m_Timeout As Integer = 10000

    Public Sub New(ByVal EncryptPasswd As Boolean)
        m_EncryptPasswd = EncryptPasswd
    End Sub

    Public Sub SetLogWriter(ByVal LogWriter As Nortavio.LogWriters.StaticLogWriter)
        m_Log.SetWriter(LogWriter)
    End Sub

    ''' <summary>
    ''' Opens the connection to ClientVals.IPAddr:Port from LocalIP; the login follows with
    ''' PerformLogin.
    ''' </summary>
    Public Function InitConnection(ByVal ClientVals As ClientSettings, ByVal LocalIP As IPAddress) As Boolean
        ' A repeated call sends QUIT on the old connection before replacing it.
        CloseConnection()
        Try
            ' A port of zero or less falls back to 4120.
            Dim Port As Integer = If(ClientVals.Port > 0, ClientVals.Port, TCP_FTP_PORT)
            m_Client = TcpTest.ConnectTcp(ClientVals.IPAddr, Port, LocalIP, ClientVals.ConnectTimeout, ClientVals.Token)
            m_Stream = m_Client.GetStream
            SetTimeout(If(ClientVals.CommandTimeout > 0, ClientVals.CommandTimeout, m_Timeout))
            m_Log.Write(String.Format("TCP file connection to {0}:{1} opened", ClientVals.IPAddr, Port))
            Return True
        Catch ex As Exception
            ' Errors are logged and reported as False; no exception reaches the caller.
            m_Log.Write("Connect failed: " & ex.Message)
            CloseConnection()
            Return False
        End Try
    End Function

    Public Function PerformLogin(ByVal Password As String) As ConnectResults
        ' Without a connection the result is TimeOut, the same as for a device that does not
        ' answer.
        If Not IsConnectionOpen() Then Return ConnectResults.TimeOut
        Try
            Dim Reply As String = Request("LOGIN " & If(m_EncryptPasswd, CryptSupport.Sha256Hex(Password), Password))
            ' Any reply starting with OK counts. A refusal leaves the connection open, so another
            ' password can be tried on it.
            If Reply.StartsWith("OK") Then Return ConnectResults.Okay
            m_Log.Write("Login refused: " & Reply)
            Return ConnectResults.Failed
        Catch ex As Exception
            m_Log.Write("Login failed: " & ex.Message)
            ' A broken connection or a reply timeout closes the connection and counts as TimeOut,
            ' not as a refused password.
            CloseConnection()
            Return ConnectResults.TimeOut
        End Try
    End Function

    Public Function PerformGetFile(ByVal LocalPath As String, ByVal RemoteFile As String, ByRef MissingFile As Boolean) As Boolean
        MissingFile = False
        Try
            Dim Reply As String = Request("GET " & RemoteFile)
            ' Only the exact reply ERR MISSING sets MissingFile, so callers can tell a missing
            ' file from other errors.
            If Reply = "ERR MISSING" Then
                MissingFile = True
                Return False
            ElseIf Not Reply.StartsWith("OK ") Then
                m_Log.Write(String.Format("Get {0} refused: {1}", RemoteFile, Reply))
                Return False
            End If
            ' Example: "OK 1500" gives 1500 bytes to read. A size that is not a number throws and
            ' is logged below.
            Dim Remain As Long = CLng(Reply.Substring(3).Trim)
            Dim Buffer(8191) As Byte
            Using Local As FileStream = File.Create(LocalPath)
                Do While Remain > 0
                    ' Reads never ask for more than the bytes still due, so nothing past the file
                    ' is taken from the stream.
                    Dim Count As Integer = m_Stream.Read(Buffer, 0, CInt(Math.Min(Buffer.Length, Remain)))
                    If Count <= 0 Then Throw New IOException("Connection closed during transfer")
                    Local.Write(Buffer, 0, Count)
                    Remain -= Count
                Loop
            End Using
            Return True
        Catch ex As Exception
            m_Log.Write(String.Format("Get {0} failed: {1}", RemoteFile, ex.Message))
            Return False
        End Try
    End Function

    Public Function PerformPutFile(ByVal LocalPath As String, ByVal RemoteFile As String) As Boolean
        Try
            ' The whole file is read into memory before the PUT line is sent.
            Return PutBytes(File.ReadAllBytes(LocalPath), RemoteFile)
        Catch ex As Exception
            m_Log.Write(String.Format("Put {0} failed: {1}", RemoteFile, ex.Message))
            Return False
        End Try
    End Function

    Public Function SendStringToFile(ByVal MsgStr As String, ByVal EncryptString As Boolean, ByVal RemoteFile As String) As Boolean
        Try
            ' The bytes sent are those CryptSupport.FileBytes makes from MsgStr and EncryptString.
            Return PutBytes(CryptSupport.FileBytes(MsgStr, EncryptString), RemoteFile)
        Catch ex As Exception
            m_Log.Write(String.Format("Write {0} failed: {1}", RemoteFile, ex.Message))
            Return False
        End Try
    End Function

    Private Function PutBytes(ByVal Data As Byte(), ByVal RemoteFile As String) As Boolean
        ' The PUT line gives the byte count, the raw bytes follow at once, and then one reply line
        ' is read. Exceptions go to the calling method, which logs them.
        SendLine(String.Format("PUT {0} {1}", RemoteFile, Data.Length))
        m_Stream.Write(Data, 0, Data.Length)
        Dim Reply As String = ReadLine()
        If Reply.StartsWith("OK") Then Return True
        m_Log.Write(String.Format("Put {0} refused: {1}", RemoteFile, Reply))
        Return False
    End Function

    Public Sub SetTimeout(ByVal Timeout As Integer)
        ' Zero or less is ignored. A new value applies to both receive and send, and is kept for
        ' the next InitConnection.
        If Timeout <= 0 Then Exit Sub
        m_Timeout = Timeout
        If m_Client IsNot Nothing Then
            m_Client.ReceiveTimeout = Timeout
            m_Client.SendTimeout = Timeout
        End If
    End Sub

    Public Function IsConnectionOpen() As Boolean
        ' TcpClient.Connected reflects the state as of the last socket operation, so a device that
        ' dropped the link may still show as open.
        Return m_Client IsNot Nothing AndAlso m_Client.Connected
    End Function

    Public Function CloseConnection() As Boolean
        Try
            ' QUIT is sent only when the connection looks open, and errors are ignored because the
            ' link may already be broken. The method always returns True.
            If IsConnectionOpen() Then SendLine("QUIT")
        Catch ex As Exception
        End Try
        If m_Client IsNot Nothing Then m_Client.Close()
        m_Client = Nothing
        m_Stream = Nothing
        Return True
    End Function

    Private Function Request(ByVal Line As String) As String
        SendLine(Line)
        Return ReadLine()
    End Function

    Private Sub SendLine(ByVal Line As String)
        Dim Data As Byte() = Encoding.ASCII.GetBytes(Line & vbLf)
        m_Stream.Write(Data, 0, Data.Length)
    End Sub

    ''' <summary>
    ''' Reads one byte at a time so no byte past the LF is consumed; after a GET reply the file
    ''' bytes follow directly. CRs are dropped, so both LF and CRLF endings work.
    ''' </summary>
    Private Function ReadLine() As String
        Dim Line As New StringBuilder
        Do
            Dim Value As Integer = m_Stream.ReadByte()
            ' End of stream throws, as does a silent device once ReceiveTimeout runs out; the
            ' callers turn both into failures.
            If Value < 0 Then Throw New IOException("Connection closed by the device")
            If Value = 10 Then Exit Do
            If Value <> 13 Then Line.Append(ChrW(Value))
        Loop
        Return Line.ToString
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseConnection()
    End Sub

End Class
