''' <summary>
''' Edits the countdown-timer settings for the one box keyed by MacNum, using duration pickers, a
''' priority combo and two checkboxes. On load, InitControls sets fixed ranges and starting values,
''' then LoadData fills the controls from the stored dbAccess record or from InitDefaults. While
''' code fills the controls, m_IgnoreClicks keeps the change handlers from flagging edits. After
''' that, every user edit sets m_InfoChanged. OK calls SaveData, which skips the database when
''' nothing changed, validates through VerifyData, then writes the record and the box's
''' update-required flag in one transaction.
''' </summary>
Friend Class frmCountdown

    ''' <summary>
    ''' Key for every dbAccess call. When it is blank, LoadData shows defaults and SaveData refuses
    ''' to save any changes.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' True while code rather than the user is setting control values, so the change events those
    ''' assignments raise are ignored.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Set by any user edit. While it stays False, SaveData returns True without touching the
    ''' database.
    ''' </summary>
    Private m_InfoChanged As Boolean


    Private Sub frmCountdown_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Set before InitControls and LoadData so the change events their assignments raise do
            ' not mark the form as edited.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray
            InitControls()
            LoadData(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Placed in Finally so both flags are reset even if loading failed: the loaded values
            ' count as unchanged and later user edits are tracked.
            m_InfoChanged = False
            m_IgnoreClicks = False
        End Try

    End Sub

    Public Property MacNum() As String
        Get
            Return Me.m_MacNum
        End Get
        Set(value As String)
            m_MacNum = value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDefaults.Click
        Try
            ' m_IgnoreClicks is False here, so filling in the defaults fires the change handlers
            ' and marks the form changed; OK will then save the defaults.
            LoadData(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean

        Try
            ' MsgShown tells whether VerifyData already showed a dialog. The generic error is
            ' shown only when it did not, such as for a blank MacNum or a database failure.
            If SaveData(MsgShown) Then
                Me.Close()
            Else
                If MsgShown = False Then
                    MsgBox("The Countdown Timer settings could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub chkDownGoNeg_CheckedChanged(sender As Object, e As EventArgs) Handles chkDownGoNeg.CheckedChanged
        ' Just set the changed flag. We'll save them next time.
        Try
            If m_IgnoreClicks = False Then
                m_InfoChanged = True
                ' Called here because the handler is suppressed during load, when LoadData's
                ' Finally does the same job instead.
                Call SetupGoNegative()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' One handler for every other editable control; these only need the changed flag.
    ''' </summary>
    Private Sub CtrlValueChanged(sender As Object, e As EventArgs) Handles cboPriority.SelectedIndexChanged, dpDownInc.DurationChanged, dpDownMax.DurationChanged, dpDownMaxNeg.DurationChanged, dpDownMin.DurationChanged, dpDownSecs.DurationChanged, dpDownWarn.DurationChanged, chkDownBuzzZero.CheckedChanged
        ' Just a control has been changed. We'll save them next time.

        Try
            If m_IgnoreClicks = False Then
                m_InfoChanged = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function InitControls() As Boolean

        Try
            InitControls = True

            ' The items are the integers 0 to 99, so each item's index equals its value. 35 is the
            ' preferred selection, with index 0 used if that selection fails.
            cboPriority.Items.Clear()
            For x As Integer = 0 To 99
                cboPriority.Items.Add(x)
            Next
            If SelectComboValue(cboPriority, 35) = False Then
                cboPriority.SelectedIndex = 0
            End If

            dpDownSecs.MinValue = 1
            dpDownSecs.MaxValue = 14400
            dpDownSecs.Duration = 900

            dpDownInc.MinValue = 60
            dpDownInc.MaxValue = 300
            dpDownInc.Duration = 60

            dpDownMin.MinValue = 60
            dpDownMin.MaxValue = 600
            dpDownMin.Duration = 60

            dpDownMax.MinValue = 60
            dpDownMax.MaxValue = 14400
            dpDownMax.Duration = 3600

            dpDownWarn.MinValue = 0
            dpDownWarn.MaxValue = 3600
            dpDownWarn.Duration = 0

            dpDownMaxNeg.MinValue = 1
            dpDownMaxNeg.MaxValue = 3600
            ' The negative limit is held in the control as a positive size; SaveData negates it
            ' when writing.
            dpDownMaxNeg.Duration = Math.Abs(-10)


        Catch ex As Exception
            InitControls = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' With UseDefaults True the database is not read. The result is False for a blank MacNum, a
    ''' failed lookup or an unknown priority, yet the controls are filled in every one of these
    ''' cases.
    ''' </summary>
    Private Function LoadData(ByVal UseDefaults As Boolean) As Boolean
        Dim dItem As VoipDataAccess.DataItems.dbCountdown = Nothing

        Try
            LoadData = True
            Me.Cursor = Cursors.WaitCursor

            If UseDefaults = False Then
                ' Use actual data
                If String.IsNullOrWhiteSpace(m_MacNum) Then
                    LoadData = False
                Else
                    If dbAccess.Countdown_GetItem(m_MacNum, dItem) = False Then
                        LoadData = False
                    End If
                End If

            End If

            ' Covers the defaults path and a failed lookup, where dItem can remain Nothing.
            If dItem Is Nothing Then
                dItem = New VoipDataAccess.DataItems.dbCountdown
                InitDefaults(dItem)
            End If

            chkDownBuzzZero.Checked = dItem.DownBuzzZero
            chkDownGoNeg.Checked = dItem.DownGoNegative

            dpDownSecs.Duration = dItem.DownSeconds
            dpDownInc.Duration = dItem.DownIncrement
            dpDownMin.Duration = dItem.DownMinimum
            dpDownMax.Duration = dItem.DownMaximum
            dpDownWarn.Duration = dItem.DownWarn
            ' A stored -10 is shown as 10.
            dpDownMaxNeg.Duration = Math.Abs(dItem.DownMaxNegative)

            ' If a stored priority is not in the list, 35 is selected and the load reports
            ' failure.
            If SelectComboValue(cboPriority, dItem.DownPriority) = False Then
                ' Use default
                LoadData = False
                SelectComboValue(cboPriority, 35)
            End If


        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' During load the checkbox handler is suppressed, so this call is what syncs the
            ' enabled state of the negative-limit controls, even after an error.
            Call SetupGoNegative()
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Success As Boolean
        Dim TransID As String = ""
        Dim dItem As VoipDataAccess.DataItems.dbCountdown = Nothing

        Try
            Success = True
            SaveData = False
            MsgShown = False
            Me.Cursor = Cursors.WaitCursor

            ' Returns True so OK simply closes the form.
            If m_InfoChanged = False Then
                ' No changes so nothing to save.
                Return True
            End If

            If String.IsNullOrWhiteSpace(m_MacNum) Then Return False
            If VerifyData(MsgShown) = False Then Return False

            ' The existing record is fetched first so any fields this form does not edit keep
            ' their stored values. If the lookup fails, a fresh record gets default values.
            If dbAccess.Countdown_GetItem(m_MacNum, dItem) = False Then
                dItem = New VoipDataAccess.DataItems.dbCountdown
                InitDefaults(dItem)
            End If

            dItem.DownSeconds = dpDownSecs.Duration
            dItem.DownIncrement = dpDownInc.Duration
            dItem.DownMinimum = dpDownMin.Duration
            dItem.DownMaximum = dpDownMax.Duration
            dItem.DownWarn = dpDownWarn.Duration
            ' Negated back, so a control value of 10 is stored as -10.
            dItem.DownMaxNegative = -dpDownMaxNeg.Duration
            dItem.DownBuzzZero = chkDownBuzzZero.Checked
            dItem.DownGoNegative = chkDownGoNeg.Checked
            ' CInt of the item text is exact because the items are plain integers.
            If cboPriority.SelectedItem IsNot Nothing Then
                dItem.DownPriority = CInt(cboPriority.SelectedItem.ToString)
            End If

            ' Success gates each step. Saving the record and setting the box's update-required
            ' flag share one transaction, so a failure in either rolls back both. frmMaine is told
            ' only after a successful commit.
            If Success Then
                If dbAccess.Transaction_Begin(TransID) = False Then
                    Success = False
                Else
                    If Success Then
                        If dbAccess.Countdown_AddEdit(dItem) = False Then Success = False
                    End If

                    If Success Then
                        If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then Success = False
                    End If

                    ' Finished. Commit the transaction if no problems.
                    If Success = False Then
                        dbAccess.Transaction_Rollback()
                    ElseIf dbAccess.Transaction_Commit = False Then
                        Success = False
                    Else
                        ' Worked!
                        SaveData = True
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                    End If
                End If
            End If

        Catch ex As Exception
            Success = False
            ' The catch path passes TransID to the rollback, unlike the plain failure path above.
            dbAccess.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' The negative-limit label and picker are usable only while going negative is allowed.
    ''' </summary>
    Private Sub SetupGoNegative()

        Try
            Dim chked As Boolean = chkDownGoNeg.Checked
            lblDownMaxNeg.Enabled = chked
            dpDownMaxNeg.Enabled = chked

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each check runs only while no message has been set yet, so only the first failure is
    ''' reported. For example, a minimum of 600 with a maximum of 300 reports the minimum/maximum
    ''' message and skips the start and warning checks.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim Msg As String
        Dim MinValue, MaxValue, StartValue, WarnValue As Integer
        Dim BadCtrl As Control = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor
            VerifyData = False
            MsgShown = False
            Msg = ""

            '----- make sure the min-start-max values are kosher
            MinValue = dpDownMin.Duration
            MaxValue = dpDownMax.Duration
            StartValue = dpDownSecs.Duration

            WarnValue = dpDownWarn.Duration


            ' The checks ----------------------------------------
            If Msg = "" And Not MsgShown Then
                If MinValue > MaxValue Then
                    Msg = "The Countdown Minimum cannot be greater than the Maximum."
                End If
            End If

            If Msg = "" And Not MsgShown Then
                ' The bounds are inclusive: with a minimum of 60 and a maximum of 3600, a start of
                ' 60 or 3600 passes and a start of 30 fails.
                If StartValue < MinValue Or StartValue > MaxValue Then
                    Msg = "The Start Time must come between the Minimum and Maximum."
                End If
            End If

            If Msg = "" And Not MsgShown Then
                ' The warning is checked only against the maximum, so a warning above the start
                ' time is accepted.
                If WarnValue > MaxValue Then
                    Msg = "The Countdown Warning cannot be greater than the Maximum."
                End If
            End If


            ' The Result ----------------------------------------
            If Msg = "" And Not MsgShown Then
                VerifyData = True
            Else
                ' The cursor is reset before the dialog so the wait cursor is not shown over the
                ' message.
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Data")
                    If BadCtrl IsNot Nothing Then
                        If BadCtrl.Enabled = True Then
                            BadCtrl.Focus()
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function


End Class
