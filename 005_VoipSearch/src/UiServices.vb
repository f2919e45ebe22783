' Shows the wait cursor while the UI thread is busy and clears it once the dispatcher goes idle.
' SetBusy is the entry point. SetBusyState acts only when the requested state differs from the
' shared m_Busy flag. ToggleBusyState updates Mouse.OverrideCursor and that flag together.
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows
Imports System.Diagnostics
Friend NotInheritable Class UiServices
    Private Shared m_Busy As Boolean

    Public Shared Sub SetBusy(ByVal disp As Dispatcher)
        Try
            SetBusyState(True, disp)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Shared Sub SetBusyState(ByVal BusyVal As Boolean, ByVal disp As Dispatcher)
        Try
            If BusyVal <> m_Busy Then
                ' Without a dispatcher, a busy request clears the busy state instead.
                If BusyVal And Not (disp Is Nothing) Then
                    ToggleBusyState(True)
                    ' A zero-interval timer at ApplicationIdle priority ticks only after the
                    ' queued higher-priority work has run, so the cursor stays until then.
                    Dim dTimer As New DispatcherTimer(TimeSpan.FromSeconds(0.0F), DispatcherPriority.ApplicationIdle, AddressOf DispatcherTimer_Tick, disp)
                    dTimer.Start()
                Else
                    ToggleBusyState(False)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ToggleBusyState(False)
        End Try
    End Sub

    Private Shared Sub ToggleBusyState(ByVal BusyVal As Boolean)
        Try
            Mouse.OverrideCursor = If(BusyVal, Cursors.Wait, Nothing)
            m_Busy = BusyVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Shared Sub DispatcherTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The tick clears the busy state and stops its own timer, so it fires only once.
            SetBusyState(False, Nothing)
            If Not (sender Is Nothing) Then
                CType(sender, DispatcherTimer).Stop()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
