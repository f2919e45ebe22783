Imports System.Threading

''' <summary>
''' A stop request shared between the window that starts a job and the worker that runs it. The
''' worker polls Stopped, or waits on Signal together with its own handles.
''' </summary>
Friend Class clsStopSignal

    Private m_Signal As New ManualResetEvent(False)

    ''' <summary>
    ''' Set once Stop has been called; it stays set.
    ''' </summary>
    Public ReadOnly Property Signal As WaitHandle
        Get
            Return m_Signal
        End Get
    End Property

    Public ReadOnly Property Stopped As Boolean
        Get
            Try
                Return m_Signal.WaitOne(0)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Asks the worker to stop.
    ''' </summary>
    Public Sub [Stop]()
        Try
            m_Signal.Set()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
