Imports System.Diagnostics
Imports System.IO
Imports Xunit

Public Class UsageTests
    ' The tool runs as its own process, so its exit code and console are its own.
    Private Shared Function RunTool(args As String, ByRef output As String) As Integer
        ' The tool is looked up beside the test assembly, so the build must copy
        ' CloseConsoleUtil.exe into the test output folder.
        Dim Exe As String = Path.Combine(Path.GetDirectoryName(GetType(UsageTests).Assembly.Location), "CloseConsoleUtil.exe")
        ' The tool runs under mono with its path quoted, so spaces in the path survive. The
        ' arguments are appended unquoted, so "" passes no argument at all.
        Dim Info As New ProcessStartInfo("mono", """" & Exe & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using P As Process = Process.Start(Info)
            ' Output is read to its end before the wait, because a child that fills the redirected
            ' pipe would otherwise block while the test waits on it.
            output = P.StandardOutput.ReadToEnd()
            ' A 20-second limit makes a hung tool fail the test instead of stalling the run.
            Assert.True(P.WaitForExit(20000))
            Return P.ExitCode
        End Using
    End Function

    <Theory>
    <InlineData("")>
    <InlineData("-?")>
    Public Sub NoArgumentOrHelpShowsUsageAndFails(args As String)
        Dim Output As String = Nothing
        ' Both no argument and -? must exit with 1 and print the usage line.
        Assert.Equal(1, RunTool(args, Output))
        Assert.Contains("Usage Summary: CloseConsoleUtil [ProcessID]", Output)
    End Sub

    <Fact>
    Public Sub NonNumericArgumentFailsWithoutUsage()
        Dim Output As String = Nothing
        ' A process ID that is not a number also exits with 1. The missing usage text is what
        ' separates bad input from a request for help.
        Assert.Equal(1, RunTool("abc", Output))
        Assert.DoesNotContain("Usage", Output)
    End Sub
End Class
