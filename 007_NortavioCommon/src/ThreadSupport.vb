Public Class ThreadSupport

    Public Shared Sub WaitOnThread(ByVal ThreadObj As Threading.Thread)
        ' A limit of zero means wait until the thread ends.
        WaitOnThread(ThreadObj, 0)
    End Sub

    ''' <summary>
    ''' A thread that is Nothing or already finished returns at once.
    ''' </summary>
    Public Shared Sub WaitOnThread(ByVal ThreadObj As Threading.Thread, _
        ByVal WaitTimeMS As Integer)
        Try
            ' Only use source thread if defined and running
            If Not ThreadObj Is Nothing AndAlso ThreadObj.IsAlive Then
                ' Check if we are to wait on the thread
                If WaitTimeMS <= 0 Then
                    ThreadObj.Join()
                Else
                    ' Try and kill the thread - don't bomb out on errors here
                    If Not ThreadObj.Join(WaitTimeMS) Then
                        ' See if we can interrupt it
                        ThreadObj.Interrupt()
                        ' If still alive, force exit
                        If Not ThreadObj.Join(WaitTimeMS) Then
                            ThreadObj.Abort()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Move on
        End Try
    End Sub

End Class
