Imports System.IO
Imports VoipShell
Imports Xunit

Public Class FileClientTests

    <Fact>
    Public Sub FtpPutsAndGetsFilesAndReportsMissingOnes()
        Dim Work As String = NewTempDir()
        Try
            ' Client is disposed before Server, so the connection closes before the FTP server
            ' process is killed and its root folder deleted.
            Using Server As New FtpServer, Client As New EdtFileClient
                File.WriteAllText(Path.Combine(Work, "up.ini"), "name=Lobby" & vbLf)
                Assert.Equal(ConnectResults.Okay, Client.OpenConnection(Server.Settings(FTP_PASSWD)))
                Assert.True(Client.ChangeDirectory("/", True))
                Assert.True(Client.PerformPutFile(Path.Combine(Work, "up.ini"), "box.ini", False))
                ' The text is compared exactly, trailing line feed included, so any line-ending
                ' conversion during upload would fail this check.
                Assert.Equal("name=Lobby" & vbLf, File.ReadAllText(Path.Combine(Server.RootDir, "box.ini")))

                Dim Missing As Boolean
                Assert.True(Client.PerformGetFile(Path.Combine(Work, "down.ini"), "box.ini", Missing))
                Assert.Equal("name=Lobby" & vbLf, File.ReadAllText(Path.Combine(Work, "down.ini")))
                ' A get of a file that is not on the server must return False and report the
                ' absence through Missing, not just fail.
                Assert.False(Client.PerformGetFile(Path.Combine(Work, "none.ini"), "none.ini", Missing))
                Assert.True(Missing)
            End Using
        Finally
            ' Runs even when an assertion throws, so the local upload and download files are
            ' always removed.
            Directory.Delete(Work, True)
        End Try
    End Sub

    ''' <summary>
    ''' With True, SendStringToFile stores an MD5-crypt hash of the string, not the string itself.
    ''' </summary>
    <Fact>
    Public Sub FtpEncryptedStringIsWrittenAsMd5Crypt()
        Using Server As New FtpServer, Client As New EdtFileClient
            Assert.Equal(ConnectResults.Okay, Client.OpenConnection(Server.Settings(FTP_PASSWD)))
            Assert.True(Client.SendStringToFile("NewPass1", True, "passwd_rb"))
            Dim Stored As String = File.ReadAllText(Path.Combine(Server.RootDir, "passwd_rb"))
            ' The stored form is "$1$salt$hash", so splitting on "$" gives an empty string, "1",
            ' the salt and the hash; "$1$abcd$xyz" gives the salt "abcd" at index 2.
            Dim Salt As String = Stored.Split("$"c)(2)
            ' openssl must be on the PATH; hashing the same password with the same salt has to
            ' reproduce the stored line exactly.
            Dim Check As Process = Process.Start(New ProcessStartInfo("openssl", "passwd -1 -salt " & Salt & " NewPass1") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Equal(Check.StandardOutput.ReadToEnd.Trim, Stored)
        End Using
    End Sub

    <Fact>
    Public Sub FtpWrongPasswordIsFailedAndClosedPortIsTimeOut()
        Using Server As New FtpServer, Client As New EdtFileClient
            Assert.Equal(ConnectResults.Failed, Client.OpenConnection(Server.Settings("wrong")))
            Dim Closed As ClientSettings = Server.Settings(FTP_PASSWD)
            ' FreePort hands back a port that was released just after being bound, so nothing
            ' should be listening there.
            Closed.Port = FreePort()
            ' Nothing listening must give TimeOut, which keeps it apart from the Failed result
            ' that a rejected login gives.
            Assert.Equal(ConnectResults.TimeOut, Client.OpenConnection(Closed))
            Assert.False(Client.IsConnectionOpen)
        End Using
    End Sub

    <Fact>
    Public Sub ScpPutsAndGetsFiles()
        Dim Work As String = NewTempDir()
        Try
            Using Client As New ScpFileClient
                Dim Vals As New ClientSettings With {.IPAddr = HOST, .Port = SSH_TEST_PORT, .Protocol = ShellProtocols.Secure,
                    .UserName = SSH_USER, .Password = SSH_PASSWD, .ConnectTimeout = 10000, .CommandTimeout = 10000}
                Assert.Equal(ConnectResults.Okay, Client.OpenConnection(Vals))
                ' An SSH-2 server's identification line starts with "SSH-2.0", so this shows the
                ' version string was read from the server.
                Assert.StartsWith("SSH-2.0", Client.SshVersion)
                Assert.True(Client.ChangeDirectory("/tmp"))
                ' The unique temp folder's name makes the remote file name unique, so runs sharing
                ' /tmp do not overwrite each other.
                Dim Name As String = Path.GetFileName(Work) & ".ini"
                File.WriteAllText(Path.Combine(Work, "up.ini"), "chan=1")
                Assert.True(Client.PerformPutFile(Path.Combine(Work, "up.ini"), Name))
                Dim Missing As Boolean
                Assert.True(Client.PerformGetFile(Path.Combine(Work, "down.ini"), Name, Missing))
                Assert.Equal("chan=1", File.ReadAllText(Path.Combine(Work, "down.ini")))
                ' This works only because the SSH server runs on this machine; if an earlier
                ' assertion fails, the file stays in /tmp.
                File.Delete(Path.Combine("/tmp", Name))
            End Using
        Finally
            Directory.Delete(Work, True)
        End Try
    End Sub

End Class
