Imports System.Text.RegularExpressions
Imports System.ComponentModel

Friend Class DurationPicker
    Inherits System.Windows.Forms.UserControl

    'This class combines three text boxes that represent hours, minutes,
    'and seconds into one control.  Note that within this class we will
    'call the text boxes "boxes" to distinguish them from the actual
    'control, we call the UserControl the "control" and the Label the "label".

#Region "Private members"

#Region "Private types"

    ''' <summary>
    ''' Holds the parts of a split duration. All parts are 0 unless SplitNumSeconds fills them.
    ''' </summary>
    Private Class TimeInfo
        Property Hours() As Integer
        Property Minutes() As Integer
        Property Seconds() As Integer

        Public Sub New()
            Hours = 0
            Minutes = 0
            Seconds = 0
        End Sub
    End Class

#End Region

#Region "Private constants"

    ''' <summary>
    ''' Color values cannot be Const in Visual Basic, so these are plain fields.
    ''' </summary>
    Private ENABLED_COLOR As Color = SystemColors.Window
    Private DISABLED_COLOR As Color = SystemColors.Control
    Private Const MAX_LENGTH As Integer = 2
    ''' <summary>
    ''' 86400 shows as 24:00:00. 5999 is 99:59, the most that fits two-digit minutes once hours are
    ''' hidden.
    ''' </summary>
    Private Const MAX_SECONDS_FULL As Integer = 86400
    Private Const MAX_SECONDS_SMALL As Integer = 5999

#End Region

#Region "Private variables"

    Private m_OrigPosHours As Integer
    Private m_OrigPosMins As Integer
    Private m_OrigPosSecs As Integer
    Private m_MinValue As Integer = 0
    Private m_MaxValue As Integer = MAX_SECONDS_FULL
    Private m_ShowHours As Boolean = True
    Private m_ReduceSpace As Boolean = True
    ''' <summary>
    ''' While True, the TextChanged handlers skip validation. Only SetValue sets it.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = False

#End Region

#End Region

#Region "Events"

    'Thrown when the duration has changed.  Note that this can also be
    'thrown if a value not changed from the text box on the screen
    'is changed programmatically.
    Public Shadows Event DurationChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "Public members"

#Region "Construction and destruction"

    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Save these off so we can slide the text boxes over
        'if the hours text box is not displayed.
        m_OrigPosHours = txtHours.Left
        m_OrigPosMins = txtMins.Left
        m_OrigPosSecs = txtSecs.Left

        'Set the max lengths of the text boxes so we don't have to display
        'a garish number ("000000") or screw up our layout.
        txtHours.MaxLength = MAX_LENGTH
        ' The TextChanged handlers compare against MaxLength to decide when a box is full and
        ' focus moves on, so it has to match the two-digit layout.
        txtMins.MaxLength = MAX_LENGTH
        txtSecs.MaxLength = MAX_LENGTH

    End Sub

#End Region

#Region "Properties"

    <DefaultValue(0)>
    Public Overloads Property Duration() As Integer
        Get
            Dim SecondsValue As Integer

            'Return the value calculated from combining the boxes,
            'making sure the value conforms to both the min and max 
            'range.
            SecondsValue = Me.TotalSeconds(Me.Hours, Me.Minutes,
                Me.Seconds)
            ' While typing, the boxes can hold a value below the floor because the floor is only
            ' checked at full length, so the read is clamped as well.
            If SecondsValue < Me.m_MinValue Then
                SecondsValue = Me.m_MinValue
            ElseIf SecondsValue > Me.m_MaxValue Then
                SecondsValue = Me.m_MaxValue
            End If

            Return SecondsValue

        End Get
        Set(ByVal value As Integer)

            'Supply some seconds to the control, which will loop
            'back to fill up our text boxes.
            Me.SetValue(value)

        End Set
    End Property

    Public ReadOnly Property MaxDurationString() As String
        Get

            Dim SplitTime As TimeInfo
            Dim HoursStr As String
            Dim MinsStr As String
            Dim secsStr As String

            SplitTime = Me.SplitNumSeconds(m_MaxValue)
            HoursStr = Me.FormatTimeValue(SplitTime.Hours)
            MinsStr = Me.FormatTimeValue(SplitTime.Minutes)
            secsStr = Me.FormatTimeValue(SplitTime.Seconds)

            'Return the max values in string format if necessary
            If m_ShowHours Then
                Return String.Format("{0}:{1}:{2}", HoursStr, MinsStr, secsStr)
            Else
                Return String.Format("{0}:{1}", MinsStr, secsStr)
            End If

        End Get
    End Property

    Public ReadOnly Property Hours() As Integer
        Get

            'Return the number of hours in the hours box
            If (Not m_ShowHours) Or (txtHours.Text.Length = 0) Then
                Return 0
            Else
                ' Hidden hours count as 0 whatever the box holds, and an empty box also reads as
                ' 0.
                Return CInt(txtHours.Text)
            End If

        End Get
    End Property

    Public ReadOnly Property Minutes() As Integer
        Get

            'Return the number of minutes in the minutes box
            If txtMins.Text.Length = 0 Then
                Return 0
            Else
                Return CInt(txtMins.Text)
            End If

        End Get
    End Property

    Public ReadOnly Property Seconds() As Integer
        Get

            'Return the number of seconds in the seconds box
            If txtSecs.Text.Length = 0 Then
                Return 0
            Else
                Return CInt(txtSecs.Text)
            End If

        End Get
    End Property

    <DefaultValue(MAX_SECONDS_FULL)>
    Public Property MaxValue() As Integer
        Get
            Return m_MaxValue
        End Get
        Set(ByVal value As Integer)

            Dim Dur As Integer
            Dim TestVal As Integer

            'Set the ceilings of this control
            Dur = Me.Duration
            ' A ceiling below the floor collapses onto the floor.
            If value < m_MinValue Then
                m_MaxValue = m_MinValue
            Else
                ' The cap follows the current layout: 86400 with hours shown, 5999 without.
                If m_ShowHours Then
                    TestVal = MAX_SECONDS_FULL
                Else
                    TestVal = MAX_SECONDS_SMALL
                End If
                If value > TestVal Then
                    m_MaxValue = TestVal
                Else
                    m_MaxValue = value
                End If
            End If
            ' Dur was clamped to the old range; writing it back re-clamps the boxes to the new
            ' ceiling.
            Me.Duration = Dur

        End Set
    End Property

    <DefaultValue(0)>
    Public Property MinValue() As Integer
        Get
            Return m_MinValue
        End Get
        Set(ByVal value As Integer)

            'Set the floor of this control
            Dim Dur As Integer

            Dur = Me.Duration
            ' Negative floors become 0, and a floor above the ceiling becomes the ceiling. The
            ' saved Dur is then re-applied so the boxes respect the new floor.
            If value < 0 Then
                m_MinValue = 0
            ElseIf value > m_MaxValue Then
                m_MinValue = m_MaxValue
            Else
                m_MinValue = value
            End If
            Me.Duration = Dur

        End Set
    End Property

    <DefaultValue(True)>
    Public Property ReduceSpace() As Boolean
        Get
            Return m_ReduceSpace
        End Get
        Set(ByVal value As Boolean)

            If value <> Me.m_ReduceSpace Then
                Me.m_ReduceSpace = value
                ' AdjustSpacing reads m_ReduceSpace, so the field is set first.
                Me.AdjustSpacing()
            End If

        End Set
    End Property

    <DefaultValue(True)>
    Public Property ShowHours() As Boolean
        Get
            Return m_ShowHours
        End Get
        Set(ByVal value As Boolean)

            Dim Dur As Integer

            'Show or hide the hours box based on the passed flag
            If value <> Me.m_ShowHours Then

                'Save the current duration here so that it doesn't get lost
                'while we overwrite values and resize the text boxes on the
                'screen.
                Dur = Me.Duration
                ' Duration is read before the flag flips because Hours returns 0 once m_ShowHours
                ' is False, so reading it afterwards would lose the hours part.
                Me.m_ShowHours = value

                'We need to adjust spacing here in case the adjacent labels
                'have grown or shrunk.
                Me.AdjustSpacing()

                If value Then

                    'When we show the hours textbox, everything goes back to normal
                    Me.lblColon2.Visible = True
                    ' Showing hours again restores the original positions but leaves MinValue and
                    ' MaxValue as they are.
                    Me.txtHours.Visible = True
                    Me.txtMins.Left = m_OrigPosMins
                    Me.txtSecs.Left = m_OrigPosSecs

                Else

                    'When we hide the hours textbox, the minutes textbox takes
                    'on the position of the hours textbox, and the seconds
                    'textbox takes on the position of the minutes text box.
                    'We must also make sure that the min/max values fall into
                    'the "seconds only" range.
                    Me.lblColon2.Visible = False
                    ' With hours hidden, lblColon1 lies between the shifted boxes, so lblColon2 is
                    ' the one hidden.
                    Me.txtHours.Visible = False
                    Me.txtMins.Left = m_OrigPosHours
                    Me.txtSecs.Left = m_OrigPosMins
                    ' The floor is reset before the ceiling. MaxValue collapses onto m_MinValue
                    ' when given a smaller value, so with a floor above 5999 the ceiling could not
                    ' come down to MAX_SECONDS_SMALL. The floor goes to 0 here, not to 5999.
                    If Me.m_MinValue > MAX_SECONDS_SMALL Then
                        Me.MinValue = 0
                    End If
                    If Me.m_MaxValue > MAX_SECONDS_SMALL Then
                        Me.MaxValue = MAX_SECONDS_SMALL
                    End If

                End If

                ' Re-applies the saved value under the new layout and range. For example, 7200
                ' seconds with hours hidden clamps to 5999 and shows as 99:59.
                Me.Duration = Dur

            End If

        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Shadows Sub SetAllToolTips(ByVal TipObj As ToolTip,
            ByVal str As String)

        Dim CurrCtrl As Control

        Try

            'Avoid any nulls and checking for nulls on all the controls inside.
            'We want all the controls and the control itself to have the same
            'tool tip, to avoid a long disorienting period just waiting to hover 
            'in just the right place.
            If TipObj IsNot Nothing Then
                TipObj.SetToolTip(Me, str)
                ' Only direct children get the tip, which is enough to cover every box and label
                ' here.
                For Each CurrCtrl In Me.Controls
                    TipObj.SetToolTip(CurrCtrl, str)
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

#End Region

#Region "Handled events"

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)

        Dim BackColorObj As Color

        Try

            'Whenever this control becomes enabled, give it a white background
            'like a text box.  When it becomes disabled, give it a grayish 
            'background like a text box.  Note that the actual textboxes need
            'to become the same color.
            MyBase.OnEnabledChanged(e)
            If Me.Enabled Then
                BackColorObj = Me.ENABLED_COLOR
            Else
                BackColorObj = Me.DISABLED_COLOR
            End If
            ' The base call has already raised EnabledChanged before the colors change. The boxes
            ' and labels get the same color so the control reads as one field.
            Me.BackColor = BackColorObj
            txtHours.BackColor = BackColorObj
            txtMins.BackColor = BackColorObj
            txtSecs.BackColor = BackColorObj
            lblColon1.BackColor = BackColorObj
            lblColon2.BackColor = BackColorObj

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TextBox_Click(ByVal sender As System.Object,
        ByVal e As System.EventArgs) Handles txtSecs.Click,
        txtMins.Click, txtHours.Click

        Dim CurrBox As TextBox

        Try

            'Highlight the text whenever any box becomes clicked
            CurrBox = CType(sender, TextBox)
            ' Selecting everything lets the next keystrokes replace both digits instead of running
            ' into MaxLength.
            Me.SelectText(CurrBox)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object,
        ByVal e As System.EventArgs) Handles txtSecs.GotFocus,
        txtMins.GotFocus, txtHours.GotFocus

        Dim CurrBox As TextBox

        Try

            'Highlight the text whenever any box gets focus
            CurrBox = CType(sender, TextBox)
            Me.SelectText(CurrBox)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TextBox_KeyPress(ByVal sender As Object,
        ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSecs.KeyPress,
        txtMins.KeyPress, txtHours.KeyPress

        Try

            'Trap at the beginning here all the key pressed, making sure
            'they are what we want.  We later assume the values will parse
            'without error.  Allow only the input of digits.  We have disabled 
            'shortcuts on our underlying text boxes so we can intercept the
            'Ctrl+V's, Ctrl+C's, etc.
            Dim AsciiVal As Integer

            AsciiVal = AscW(e.KeyChar)
            ' Only printable ASCII is filtered here. Control characters such as Backspace pass
            ' through, and characters above 126 are not blocked, which is why the TextChanged
            ' handlers check again with IsDigitString. Chr(Keys.D0) through Chr(Keys.D9) are the
            ' characters "0" through "9".
            If ((AsciiVal >= 32) And (AsciiVal <= 126)) Then
                If (e.KeyChar < Chr(Keys.D0)) Or (e.KeyChar > Chr(Keys.D9)) Then
                    e.Handled = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    Private Sub TextBox_LostFocus(ByVal sender As Object,
        ByVal e As System.EventArgs) Handles txtSecs.LostFocus,
        txtMins.LostFocus, txtHours.LostFocus

        Dim CurrValue As String

        Try

            'Ensure two-digit strings on these three boxes.
            CurrValue = CType(sender, TextBox).Text
            If CurrValue.Length < 2 Then
                ' Short entries are padded, so "5" becomes "05" and an empty box becomes "00". The
                ' new text raises TextChanged at full length, which is where the floor and
                ' rollover checks run.
                CType(sender, TextBox).Text = Me.LeadingZeros(CurrValue, 2)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub txtHours_KeyDown(ByVal sender As Object,
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHours.KeyDown

        Dim hrs As Integer
        Dim mins As Integer
        Dim secs As Integer
        Dim PrevValue As Integer
        Dim CurrValue As Integer

        Try

            'Intercept and handle ourselves the up and down arrow keys to 
            'increase and decrease the current hours value.  Handle and consume 
            'up and down values in the textbox, but intercept up and down values
            'for Left and Right values.
            If (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then

                hrs = Me.Hours
                mins = Me.Minutes
                secs = Me.Seconds
                PrevValue = Me.TotalSeconds(hrs, mins, secs)

                If e.KeyCode = Keys.Up Then
                    hrs += 1
                ElseIf (e.KeyCode = Keys.Down) AndAlso (hrs > 0) Then
                    hrs -= 1
                End If
                CurrValue = Me.TotalSeconds(hrs, mins, secs)

                ' A step past the range snaps to the nearest bound. With the default ceiling, Up
                ' from 23:30:00 gives 88200 and lands on 86400, shown as 24:00:00.
                If CurrValue < Me.m_MinValue Then
                    CurrValue = Me.m_MinValue
                ElseIf CurrValue > Me.m_MaxValue Then
                    CurrValue = Me.m_MaxValue
                End If
                ' The key is consumed even when nothing changes, so the arrow never reaches the
                ' box itself.
                If CurrValue <> PrevValue Then
                    Me.SetValue(CurrValue)
                    Me.SelectText(Me.txtHours)
                End If

                'Handle and consume this key if we made it inside of this blurb
                e.Handled = True

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub txtMins_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtMins.KeyDown

        Dim hrs As Integer
        Dim mins As Integer
        Dim secs As Integer
        Dim PrevValue As Integer
        Dim CurrValue As Integer

        Try

            'Intercept and handle ourselves the up and down arrow keys to 
            'increase and decrease the current minutes value.  Handle and consume 
            'up and down values in the textbox, but intercept up and down values
            'for Left and Right values.
            If (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then

                hrs = Me.Hours
                mins = Me.Minutes
                secs = Me.Seconds
                PrevValue = Me.TotalSeconds(hrs, mins, secs)

                If e.KeyCode = Keys.Up Then
                    ' Up from 59 gives 60, which SetValue carries into hours. With hours hidden,
                    ' minutes keep counting up to the ceiling, at most 99.
                    mins += 1
                ElseIf (e.KeyCode = Keys.Down) AndAlso (mins > 0) Then
                    mins -= 1
                End If
                CurrValue = Me.TotalSeconds(hrs, mins, secs)

                If CurrValue < Me.m_MinValue Then
                    CurrValue = Me.m_MinValue
                ElseIf CurrValue > Me.m_MaxValue Then
                    CurrValue = Me.m_MaxValue
                End If
                If CurrValue <> PrevValue Then
                    Me.SetValue(CurrValue)
                    Me.SelectText(Me.txtMins)
                End If

                'Handle and consume this key if we made it inside of this blurb
                e.Handled = True

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub txtSecs_KeyDown(ByVal sender As Object,
        ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSecs.KeyDown

        Dim hrs As Integer
        Dim mins As Integer
        Dim secs As Integer
        Dim PrevValue As Integer
        Dim CurrValue As Integer

        Try

            'Intercept and handle ourselves the up and down arrow keys to 
            'increase and decrease the current seconds value.  Handle and consume 
            'up and down values in the textbox, but intercept up and down values
            'for Left and Right values.
            If (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then

                hrs = Me.Hours
                mins = Me.Minutes
                secs = Me.Seconds
                PrevValue = Me.TotalSeconds(hrs, mins, secs)

                If e.KeyCode = Keys.Up Then
                    secs += 1
                ElseIf (e.KeyCode = Keys.Down) AndAlso (secs > 0) Then

                    'We only care about seconds here since the minimum value
                    'is either 0 or a positive number
                    secs -= 1
                End If
                ' Unlike the hours and minutes handlers, a step that would leave the range is
                ' dropped rather than clamped, so Up at the ceiling does nothing. A step from 59
                ' gives 60, which SetValue carries: 00:01:59 becomes 00:02:00.
                CurrValue = Me.TotalSeconds(hrs, mins, secs)

                'If we didn't violate some boundary yet the value actually
                'changed, assign it and highlight it.
                If (CurrValue <> PrevValue) AndAlso ((CurrValue >= Me.m_MinValue) And
                        (CurrValue <= Me.m_MaxValue)) Then
                    Me.SetValue(CurrValue)
                    Me.SelectText(Me.txtSecs)
                End If

                'Handle and consume this key if we made it inside of this blurb
                e.Handled = True

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub txtHours_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtHours.TextChanged

        Dim hrs As Integer
        Dim mins As Integer
        Dim secs As Integer
        Dim CurrValue As Integer
        Dim HoursVal As String

        Try

            If Not Me.m_IgnoreClicks Then

                HoursVal = txtHours.Text
                mins = Me.Minutes
                secs = Me.Seconds
                If HoursVal.Length > 0 Then

                    'If the user accidentally put something else in ... take it out.
                    If Not Me.IsDigitString(HoursVal) Then
                        ' Non-digit text resets just this part to 0 and keeps the other parts.
                        CurrValue = Me.TotalSeconds(0, mins, secs)
                        Me.SetValue(CurrValue)

                        'If we violoate the max boundary, take it back. 
                        'Otherwise, validate the minimum boundary when the automatic 
                        'leading zeroes are activated later.
                    Else
                        hrs = CType(HoursVal, Integer)
                        CurrValue = Me.TotalSeconds(hrs, mins, secs)
                        If CurrValue > Me.m_MaxValue Then
                            Me.SetValue(Me.m_MaxValue)
                        ElseIf (HoursVal.Length = txtHours.MaxLength) AndAlso
                                (CurrValue < Me.m_MinValue) Then
                            Me.SetValue(Me.m_MinValue)
                        End If
                    End If

                    'When we hit the max length, move focus to the next text box.
                    If txtHours.Text.Length = txtHours.MaxLength Then
                        ' After any SetValue the box holds two digits, so focus moves on in that
                        ' case as well.
                        txtMins.Focus()
                    End If

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' This is raised on every text change, including rewrites done by SetValue while
            ' m_IgnoreClicks is set and changes that threw. One programmatic set can therefore
            ' raise it up to three times, once per box whose text changes.
            RaiseEvent DurationChanged(Me, New EventArgs)
        End Try

    End Sub

    Private Sub txtMins_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtMins.TextChanged

        Dim TotalVal As Integer
        Dim MinsVal As Integer
        Dim hrs As Integer
        Dim secs As Integer
        Dim MinsStr As String

        Try

            If Not Me.m_IgnoreClicks Then

                MinsStr = txtMins.Text
                hrs = Me.Hours
                secs = Me.Seconds
                If MinsStr.Length > 0 Then

                    'If the user accidentally put something else in ... take it out.
                    If Not Me.IsDigitString(MinsStr) Then
                        TotalVal = Me.TotalSeconds(hrs, 0, secs)
                        Me.SetValue(TotalVal)

                        'If we violoate the max boundary, take it back. Otherwise,
                        'validate the minimum boundary and the maximum minutes
                        'boundary when the automatic leading zeroes are activated later.
                        'Allow minutes which are too large to roll over into the
                        'hours column of the next time span.
                    Else
                        MinsVal = CType(MinsStr, Integer)
                        TotalVal = Me.TotalSeconds(hrs, MinsVal, secs)
                        ' The ceiling is checked on every keystroke, but the floor only once both
                        ' digits are present. With a floor of 600, typing a single "1" reads as 60
                        ' seconds and would snap to the floor before the second digit arrived. The
                        ' padding done on LostFocus brings short entries to full length, and that
                        ' triggers the floor check.
                        If TotalVal > Me.m_MaxValue Then
                            Me.SetValue(Me.m_MaxValue)
                        ElseIf MinsStr.Length = txtMins.MaxLength Then
                            If TotalVal < Me.m_MinValue Then
                                Me.SetValue(Me.m_MinValue)
                            ElseIf (MinsVal > 59) And (Me.m_ShowHours) Then
                                ' Rollover only happens with hours shown; with hours hidden,
                                ' minutes up to 99 stay as typed. Example: 01:75:10 becomes
                                ' 02:15:10, the same 8110 seconds.
                                MinsVal = MinsVal Mod 60
                                hrs += 1
                                TotalVal = Me.TotalSeconds(hrs, MinsVal, secs)
                                Me.SetValue(TotalVal)
                            End If
                        End If
                    End If

                    'When we hit the max length, move focus to the next text box.
                    If txtMins.Text.Length = txtMins.MaxLength Then
                        txtSecs.Focus()
                    End If

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            RaiseEvent DurationChanged(Me, New EventArgs)
        End Try

    End Sub

    Private Sub txtSecs_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txtSecs.TextChanged

        Dim TotalVal As Integer
        Dim SecsVal As Integer
        Dim hrs As Integer
        Dim mins As Integer
        Dim SecsStr As String

        Try

            If Not Me.m_IgnoreClicks Then

                SecsStr = txtSecs.Text
                hrs = Me.Hours
                mins = Me.Minutes
                If SecsStr.Length > 0 Then

                    'If the user accidentally put something else in ... take it out.
                    If Not Me.IsDigitString(SecsStr) Then
                        TotalVal = Me.TotalSeconds(hrs, mins, 0)
                        Me.SetValue(TotalVal)
                        Me.SelectText(Me.txtSecs)

                        'Subsequently, if there are seconds values we violoate the 
                        'max boundary, take it back.  Otherwise, validate the minimum 
                        'boundary and the maximum seconds boundary when the automatic 
                        'leading zeroes are activated later.  Allow seconds which 
                        'are too large to roll over into the minutes column.
                    Else
                        SecsVal = CType(SecsStr, Integer)
                        TotalVal = Me.TotalSeconds(hrs, mins, SecsVal)
                        If TotalVal > Me.m_MaxValue Then
                            Me.SetValue(Me.m_MaxValue)
                            Me.SelectText(Me.txtSecs)
                        ElseIf SecsStr.Length = txtSecs.MaxLength Then
                            If TotalVal < Me.m_MinValue Then
                                Me.SetValue(Me.m_MinValue)
                                Me.SelectText(Me.txtSecs)
                            ElseIf SecsVal > 59 Then
                                ' Example: 00:02:75 becomes 00:03:15. If the carry makes minutes
                                ' 60, SetValue splits that into the next hour.
                                SecsVal = SecsVal Mod 60
                                mins += 1
                                TotalVal = Me.TotalSeconds(hrs, mins, SecsVal)
                                Me.SetValue(TotalVal)
                                Me.SelectText(Me.txtSecs)
                            End If
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            RaiseEvent DurationChanged(Me, New EventArgs)
        End Try

    End Sub

#End Region

#Region "Private methods"

    Private Sub AdjustSpacing()

        Try

            'If the show hours flag is set, all values are shown with two
            'digits and full colons, no matter whether the space reduction
            'flag is set.
            If Me.m_ShowHours Then
                txtMins.TextAlign = HorizontalAlignment.Center
                txtSecs.TextAlign = HorizontalAlignment.Center

                'If the only values being shown are in seconds format,
                'aligning the text right is optional.
            ElseIf Me.m_ReduceSpace Then
                ' With only minutes and seconds shown, right-aligning minutes and left-aligning
                ' seconds pulls both values against the colon between them.
                txtMins.TextAlign = HorizontalAlignment.Right
                txtSecs.TextAlign = HorizontalAlignment.Left
            Else
                txtMins.TextAlign = HorizontalAlignment.Center
                txtSecs.TextAlign = HorizontalAlignment.Center
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Pads to two digits but never truncates. Values stay within two digits only because the
    ''' ceiling is at most 86400 (24:00:00) with hours shown and 5999 (99:59) with hours hidden.
    ''' </summary>
    Private Function FormatTimeValue(ByVal value As Integer) As String

        If value < 0 Then value = 0
        Dim Numstr As String = value.ToString
        If Numstr.Length < 2 Then
            Numstr = Me.LeadingZeros(Numstr, 2)
        End If
        Return Numstr

    End Function

    Private Function IsDigitString(ByVal str As String) As Boolean

        Dim x As Regex

        Try

            ' Anchoring at both ends makes the whole string count, and an empty string fails.
            ' [0-9] is used because \d would also match non-ASCII digits.
            x = New Regex("\A[0-9]+\z")

            Return (x.Match(str)).Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Pads to numChars and also cuts from the left: "5" gives "05", "" gives "00", and "123" gives
    ''' "23".
    ''' </summary>
    Private Function LeadingZeros(ByVal ourStr As String, ByVal numChars As Integer) _
        As String

        'Appends zeros to the beginning of the string such that the 
        'total string length equals numChars
        Return Microsoft.VisualBasic.Right(New String("0"c, numChars) &
            ourStr, numChars)

    End Function

    Private Sub SelectText(ByVal CurrBox As TextBox)

        Try

            'Make sure the passed control is not nothing and select all of the
            'text on the passed object.
            If CurrBox IsNot Nothing Then
                CurrBox.SelectionStart = 0
                CurrBox.SelectionLength = CurrBox.Text.Length
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub SetValue(ByVal value As Integer)

        Dim IgnoreClicks As Boolean
        Dim CurrInfo As TimeInfo

        Try

            'Avoid the re-entrant nightmare of text changed event handlers 
            'calling each other by preventing the text changed event handler
            'from executing when processing the innards of this thing.
            IgnoreClicks = Me.m_IgnoreClicks
            ' The previous flag is saved and restored in Finally instead of simply cleared, so a
            ' nested call still leaves an outer SetValue suppressing the handlers. The handlers
            ' still raise DurationChanged while suppressed, because that raise sits in their
            ' Finally blocks.
            Me.m_IgnoreClicks = True

            'Force the value to be within our expected range
            If value < Me.m_MinValue Then
                value = Me.m_MinValue
            ElseIf value > Me.m_MaxValue Then
                value = Me.m_MaxValue
            End If

            'Set the values of each of our text boxes.
            CurrInfo = Me.SplitNumSeconds(value)
            txtHours.Text = Me.FormatTimeValue(CurrInfo.Hours)
            txtMins.Text = Me.FormatTimeValue(CurrInfo.Minutes)
            txtSecs.Text = Me.FormatTimeValue(CurrInfo.Seconds)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.m_IgnoreClicks = IgnoreClicks
        End Try

    End Sub

    Private Function SplitNumSeconds(ByVal NumSeconds As Integer) As TimeInfo

        Dim SecondsLeft As Integer

        Try

            'Given a number of seconds, return an object containing the values
            'of seconds, minutes, and hours represented by that value.
            Dim TimeInfoObj As New TimeInfo

            ' Zero or negative input leaves all parts at 0. Example: 3725 gives 1, 2, 5 with hours
            ' shown, and 62, 5 with hours hidden.
            If NumSeconds > 0 Then
                If Me.m_ShowHours Then
                    SecondsLeft = NumSeconds Mod 3600
                    TimeInfoObj.Hours = NumSeconds \ 3600
                    TimeInfoObj.Minutes = SecondsLeft \ 60
                    TimeInfoObj.Seconds = SecondsLeft Mod 60
                Else
                    TimeInfoObj.Hours = 0
                    TimeInfoObj.Minutes = NumSeconds \ 60
                    TimeInfoObj.Seconds = NumSeconds Mod 60
                End If
            End If

            Return TimeInfoObj

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return New TimeInfo
        End Try

    End Function

    Private Function TotalSeconds(ByVal hrs As Integer, ByVal mins As Integer,
        ByVal secs As Integer) As Integer

        Try

            'Never allow a negative value.
            If hrs < 0 Then
                hrs = 0
            End If
            If mins < 0 Then
                mins = 0
            End If
            If secs < 0 Then
                secs = 0
            End If

            ' There is no ceiling here; callers clamp. Example: 1, 30, 5 gives 5405. With
            ' two-digit boxes the largest result is 362439, well within Integer.
            TotalSeconds = (hrs * 3600) + (mins * 60) + secs

            'Allow anything to go over the max and handle the adjustment
            'manually.
            Return TotalSeconds

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return 0
        End Try

    End Function

#End Region

End Class
