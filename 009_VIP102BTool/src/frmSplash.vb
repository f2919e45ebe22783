' Shows a splash window that stays up for a minimum time, reports status from any thread and can
' offer a cancel button for a running operation. Load starts a stopwatch. FormClosing compares the
' elapsed time against MIN_DISPLAY_TIME, and if too little has passed it cancels the close and
' arms TimerClose for the remainder. The timer's tick sets ForceClose and closes again.
' ShowCancel, HideCancel and the cancel button share m_Token under m_CancelLock. The public
' methods marshal themselves onto the GUI thread with Invoke.
Imports System.Threading


Friend Class frmSplash

    ''' <summary>
    ''' Minimum time on screen, in milliseconds, compared against Stopwatch.ElapsedMilliseconds.
    ''' </summary>
    Private Const MIN_DISPLAY_TIME As Long = 1500

    Private m_Scaler As GuiScaler = New GuiScaler
    ''' <summary>
    ''' Guards m_Token so the cancel click and ShowCancel/HideCancel see a consistent token and
    ''' button state.
    ''' </summary>
    Private m_CancelLock As New Object
    Private m_DisplayTimer As Stopwatch = Nothing
    Private m_Token As CancellationTokenSource = Nothing

    ''' <summary>
    ''' When True, FormClosing skips the minimum-display delay and lets the close proceed at once.
    ''' </summary>
    Public Property ForceClose As Boolean = False

#Region "Gui Scaler"

    ''' <summary>
    ''' Overridden to handle form scaling
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)

        Try
            ' The base class scales first, then the scaler records the factor so UseLargeImages
            ' reflects it before the button image is chosen.
            MyBase.ScaleControl(factor, specified)

            m_Scaler.AdjustCurrentFactor(factor)

            SetupButtonImages()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

#End Region

#Region "Form Events"

    Private Sub frmSplash_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            SetScreenLocation()

            SetProgramLabels()

            ' set timer
            m_DisplayTimer = New Stopwatch
            ' Timing starts when Load runs, so the minimum display time counts from load rather
            ' than from construction.
            m_DisplayTimer.Start()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)

        Try

            ' The background is a 70-degree gradient over the whole client area, drawn here
            ' instead of the default background fill.
            Dim glassBlue As Color = Color.FromArgb(&H99, &HCC, &HFF)
            Dim glassWhite As Color = Color.FromArgb(&HCC, &HCC, &HCC)
            Using formGradient As New Drawing2D.LinearGradientBrush(ClientRectangle, glassBlue, glassWhite, 70!)
                e.Graphics.FillRectangle(formGradient, ClientRectangle)
            End Using

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub frmSplash_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        Try

            ' The gradient depends on ClientRectangle, so a resize must repaint the whole form or
            ' stale bands remain.
            Invalidate()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub frmSplash_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try

            If m_DisplayTimer IsNot Nothing Then

                ' Example: a close at 400 ms gives Remaining = 1100, so the close is cancelled and
                ' TimerClose fires after 1100 ms. The stopwatch is stopped either way.
                Dim CurrentTime As Long = m_DisplayTimer.ElapsedMilliseconds
                m_DisplayTimer.Stop()

                If Not ForceClose AndAlso CurrentTime < MIN_DISPLAY_TIME Then

                    Dim Remaining As Long = MIN_DISPLAY_TIME - CurrentTime

                    ' The range check keeps CInt in range and the timer interval positive.
                    If Remaining > 0 And Remaining <= MIN_DISPLAY_TIME Then
                        e.Cancel = True
                        TimerClose.Interval = CInt(Remaining)
                        TimerClose.Enabled = True
                    End If

                End If

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub TimerClose_Tick(sender As Object, e As EventArgs) Handles TimerClose.Tick

        Try

            ' Disabling the timer first stops repeated ticks. ForceClose makes the re-entered
            ' FormClosing let this Close through.
            TimerClose.Enabled = False
            ForceClose = True
            Close()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        Try

            SyncLock m_CancelLock
                ' The token is Nothing when no operation was registered or after HideCancel, and
                ' then a click does nothing.
                If m_Token IsNot Nothing Then
                    m_Token.Cancel()
                End If
            End SyncLock

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Delegate Sub HideCancelDelegate()
    Public Sub HideCancel()

        Try

            If Me.InvokeRequired Then
                ' Call ourself on the GUI thread
                Me.Invoke(New HideCancelDelegate(AddressOf HideCancel))
            Else
                SyncLock m_CancelLock
                    ' Clearing the token makes later clicks harmless even if the button were still
                    ' reachable.
                    m_Token = Nothing
                    cmdCancel.Visible = False
                End SyncLock
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Delegate Sub ShowCancelDelegate(TokenSource As CancellationTokenSource)
    Public Sub ShowCancel(TokenSource As CancellationTokenSource)

        Try

            If Me.InvokeRequired Then
                ' Call ourself on the GUI thread
                Me.Invoke(New ShowCancelDelegate(AddressOf ShowCancel), TokenSource)
            Else
                SyncLock m_CancelLock
                    ' A Nothing token is ignored and leaves any earlier token and button state
                    ' unchanged.
                    If TokenSource IsNot Nothing Then
                        m_Token = TokenSource
                        cmdCancel.Visible = True
                    End If
                End SyncLock
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

#End Region

#Region "Form Methods"

    ''' <summary>
    ''' Sets the form labels.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetProgramLabels()

        Try

            lblVersion.Text = "Version:  " & My.Application.Info.Version.ToString()
            lblCopyRight.Text = My.Application.Info.Copyright

            ' A blank release date clears the label rather than showing an empty "Released:"
            ' prefix.
            Dim ReleaseDate As String = GetDateReleased()

            If String.IsNullOrWhiteSpace(ReleaseDate) = False Then
                lblDateReleased.Text = "Released:  " & ReleaseDate
            Else
                lblDateReleased.Text = String.Empty
            End If

            Me.Icon = My.Resources.BoxGray

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Centers the form on the display that holds the last position of the main window.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetScreenLocation()

        Dim ControlBoxLeft As Integer
        Dim ControlBoxTop As Integer
        Dim FormLeft As Integer
        Dim FormTop As Integer

        Try

            ' With one display the form simply centers, and the registry is not read.
            If Screen.AllScreens.Count <= 1 Then Me.StartPosition = FormStartPosition.CenterScreen : Return

            ' Missing registry values default to the primary working area's origin. A non-numeric
            ' value makes CInt throw, the empty Catch swallows it, and the designer's start
            ' position stays.
            ControlBoxLeft = CInt(GetStringFromReg(REG_KEY_MAIN_LEFT, CStr(Screen.PrimaryScreen.WorkingArea.Left)))
            ControlBoxTop = CInt(GetStringFromReg(REG_KEY_MAIN_TOP, CStr(Screen.PrimaryScreen.WorkingArea.Top)))

            ' Screen.FromPoint returns the display containing the point, or the nearest one.
            Dim Display As Screen = Screen.FromPoint(New Point(ControlBoxLeft, ControlBoxTop))

            If Display Is Nothing Then Me.StartPosition = FormStartPosition.CenterScreen : Return

            ' Example: a working area at Left 1920 with Width 1920 and a 400-wide form gives 1920
            ' + (1520 \ 2) = 2680.
            FormLeft = Display.WorkingArea.Left + ((Display.WorkingArea.Width - Me.Width) \ 2)
            FormTop = Display.WorkingArea.Top + ((Display.WorkingArea.Height - Me.Height) \ 2)

            Me.StartPosition = FormStartPosition.Manual
            Me.Left = FormLeft
            Me.Top = FormTop

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets the image for the buttons
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetupButtonImages()

        Try

            ' get correct button images (large or small)
            If m_Scaler.UseLargeImages Then
                cmdCancel.Image = My.Resources.BlackXLarge
            Else
                cmdCancel.Image = My.Resources.BlackXSmall
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Delegate Function ShowMessageBoxDelegate(ByVal params As MessageBoxParams) As DialogResult
    Public Function ShowMessageBox(ByVal params As MessageBoxParams) As DialogResult

        Try

            If Me.InvokeRequired Then
                ' Invoke returns Object, so the marshalled DialogResult must be cast back.
                Return CType(Me.Invoke(New ShowMessageBoxDelegate(AddressOf ShowMessageBox), params), DialogResult)
            Else
                Return MessageBox.Show(Me, params.Prompt, params.Title, params.Buttons, params.Icon, params.DefaultButton)
            End If

        Catch ex As Exception

            ' After an exception the function falls through and returns DialogResult.None, the
            ' default value.
            Trace.WriteLine(ex.ToString)

        End Try

    End Function

    Private Delegate Sub UpdateStatusDelegate(ByVal Message As String)
    Public Sub UpdateStatus(ByVal Message As String)

        Try

            If Me.InvokeRequired Then
                ' Call ourself on the GUI thread
                Me.Invoke(New UpdateStatusDelegate(AddressOf UpdateStatus), Message)
            Else
                ' Only reached on the GUI thread, so the label is set directly.
                lblStatus.Text = Message
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

#End Region

End Class
