' Sends Ctrl+C to the console of another process, given by its ID, so that process reacts as if a
' user pressed Ctrl+C there. Main checks the single argument, leaves its own console, attaches to
' the target's console and raises the event. CancelHandler is hooked in only around that call so
' this process survives its own signal. The exit code is 0 only if the event was reported sent.
Imports System.Runtime.InteropServices

Module modCloseConsole

    Private Const SUCCESS_EXIT_CODE As Integer = 0
    Private Const FAILURE_EXIT_CODE As Integer = 1

    Private Enum ConsoleCtrlEvent As UInteger
        CTRL_C = 0
        CTRL_BREAK = 1
        CTRL_CLOSE = 2
        CTRL_LOGOFF = 5
        CTRL_SHUTDOWN = 6
    End Enum

    <DllImport("kernel32.dll")>
    Private Function FreeConsole() As Boolean
    End Function

    <DllImport("kernel32.dll")>
    Private Function AttachConsole(ByVal dwProcessId As UInt32) As Boolean
    End Function

    <DllImport("kernel32.dll")>
    Private Function GenerateConsoleCtrlEvent(
    ByVal dwCtrlEvent As UInt32,
    ByVal dwProcessGroupId As UInt32) As Boolean
    End Function

    <STAThread()>
    Sub Main()

        Dim blnEventSent As Boolean
        Const THE_SIGNAL As ConsoleCtrlEvent = ConsoleCtrlEvent.CTRL_C
        Dim attachedProcessID As UInt32

        Try

            blnEventSent = False

            Dim commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String) =
                My.Application.CommandLineArgs

            ' No argument, several arguments or "-?" prints usage; blnEventSent stays False, so
            ' the exit code is 1.
            If commandLineArgs.Count <> 1 Then
                DisplayUsageSummary()
            ElseIf commandLineArgs.Item(0).Trim = "-?" Then
                DisplayUsageSummary()
            ElseIf IsNumeric(commandLineArgs.Item(0)) Then

                ' "-1" passes IsNumeric but overflows CUInt; the Catch below absorbs that and the
                ' exit code stays 1.
                attachedProcessID = CUInt(commandLineArgs.Item(0))

                If attachedProcessID > 0 Then
                    ' A process can hold only one console, so it must free its own before
                    ' attaching; AndAlso skips the attach if freeing fails.
                    If FreeConsole() AndAlso AttachConsole(attachedProcessID) Then
                        AddHandler Console.CancelKeyPress, New ConsoleCancelEventHandler(AddressOf CancelHandler)
                        ' Process group 0 means every process on the attached console, this one
                        ' included.
                        blnEventSent = GenerateConsoleCtrlEvent(THE_SIGNAL, 0)
                        ' The pause gives the signal time to reach CancelHandler before the
                        ' handler is removed.
                        Threading.Thread.Sleep(200)
                        RemoveHandler Console.CancelKeyPress, New ConsoleCancelEventHandler(AddressOf CancelHandler)
                    End If
                End If

            End If

        Catch ex As Exception
            ' Ignore errors, but make sure the .NET exit code is still correct
        Finally
            Environment.ExitCode = If(blnEventSent, SUCCESS_EXIT_CODE, FAILURE_EXIT_CODE)
        End Try

    End Sub

    Private Sub CancelHandler(ByVal sender As Object, ByVal args As ConsoleCancelEventArgs)
        ' Handles the CancelKeyPress event
        ' Sets args.Cancel to True so that this process is not closed by the signal
        Try
            ' Cancelling keeps this process alive so it can finish and set its exit code.
            args.Cancel = True
        Catch ex As Exception
            ' Ignore errors
        End Try
    End Sub

    Private Sub DisplayUsageSummary()
        Try
            Console.WriteLine("")
            Console.WriteLine("Usage Summary: " & My.Application.Info.AssemblyName & " [ProcessID]")
            Console.WriteLine("ProcessID : Process ID of the console application to close")
            Console.WriteLine("")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

End Module
