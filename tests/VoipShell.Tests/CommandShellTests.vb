Imports System.IO
Imports VoipShell
Imports Xunit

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
        Assert.Equal(File.ReadAllText("/etc/timezone").Trim, Zone)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsBadPasswd()
        Using Shell As New CommandShell
            Dim Result As ShellResult = Shell.ShutdownDevice(SshSettings("wrong-password"))
            Assert.False(Result.Success)
            Assert.False(Result.Connected)
            Assert.True(Result.BadPasswd)
        End Using
    End Sub

    <Fact>
    Public Sub UnansweredPortIsFailedConnect()
        Dim Settings As ShellSettings = SshSettings(SSH_PASSWD)
        Settings.SSHPort = FreePort()
        Using Shell As New CommandShell
            Dim Zone As String = Nothing
            Dim Result As ShellResult = Shell.GetActiveTimeZone(Settings, Zone)
            Assert.False(Result.Connected)
            Assert.False(Result.BadPasswd)
            Assert.Equal("Connection Failed", Result.ErrorMsg)
        End Using
        Assert.Equal(Net.Sockets.SocketError.ConnectionRefused, New TcpTest(Nothing).Connect(HOST, Settings.SSHPort, Nothing))
    End Sub

    <Fact>
    Public Sub UnansweredTelnetSwitchesToSshWhenSecureCheckAllowed()
        Dim Settings As ShellSettings = SshSettings(SSH_PASSWD)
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
