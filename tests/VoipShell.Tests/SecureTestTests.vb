Imports VoipShell
Imports Xunit

Public Class SecureTestTests

    ' Needs FTP (21), Telnet (23) and the TCP file port (4120) closed on 127.0.0.1, as on the CI machine.
    <Fact>
    Public Sub DeviceAnsweringOnlySshIsSecure()
        ' The SSH probe is pointed at the test sshd; the other protocols use their default ports.
        Dim Tester As New SecureTest(Nothing) With {.SSHPort = SSH_TEST_PORT}
        Dim Tested As New List(Of String)
        ' Each probe raises TestActive before it runs, so Tested records the order of probing.
        AddHandler Tester.TestActive, Sub(sender As Object, e As TestActiveArgs) Tested.Add(e.ProtocolDesc)
        Dim Result As SecureResult = Tester.PerformTest(HOST, Nothing, True)
        Assert.True(Result.HasSSH)
        Assert.False(Result.HasFTP)
        Assert.True(Result.IsSecure(True))
        Assert.False(Result.IsUnsecure)
        Assert.Equal(New String() {"FTP", "Telnet", "SSH2", "TCP FTP"}, Tested.ToArray)
        ' The result text carries the overridden port, showing that SSHPort set above is the port
        ' that was probed.
        Assert.Equal("SSH2 (Port 2222): Available", Result.ResultString(ShellProtocols.SSH2))
    End Sub

End Class
