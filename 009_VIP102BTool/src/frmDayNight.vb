' Lets a user view and edit, for each weekday, the day-start and night-start times of the box
' keyed by MacNum, then saves all seven days at once. On load, fourteen time pickers are built at
' runtime, one day and one night picker per weekday, placed against the designer's labels, and
' LoadData fills them from the database or from defaults. Every picker's ValueChanged sets a
' shared dirty flag, which is ignored while the form fills the pickers itself. On OK, SaveData
' rejects any day whose two times match, then writes the rows and flags the box for update inside
' one transaction before the form closes.
Imports System.Windows.Forms
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

Friend Class frmDayNight
    ''' <summary>
    ''' Key for both reading and writing; if empty or whitespace, loading shows defaults and saving
    ''' never reaches the database.
    ''' </summary>
    Private m_MacNum As String

    ''' <summary>
    ''' True while the form assigns picker values itself, so those ValueChanged events do not count
    ''' as user edits.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Set by user edits; SaveData treats False as nothing to save and succeeds without touching
    ''' the database.
    ''' </summary>
    Private m_InfoChanged As Boolean

    ''' <summary>
    ''' Indexed by DayOfWeek (Sunday = 0 to Saturday = 6), so an upper bound of 6 gives seven slots.
    ''' </summary>
    Private m_Labels(6) As Label
    Private m_DayTime(6) As DateTimePicker
    Private m_NightTime(6) As DateTimePicker

    Private Sub frmDayNight_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Raised before the pickers exist and are filled, so the initial values do not mark
            ' the data as changed.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray
            CreateTimeControls()
            LoadData(UseDefaults:=False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Reset in Finally so that even a failed load leaves the form clean and accepting user
            ' edits.
            m_InfoChanged = False
            m_IgnoreClicks = False
        End Try
    End Sub


    Private Sub frmDayNight_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            Dim DayOfWeek As DayOfWeek
            For DayOfWeek = System.DayOfWeek.Sunday To System.DayOfWeek.Saturday
                ' Labels are designer controls, so they are only dereferenced here; the runtime
                ' pickers are unhooked and disposed because this form created them.
                m_Labels(DayOfWeek) = Nothing
                If (m_DayTime(DayOfWeek) IsNot Nothing) Then
                    RemoveHandler m_DayTime(DayOfWeek).ValueChanged, AddressOf DtpValueChanged
                    m_DayTime(DayOfWeek).Dispose()
                    m_DayTime(DayOfWeek) = Nothing
                End If

                If (m_NightTime(DayOfWeek) IsNot Nothing) Then
                    RemoveHandler m_NightTime(DayOfWeek).ValueChanged, AddressOf DtpValueChanged
                    m_NightTime(DayOfWeek).Dispose()
                    m_NightTime(DayOfWeek) = Nothing
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' Clicks are not suppressed here, so any picker whose value the defaults change sets
            ' m_InfoChanged and OK will save the defaults.
            LoadData(UseDefaults:=True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim MsgShown As Boolean
            ' MsgShown separates a validation failure, already reported, from a database failure,
            ' so the user sees only one message.
            If SaveData(MsgShown) Then
                Me.Close()
            ElseIf Not MsgShown Then
                MsgBox("The Day / Night Timing could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function CreateTimeControls() As Boolean
        Try
            Dim idx As Integer
            Dim TabIndex As Integer = 1
            GroupBox1.SuspendLayout()

            m_Labels(DayOfWeek.Sunday) = lblSun
            m_Labels(DayOfWeek.Monday) = lblMon
            m_Labels(DayOfWeek.Tuesday) = lblTue
            m_Labels(DayOfWeek.Wednesday) = lblWed
            m_Labels(DayOfWeek.Thursday) = lblThu
            m_Labels(DayOfWeek.Friday) = lblFri
            m_Labels(DayOfWeek.Saturday) = lblSat


            Dim CtrlTag As String
            Dim PickerX As Integer
            Dim PickerWidth As Integer

            ' Pass 1 builds the day column and pass 2 the night column; each takes its X and width
            ' from its heading label and each row its Y from that weekday's label.
            For idx = 1 To 2
                If (idx = 1) Then
                    CtrlTag = "dtpDay"
                    PickerX = lblDay.Left
                    PickerWidth = lblDay.Width
                Else
                    CtrlTag = "dtpNight"
                    PickerX = lblNight.Left
                    PickerWidth = lblNight.Width
                End If

                For DayOfWeek As DayOfWeek = System.DayOfWeek.Sunday To System.DayOfWeek.Saturday
                    Dim NewCtrl As New DateTimePicker
                    AddHandler NewCtrl.ValueChanged, AddressOf DtpValueChanged
                    NewCtrl.CustomFormat = "hh:mm tt"
                    NewCtrl.Format = DateTimePickerFormat.Custom
                    NewCtrl.Location = New System.Drawing.Point(PickerX, m_Labels(DayOfWeek).Top)
                    NewCtrl.Name = CtrlTag & DayOfWeek
                    NewCtrl.ShowUpDown = True
                    NewCtrl.Size = New System.Drawing.Size(PickerWidth, 20)
                    ' Day pickers get tab indexes 1 to 7 and night pickers 8 to 14, so tabbing
                    ' runs down the day column, then the night column.
                    NewCtrl.TabIndex = TabIndex
                    ' Tag holds the weekday.
                    NewCtrl.Tag = DayOfWeek
                    GroupBox1.Controls.Add(NewCtrl)
                    TabIndex += 1

                    If (idx = 1) Then
                        m_DayTime(DayOfWeek) = NewCtrl
                    Else
                        m_NightTime(DayOfWeek) = NewCtrl
                    End If
                Next
            Next

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' In Finally so layout resumes even if creation fails partway; on failure the function
            ' returns False.
            GroupBox1.ResumeLayout(True)
        End Try
    End Function

    ''' <summary>
    ''' Shared by all fourteen pickers; it only records that something changed, not which picker
    ''' changed.
    ''' </summary>
    Private Sub DtpValueChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs)
        Try
            If (m_IgnoreClicks = False) Then
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    Private Function LoadData(ByVal UseDefaults As Boolean) As Boolean
        Dim Items As Dictionary(Of Integer, dbDayNightTime) = Nothing
        Try
            Dim MyDayTime As dbDayNightTime
            LoadData = True
            Cursor = Cursors.WaitCursor

            ' With defaults requested, Items stays Nothing, so every day takes InitDefaults
            ' values.
            If Not UseDefaults Then
                If String.IsNullOrWhiteSpace(m_MacNum) Then
                    LoadData = False
                ElseIf Not dbAccess.DayNightTimes_GetItems(m_MacNum, Items) Then
                    LoadData = False
                End If
            End If

            ' Pickers show only the time, so today at midnight is the base; DayHour 7 and DayMins
            ' 30 give today 07:30, shown as "07:30 AM".
            Dim dtNow As Date = DateTime.Now.Date
            For DayOfWeek As DayOfWeek = System.DayOfWeek.Sunday To System.DayOfWeek.Saturday
                MyDayTime = Nothing
                ' A stored row is used only when it exists for that day and reports ValidTimes;
                ' otherwise that day alone falls back to defaults.
                If Items IsNot Nothing AndAlso Items.ContainsKey(DayOfWeek) AndAlso Items(DayOfWeek).ValidTimes Then
                    MyDayTime = Items(DayOfWeek)
                End If

                If MyDayTime Is Nothing Then
                    MyDayTime = New dbDayNightTime
                    InitDefaults(MyDayTime, DayOfWeek)
                    MyDayTime.MacNum = Me.MacNum
                End If

                ' Day
                Dim TheDate As Date = DateAdd(DateInterval.Hour, MyDayTime.DayHour, dtNow)
                TheDate = DateAdd(DateInterval.Minute, MyDayTime.DayMins, TheDate)
                ' Raises ValueChanged; whether it counts as an edit depends on m_IgnoreClicks at
                ' the time.
                m_DayTime(DayOfWeek).Value = TheDate

                ' Night
                TheDate = DateAdd(DateInterval.Hour, MyDayTime.NightHour, dtNow)
                TheDate = DateAdd(DateInterval.Minute, MyDayTime.NightMins, TheDate)
                m_NightTime(DayOfWeek).Value = TheDate
            Next
        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim AllOK As Boolean
        Dim TransactionID As String = ""
        Try
            AllOK = True
            SaveData = False
            MsgShown = False
            Cursor = Cursors.WaitCursor

            ' No edits counts as success, so OK simply closes.
            If (m_InfoChanged = False) Then
                SaveData = True
            ElseIf Not String.IsNullOrWhiteSpace(m_MacNum) Then
                Dim List As New List(Of dbDayNightTime)
                Dim tm As Date
                For DayOfWeek As DayOfWeek = System.DayOfWeek.Sunday To System.DayOfWeek.Saturday
                    Dim Item As New dbDayNightTime
                    Item.MacNum = m_MacNum
                    Item.DayIndex = DayOfWeek

                    ' Only hour and minute are kept; the picker's date part is discarded.
                    tm = m_DayTime(DayOfWeek).Value
                    Item.DayHour = tm.Hour
                    Item.DayMins = tm.Minute

                    tm = m_NightTime(DayOfWeek).Value
                    Item.NightHour = tm.Hour
                    Item.NightMins = tm.Minute

                    ' The first day whose two times match stops the loop and focuses its night
                    ' picker; no rows are written in that case.
                    If Not Item.TimesMatch Then
                        List.Add(Item)
                    Else
                        AllOK = False
                        MsgBox("Day and night times cannot match each other.", MsgBoxStyle.Exclamation, "Invalid Times")
                        m_NightTime(DayOfWeek).Focus()
                        MsgShown = True
                        Exit For
                    End If
                Next

                If (AllOK = True) Then
                    ' The rows and the box's update flag share one transaction, so either both are
                    ' stored or neither is.
                    If Not dbAccess.Transaction_Begin(TransactionID) Then
                        AllOK = False
                    Else

                        If AllOK AndAlso Not dbAccess.DayNightTimes_AddEdit(m_MacNum, List) Then
                            AllOK = False
                        End If

                        If (AllOK = True) Then
                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                AllOK = False
                            End If
                        End If

                        ' Any failure after Begin rolls back, so no partial week is left behind.
                        If Not AllOK Then
                            dbAccess.Transaction_Rollback()
                        ElseIf Not dbAccess.Transaction_Commit() Then
                            AllOK = False
                        Else
                            SaveData = True
                            ' The main form is told only after a successful commit, so it never
                            ' shows a pending update for rolled-back data.
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            AllOK = False
            ' Rolls back using the ID from Transaction_Begin when an exception occurs partway
            ' through the save.
            dbAccess.Transaction_Rollback(TransactionID)
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

End Class
