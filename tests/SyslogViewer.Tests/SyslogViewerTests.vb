Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports SyslogViewer
Imports Xunit

' Needs an X display (DISPLAY set, e.g. Xvfb) and the right to bind UDP 514 (root).
Public Class SyslogViewerTests
    Public Sub New()
        ErrorLog = New clsLogWriter
    End Sub

    <Fact>
    Public Sub ReceiverShowsADatagramSentToPort514()
        ' A busy port would make the viewer stop on a message box, so that case fails here first.
        Using Probe As New UdpClient(New IPEndPoint(IPAddress.Any, 514))
        End Using
        Dim Title As String = Nothing
        Try
            Using Frm As New frmSyslog
                Frm.Show()
                Title = Frm.Text
                Assert.Equal("Connected to Syslog Port", Frm.StatusConnect.Text)
                Using Sender As New UdpClient
                    Dim Msg As Byte() = Encoding.ASCII.GetBytes("<13>hello" & vbCrLf & " viewer" & vbNullChar & "junk")
                    Sender.Send(Msg, Msg.Length, "127.0.0.1", 514)
                End Using
                Dim Deadline As Date = Now.AddSeconds(5)
                Do While Frm.rtb1.Text.Length = 0 AndAlso Now < Deadline
                    Application.DoEvents()
                    Thread.Sleep(20)
                Loop
                Assert.Equal("<13>hello viewer", Frm.rtb1.Lines(0))
                Frm.Close()
                Assert.Equal("Disconnected from Syslog Port", Frm.StatusConnect.Text)
            End Using
        Finally
            ' Closing stores the window position under the program title; remove it again.
            Try
                If Not String.IsNullOrEmpty(Title) Then DeleteSetting(Title)
            Catch ex As Exception
            End Try
        End Try
    End Sub

    <Fact>
    Public Sub AboutFormLoadsItsLinkedResources()
        Using F As New frmAbout
            F.Show()
            Assert.NotNull(F.picIcon.Image)
            Assert.StartsWith("Version:  ", F.lblVersion.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DisplayKeepsTheLast1500Messages()
        Dim Title As String = Nothing
        Try
            Using Frm As New frmSyslog, Sender As New UdpClient
                Frm.Show()
                Title = Frm.Text
                ' One message at a time, so that none is dropped while the window is busy.
                For i As Integer = 1 To 1510
                    Dim Msg As Byte() = Encoding.ASCII.GetBytes("m" & i)
                    Sender.Send(Msg, Msg.Length, "127.0.0.1", 514)
                    Dim Deadline As Date = Now.AddSeconds(5)
                    Do Until Frm.rtb1.Text.TrimEnd().EndsWith("m" & i) OrElse Now > Deadline
                        Application.DoEvents()
                    Loop
                Next
                Dim Shown As String() = Frm.rtb1.Lines
                ' Closed before the checks: a form left open keeps its receive thread running.
                Frm.Close()
                ' 1500 messages and the empty entry after the last line break.
                Assert.Equal("m11", Shown(0))
                Assert.Equal("m1510", Shown(1499))
                Assert.Equal(1501, Shown.Length)
            End Using
        Finally
            Try
                If Not String.IsNullOrEmpty(Title) Then DeleteSetting(Title)
            Catch ex As Exception
            End Try
        End Try
    End Sub

    <Fact>
    Public Sub LogFileNameAndFolderComeFromAPathWithSlashes()
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "syslogviewer-test")).FullName
        Try
            Dim LogFile As String = Folder & "/viewer.log"
            Assert.Equal("viewer.log", ExtractFileName(LogFile))
            SaveFilePathToReg("TestLogPath", LogFile)
            ' The next Log to File dialog opens in the remembered folder instead of the default.
            Assert.StartsWith(Folder & "/", GetFilePathFromReg("TestLogPath", ""))
        Finally
            Try
                DeleteSetting(SyslogViewer.My.Application.Info.Title, REG_KEY_SETTINGS, "TestLogPath")
            Catch ex As Exception
            End Try
            Directory.Delete(Folder)
        End Try
    End Sub
End Class
