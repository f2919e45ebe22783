Imports System.IO
Imports VoipShell
Imports Xunit

''' <summary>
''' Each test opens its own CommandShell and checks the flags of the ShellResult it returns; the SSH
''' tests need an SSH server running on the test machine.
''' </summary>
Public Class CommandShellTests

    <Fact>
    Public Sub SshCommandOutputIsRead()
        Dim Zone As String = Nothing
        Using Shell As New CommandShell
            Dim Result As ShellResult = Shell.GetActiveTimeZone(SshSettings(SSH_PASSWD), Zone)
            Assert.True(Result.Success, Result.ErrorMsg)
            Assert.True(Result.Connected)
            Assert.Equal(SSH_PASSWD, Result.PasswdUsed)
        End Using
        ' Comparing with the local /etc/timezone only holds because the SSH host is this machine;
        ' Trim drops the file's trailing newline.
        Assert.Equal(File.ReadAllText("/etc/timezone").Trim, Zone)
    End Sub

    <Fact>
    Public Sub UploadedFilesAreCopiedWholeToStorage()
        Dim TempDir As String = NewTempDir()
        Dim StorageDir As String = NewTempDir()
        Try
            ' Two files with distinct contents show that every file in the folder is copied with
            ' its text intact.
            File.WriteAllText(Path.Combine(TempDir, "network.cfg"), "ip=1")
            File.WriteAllText(Path.Combine(TempDir, "channels.cfg"), "ch=2")
            ' The shell user is not the test's user; it must be able to write the storage folder.
            Process.Start("chmod", "777 """ & StorageDir & """").WaitForExit()
            Using Shell As New CommandShell
                Dim Result As ShellResult = Shell.CopyUploadedDataFiles(SshSettings(SSH_PASSWD), TempDir, StorageDir)
                Assert.True(Result.Success, Result.ErrorMsg)
            End Using
            Assert.Equal("ip=1", File.ReadAllText(Path.Combine(StorageDir, "network.cfg")))
            Assert.Equal("ch=2", File.ReadAllText(Path.Combine(StorageDir, "channels.cfg")))
        Finally
            ' Finally removes both folders even when an assertion fails; the recursive flag
            ' deletes the copied files with them.
            Directory.Delete(TempDir, True)
            Directory.Delete(StorageDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordIsBadPasswd()
        Using Shell As New CommandShell
            Dim Result As ShellResult = Shell.ShutdownDevice(SshSettings("wrong-password"))
            Assert.False(Result.Success)
            Assert.False(Result.Connected)
            ' A rejected password is reported as BadPasswd with Connected False, unlike the
            ' refused connection in the next test.
            Assert.True(Result.BadPasswd)
        End Using
    End Sub

    <Fact>
    Public Sub UnansweredPortIsFailedConnect()
        Dim Settings As ShellSettings = SshSettings(SSH_PASSWD)
        ' The port has nothing listening, so the connect is refused before any login is tried.
        Settings.SSHPort = FreePort()
        Using Shell As New CommandShell
            Dim Zone As String = Nothing
            Dim Result As ShellResult = Shell.GetActiveTimeZone(Settings, Zone)
            Assert.False(Result.Connected)
            Assert.False(Result.BadPasswd)
            Assert.Equal("Connection Failed", Result.ErrorMsg)
        End Using
        ' A direct TCP connect to the same port confirms the refusal, showing the failure above
        ' was not a login problem.
        Assert.Equal(Net.Sockets.SocketError.ConnectionRefused, New TcpTest(Nothing).Connect(HOST, Settings.SSHPort, Nothing))
    End Sub

    <Fact>
    Public Sub UnansweredTelnetSwitchesToSshWhenSecureCheckAllowed()
        Dim Settings As ShellSettings = SshSettings(SSH_PASSWD)
        ' With UseSecure off and CheckSecure on, an unanswered Telnet port makes the shell retry
        ' over SSH; AutoSecured and SecurityChanged report that switch.
        Settings.SecurityParams.UseSecure = False
        Settings.SecurityParams.CheckSecure = True
        Settings.TelnetPort = FreePort()
        Using Shell As New CommandShell
            Dim Zone As String = Nothing
            Dim Result As ShellResult = Shell.GetActiveTimeZone(Settings, Zone)
            Assert.True(Result.Success, Result.ErrorMsg)
            Assert.True(Result.AutoSecured)
            Assert.True(Result.SecurityChanged)
        End Using
    End Sub

End Class
