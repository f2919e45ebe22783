Imports Nortavio.Common
Imports Xunit

Public Class ProgressArgsTests
    <Fact>
    Public Sub PercentDoneIsClampedToZeroToHundred()
        ' Below 0 becomes 0, above 100 becomes 100, and values in range are kept.
        Assert.Equal(0, New ProgressArgs("low", -5).PercentDone)
        Assert.Equal(100, New ProgressArgs("high", 150).PercentDone)
        Assert.Equal(42, New ProgressArgs("mid", 42).PercentDone)
    End Sub
End Class

Public Class ThreadSupportTests
    <Fact>
    Public Sub WaitOnThreadReturnsWhenTheThreadEnds()
        Dim Done As Boolean = False
        Dim T As New Threading.Thread(Sub()
                                          Threading.Thread.Sleep(200)
                                          Done = True
                                      End Sub)
        T.Start()
        ' The thread sleeps 200 ms before setting Done. Done reads True and the thread is no
        ' longer alive only if WaitOnThread blocked until the thread ended.
        ThreadSupport.WaitOnThread(T)
        Assert.True(Done)
        Assert.False(T.IsAlive)
    End Sub
End Class
