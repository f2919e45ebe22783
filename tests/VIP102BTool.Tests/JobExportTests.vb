Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports EnterpriseDT.Net.Ftp
Imports VIP102BTool.Contacts
Imports Xunit

''' <summary>
''' The job export's upload (JobExporter.UploadJobFile) to an FTP server on 127.0.0.1 that each
''' test starts (Debian's python3-pyftpdlib), with the exporter's own log.
''' </summary>
Public Class JobExportTests
    Implements IDisposable

    Private Const FTP_USER As String = "jobs"
    Private Const FTP_PASSWD As String = "Job-Test-1"
    Private Const REMOTE_NAME As String = "job.zip"
    Private ReadOnly m_WorkDir As String = Path.Combine(Path.GetTempPath(), "vipjob_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_ServerDir As String = Path.Combine(m_WorkDir, "server")
    Private ReadOnly m_JobFile As String = Path.Combine(m_WorkDir, "local.zip")
    Private ReadOnly m_Log As New Nortavio.LogWriters.StaticLogWriter With {.LogFileName = Path.Combine(m_WorkDir, "export.log")}
    Private ReadOnly m_Port As Integer
    Private ReadOnly m_Server As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(m_ServerDir, "upload"))
        ' Binding to port 0 lets the OS pick a free loopback port; the listener is stopped before
        ' the FTP server starts so the server can bind that same port.
        Dim Probe As New TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        m_Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()

        ' The server's root holds the "upload" folder made above, which Upload names as its
        ' working directory.
        m_Server = ToolData.StartFtpServer("127.0.0.1", m_Port, m_ServerDir, FTP_USER, FTP_PASSWD)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Errors while stopping the server are swallowed so the work folder is still deleted.
        Try
            If Not m_Server.HasExited Then m_Server.Kill()
            m_Server.WaitForExit(5000)
        Catch ex As Exception
        End Try
        ' Removing the per-instance work folder also removes the served files, the local job file
        ' and the exporter's log.
        Directory.Delete(m_WorkDir, True)
    End Sub

    Private Function Upload(Passwd As String) As Boolean
        Dim Settings As New JobUploadSettings With {.ServerAddress = "127.0.0.1", .ServerPort = m_Port, .UserName = FTP_USER,
            .Password = Passwd, .WorkingDir = "upload", .Protocol = FileTransferProtocol.FTP, .ConnectMode = FTPConnectMode.PASV,
            .ConnectTimeout = 10000}
        ' Each call builds a new exporter with a fresh stop signal and the shared log, and returns
        ' UploadJobFile's Boolean.
        Return New JobExporter(New clsStopSignal, Nothing, m_Log).UploadJobFile(m_JobFile, REMOTE_NAME, Settings)
    End Function

    <Fact>
    Public Sub UploadedJobFileArrivesWhole()
        ' The upper bound 99999 gives 100000 bytes, the count the log line below must report; seed
        ' 7 makes the content the same on every run.
        Dim Content(99999) As Byte
        Call New Random(7).NextBytes(Content)
        File.WriteAllBytes(m_JobFile, Content)

        Assert.True(Upload(FTP_PASSWD))

        Assert.Equal(Content, File.ReadAllBytes(Path.Combine(m_ServerDir, "upload", REMOTE_NAME)))
        Assert.Contains("File upload was completed - ( 100000 bytes transferred )", File.ReadAllText(m_Log.LogFileName))
    End Sub

    <Fact>
    Public Sub RefusedLoginFailsTheUploadAtConnecting()
        File.WriteAllBytes(m_JobFile, {1, 2, 3})

        ' A refused login must stop the export before sending, so the log shows the connection
        ' failure but no send step, and no file reaches the server.
        Assert.False(Upload("Wrong-Passwd"))

        Dim LogText As String = File.ReadAllText(m_Log.LogFileName)
        Assert.Contains("Connection to upload server failed", LogText)
        Assert.DoesNotContain("Sending file to upload server", LogText)
        Assert.False(File.Exists(Path.Combine(m_ServerDir, "upload", REMOTE_NAME)))
    End Sub

End Class
