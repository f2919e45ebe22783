Imports System.Threading

''' <summary>
''' Shows frmSplash on a thread of its own while the start-up (My.Application Startup) works on the
''' main thread, so the splash keeps painting. frmSplash marshals its own calls (UpdateStatus,
''' ShowMessageBox, ShowCancel, HideCancel) to the splash thread; this class only holds the one
''' splash and forwards to it. Every call is safe when no splash is shown.
''' </summary>
Friend NotInheritable Class SplashManager

    ''' <summary>
    ''' Longest wait, in milliseconds, for the splash window to appear in ShowSplash.
    ''' </summary>
    Private Const SHOW_TIMEOUT As Integer = 10000

    Private Shared m_Lock As New Object
    Private Shared m_Splash As frmSplash = Nothing
    Private Shared m_Thread As Thread = Nothing
    Private Shared m_Shown As ManualResetEvent = Nothing

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Starts the splash thread and waits until the window is shown. A second call while the
    ''' splash is up does nothing.
    ''' </summary>
    Public Shared Sub ShowSplash()
        Try
            SyncLock m_Lock
                If m_Thread IsNot Nothing AndAlso m_Thread.IsAlive Then Exit Sub

                m_Shown = New ManualResetEvent(False)
                m_Thread = New Thread(AddressOf RunSplash)
                m_Thread.Name = "Splash"
                m_Thread.IsBackground = True
                m_Thread.SetApartmentState(ApartmentState.STA)
                m_Thread.Start()
            End SyncLock

            ' frmSplash only marshals once its handle exists, so nothing is forwarded before then.
            m_Shown.WaitOne(SHOW_TIMEOUT)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Shared Sub RunSplash()
        Dim Splash As frmSplash = Nothing
        Try
            Splash = New frmSplash
            AddHandler Splash.Shown, AddressOf Splash_Shown
            SyncLock m_Lock
                m_Splash = Splash
            End SyncLock
            Application.Run(Splash)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            SyncLock m_Lock
                m_Splash = Nothing
            End SyncLock
            ' Lets a ShowSplash that is still waiting go on when the splash failed to open.
            If m_Shown IsNot Nothing Then m_Shown.Set()
            If Splash IsNot Nothing Then Splash.Dispose()
        End Try
    End Sub

    Private Shared Sub Splash_Shown(sender As Object, e As EventArgs)
        Try
            m_Shown.Set()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The splash while it is open, otherwise Nothing.
    ''' </summary>
    Private Shared Function GetSplash() As frmSplash
        SyncLock m_Lock
            If m_Splash Is Nothing OrElse m_Splash.IsDisposed OrElse Not m_Splash.IsHandleCreated Then Return Nothing
            Return m_Splash
        End SyncLock
    End Function

    Public Shared Sub UpdateStatus(ByVal Message As String)
        Try
            Dim Splash As frmSplash = GetSplash()
            If Splash IsNot Nothing Then Splash.UpdateStatus(Message)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the message box over the splash, or on its own when no splash is open.
    ''' </summary>
    Public Shared Function ShowMessageBox(ByVal params As MessageBoxParams) As DialogResult
        Try
            Dim Splash As frmSplash = GetSplash()
            If Splash IsNot Nothing Then
                Return Splash.ShowMessageBox(params)
            Else
                Return MessageBox.Show(params.Prompt, params.Title, params.Buttons, params.Icon, params.DefaultButton)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return DialogResult.None
    End Function

    ''' <summary>
    ''' Shows the splash's cancel button; a click cancels TokenSource.
    ''' </summary>
    Public Shared Sub ShowCancel(ByVal TokenSource As CancellationTokenSource)
        Try
            Dim Splash As frmSplash = GetSplash()
            If Splash IsNot Nothing Then Splash.ShowCancel(TokenSource)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Shared Sub HideCancel()
        Try
            Dim Splash As frmSplash = GetSplash()
            If Splash IsNot Nothing Then Splash.HideCancel()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Delegate Sub ForceToTopDelegate(ByVal Splash As frmSplash)
    ''' <summary>
    ''' Brings the splash back to the foreground, e.g. after a message box of the start-up.
    ''' </summary>
    Public Shared Sub ForceToTop()
        Try
            Dim Splash As frmSplash = GetSplash()
            If Splash IsNot Nothing Then
                Splash.Invoke(New ForceToTopDelegate(AddressOf BringSplashToFront), Splash)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Shared Sub BringSplashToFront(ByVal Splash As frmSplash)
        Try
            If Splash.WindowState = FormWindowState.Minimized Then Splash.WindowState = FormWindowState.Normal
            Splash.BringToFront()
            Splash.Activate()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Delegate Sub CloseSplashDelegate(ByVal Splash As frmSplash, ByVal Force As Boolean)
    ''' <summary>
    ''' Closes the splash. Without Force, frmSplash keeps itself open until its minimum display
    ''' time has passed; with Force it closes at once.
    ''' </summary>
    Public Shared Sub CloseSplash(Optional ByVal Force As Boolean = False)
        Try
            Dim Splash As frmSplash = GetSplash()
            If Splash IsNot Nothing Then
                Splash.Invoke(New CloseSplashDelegate(AddressOf CloseSplashForm), Splash, Force)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Shared Sub CloseSplashForm(ByVal Splash As frmSplash, ByVal Force As Boolean)
        Try
            If Force Then Splash.ForceClose = True
            Splash.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
