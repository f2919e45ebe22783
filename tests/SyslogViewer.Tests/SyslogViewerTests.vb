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
End Class
