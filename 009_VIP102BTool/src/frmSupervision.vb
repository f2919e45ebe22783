' Edits the supervision settings of one channel, input or ground-fault record, picked by MacNum,
' ItemIndex and SuperType, which the caller must set before the form loads. On Load, InitControls
' fills the interval-unit combo and LoadData reads the record through dbAccess. For channels,
' LoadData also checks whether the device supports self-supervision, which swaps the
' repeat-interval panel for a test-time picker. The interval is stored in seconds and shown in the
' largest unit that divides it evenly. SaveData converts it back, writes the record and the box's
' update-required flag in one transaction, then notifies the main form. m_IgnoreClicks stops
' changes made by code from setting m_InfoChanged, and an unchanged form writes nothing.
Imports VIP102BTool.modVIPTool
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Friend Class frmSupervision

    ''' <summary>
    ''' Seconds per day, hour and minute, used to convert the stored interval to and from the unit
    ''' picked in cboRptType.
    ''' </summary>
    Const DAYS_FACTOR As Integer = 86400
    Const HOURS_FACTOR As Integer = 3600
    Const MINS_FACTOR As Integer = 60

    ''' <summary>
    ''' Values start at 1, so a zero m_LastIntType means no unit has been remembered yet.
    ''' </summary>
    Private Enum IntervalTypes
        Days = 1
        Hours = 2
        Minutes = 3
        Seconds = 4
    End Enum

    Private m_MacNum As String
    Private m_ItemIndex As Integer
    ''' <summary>
    ''' Chooses which record LoadData reads and SaveData updates; only Channel can turn on
    ''' self-supervision.
    ''' </summary>
    Private m_SuperType As SupervisionTypes
    ''' <summary>
    ''' True only for a Channel whose device has the LineSuper_Self feature; it picks the visible
    ''' panel and which value is saved.
    ''' </summary>
    Private m_SelfSupervision As Boolean
    ''' <summary>
    ''' Shared, so it outlives this form: the unit of the last successful non-self-supervised save
    ''' is preselected in later instances whose stored interval is zero.
    ''' </summary>
    Shared m_LastIntType As IntervalTypes
    ''' <summary>
    ''' When False, SaveData returns success without touching the database.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While True, the change handlers do not set m_InfoChanged, so filling the controls from code
    ''' does not count as a user edit.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    Private Sub frmSupervision_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Set before InitControls, because selecting the first combo item fires
            ' SelectedIndexChanged.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray
            InitControls()
            ' If loading fails, the fields keep their blank defaults and OK is disabled, so those
            ' defaults cannot be written over the record.
            If Not LoadData() Then
                cmdOK.Enabled = False
                MsgBox("The Supervision Settings could not be loaded.", MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try

    End Sub
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property
    Public Property ItemIndex() As Integer
        Get
            Return m_ItemIndex
        End Get
        Set(ByVal value As Integer)
            m_ItemIndex = value
        End Set
    End Property
    Public Property SuperType() As SupervisionTypes
        Get
            Return m_SuperType
        End Get
        Set(ByVal value As SupervisionTypes)
            m_SuperType = value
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
            txtDialCode.Text = ""
            txtSyslogMsg.Text = ""
            ' These assignments fire SetInfoChanged with m_IgnoreClicks False, so pressing OK
            ' afterwards writes the cleared values.
            txtRptInterval.Text = 0
            ' The test time only matters for self-supervision; otherwise the picker's panel is
            ' hidden.
            If m_SelfSupervision Then
                LoadTimeField("0333", "0333", dtpTestTime)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean
        Try
            ' A failed save keeps the form open; the generic message is skipped when VerifyData
            ' has already shown its own.
            If SaveData(MsgShown) Then
                Me.Close()
            ElseIf Not MsgShown Then
                MsgBox("The Supervision Settings could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the unit's limit from GetMaxInterval; for Hours the label reads "( 168 Hours Max )".
    ''' The label is written in Finally, so it is cleared when nothing is selected.
    ''' </summary>
    Private Sub cboRptType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRptType.SelectedIndexChanged
        Dim intervalStr As String = String.Empty
        Dim srcStr As String
        Dim rptTyp As IntervalTypes
        Dim maxInt As Integer
        Try
            ' A unit change made by the user marks the form dirty, because the same number then
            ' means a different number of seconds.
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
            If (cboRptType.SelectedItem IsNot Nothing) Then
                srcStr = DirectCast(cboRptType.SelectedItem, clsItemForList).ItemDesc
                rptTyp = DirectCast(cboRptType.SelectedItem, clsItemForList).ItemVal
                maxInt = GetMaxInterval(rptTyp)
                If maxInt > 0 And Not String.IsNullOrWhiteSpace(srcStr) Then
                    intervalStr = String.Format("( {0} {1} Max )", maxInt, srcStr)

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            lblMaxInt.Text = intervalStr
        End Try

    End Sub
    ''' <summary>
    ''' Shared by the dial code and interval boxes. A key is swallowed when Allow_Digits_Only leaves
    ''' its code at zero, or when the check throws.
    ''' </summary>
    Private Sub NumBox_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRptInterval.KeyPress, txtDialCode.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    Private Sub txtSyslogMsg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSyslogMsg.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' Same pattern as NumBox_KeyPress, using the tool-string filter for the syslog
            ' message.
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' One handler for every edit control, including the time picker, so any user edit enables a
    ''' real save.
    ''' </summary>
    Private Sub SetInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDialCode.TextChanged, txtRptInterval.TextChanged, txtSyslogMsg.TextChanged, _
        dtpTestTime.ValueChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Every limit is one week in the chosen unit: 7 days, 168 hours, 10080 minutes or 604800
    ''' seconds. An unknown type gives 0, which hides the max label.
    ''' </summary>
    Private Function GetMaxInterval(ByVal RptType As IntervalTypes) As Integer
        Dim maxInterval As Integer = 0
        Try
            Select Case RptType
                Case IntervalTypes.Days
                    maxInterval = 7
                Case IntervalTypes.Hours
                    maxInterval = (7 * 24)
                Case IntervalTypes.Minutes
                    maxInterval = (7 * 24 * 60)
                Case IntervalTypes.Seconds
                    maxInterval = (7 * 24 * 60 * 60)
            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return maxInterval
    End Function

    Private Sub InitControls()
        Try
            txtDialCode.MaxLength = CURRENT_CODE_LENGTH
            txtSyslogMsg.MaxLength = 50
            ' Sized for the largest allowed value, 604800 seconds, so the box takes at most six
            ' characters.
            txtRptInterval.MaxLength = CStr(7 * 24 * 60 * 60).Length
            cboRptType.Items.Clear()
            cboRptType.Items.Add(New clsItemForList(IntervalTypes.Days, "Days"))
            cboRptType.Items.Add(New clsItemForList(IntervalTypes.Hours, "Hours"))
            cboRptType.Items.Add(New clsItemForList(IntervalTypes.Minutes, "Minutes"))
            cboRptType.Items.Add(New clsItemForList(IntervalTypes.Seconds, "Seconds"))
            ' Days is the default unit; LoadData may then switch it to match the stored interval.
            cboRptType.SelectedIndex = 0

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False if any database read fails or an exception occurs. Even then, Finally sets the
    ''' panels and clears m_InfoChanged.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim DataFound As Boolean
        Dim RetVal As Boolean = True
        Dim IgnoreClicks As Boolean
        Dim Result As Boolean
        Dim FeaterTypes As List(Of FeatureTypes)
        Dim retItem As dbBox = Nothing
        Dim retItem2 As dbChannel = Nothing
        Dim retItem3 As dbProperties = Nothing
        Dim retItem4 As dbInputChannel = Nothing
        Dim devFeatures As FeatureSet = Nothing
        Dim devType As Integer
        Dim devVersion As Version
        Dim IntRemain As Integer
        Dim IntType As Integer
        Dim TestTime As String
        Try
            ' Saves the caller's flag and restores it in Finally, so a load started while clicks
            ' were already ignored does not re-enable them.
            IgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            m_SelfSupervision = False
            TestTime = ""
            IntRemain = 0
            txtDialCode.Text = ""
            txtSyslogMsg.Text = ""
            txtRptInterval.Text = "0"
            ' Fields are reset before the reads so a failed read leaves blanks, not stale values.
            LoadTimeField("0333", "0333", dtpTestTime)
            ' Only channels read the box and its line-supervision features, which give the device
            ' type and version that the self-supervision check needs.
            If m_SuperType = SupervisionTypes.Channel Then
                Result = dbAccess.Boxes_GetItem(retItem, m_MacNum)
                If Not Result Then
                    RetVal = False
                Else
                    devType = retItem.DevType
                    devVersion = retItem.GetVersion
                    FeaterTypes = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.LineSupervision)
                    Result = dbAccess.Features_GetDeviceSet(devFeatures, m_MacNum, FeaterTypes, False)
                    If Not Result Then
                        RetVal = False
                    Else
                        m_SelfSupervision = DEVINFO(devType).LineSuper_Self.HasFeature(devFeatures, devVersion)
                    End If
                End If
            End If
            ' Input and GroundFault records carry no test time, so TestTime stays blank for them.
            Select Case m_SuperType
                Case SupervisionTypes.Channel
                    Result = dbAccess.Channels_GetItem(retItem2, m_MacNum, m_ItemIndex)
                    If Not Result Then
                        RetVal = False
                    Else
                        txtDialCode.Text = retItem2.SupExtDialCode
                        txtSyslogMsg.Text = retItem2.SupLogMsg
                        IntRemain = retItem2.SupRptInterval
                        TestTime = retItem2.SupTestTime
                    End If
                Case SupervisionTypes.Input
                    Result = dbAccess.InputChannels_GetItem(retItem4, m_MacNum, m_ItemIndex)
                    If Not Result Then
                        RetVal = False
                    Else
                        txtDialCode.Text = retItem4.SupExtDialCode
                        txtSyslogMsg.Text = retItem4.SupLogMsg
                        IntRemain = retItem4.SupRptInterval
                    End If
                Case SupervisionTypes.GroundFault
                    Result = dbAccess.Properties_GetItem(retItem3, m_MacNum)
                    If Not Result Then
                        RetVal = False
                    Else
                        txtDialCode.Text = retItem3.GfSupExtDialCode
                        txtSyslogMsg.Text = retItem3.GfSupLogMsg
                        IntRemain = retItem3.GfSupRptInterval
                    End If
            End Select
            If m_SelfSupervision Then
                ' A test time that LoadTimeField does not accept, such as the default blank one,
                ' shows as 03:33 and is no load failure.
                LoadTimeField(TestTime, "0333", dtpTestTime)
            Else
                ' A zero interval keeps the text "0" and, if a unit was saved earlier, selects
                ' that unit instead of Days.
                If IntRemain <= 0 Then
                    If m_LastIntType > 0 Then
                        SelectComboByValue(cboRptType, m_LastIntType)
                    End If
                Else
                    ' Units are tried from largest to smallest; each match needs
                    ' SelectComboByValue to succeed. For example, 7200 is not a multiple of 86400
                    ' but is of 3600, so it shows as 2 Hours; 172800 shows as 2 Days.
                    If Not DataFound AndAlso IntRemain Mod DAYS_FACTOR = 0 Then
                        If SelectComboByValue(cboRptType, IntervalTypes.Days) Then
                            IntType = IntRemain \ DAYS_FACTOR
                            txtRptInterval.Text = IntType
                            DataFound = True
                        End If
                    End If
                    If Not DataFound AndAlso IntRemain Mod HOURS_FACTOR = 0 Then
                        If SelectComboByValue(cboRptType, IntervalTypes.Hours) Then
                            IntType = IntRemain \ HOURS_FACTOR
                            txtRptInterval.Text = IntType
                            DataFound = True
                        End If
                    End If
                    If Not DataFound AndAlso IntRemain Mod MINS_FACTOR = 0 Then
                        If SelectComboByValue(cboRptType, IntervalTypes.Minutes) Then
                            IntType = IntRemain \ MINS_FACTOR
                            txtRptInterval.Text = IntType
                            DataFound = True
                        End If
                    End If
                    ' Any value not divisible by 60 falls through to seconds unchanged; for
                    ' example, 90 shows as 90 Seconds.
                    If Not DataFound Then
                        SelectComboByValue(cboRptType, IntervalTypes.Seconds)
                        txtRptInterval.Text = IntRemain
                        DataFound = True
                    End If
                End If
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Exactly one of the two panels is shown; the test time and the repeat interval never
            ' appear together.
            PanelTestTime.Visible = m_SelfSupervision
            PanelRptInterval.Visible = Not m_SelfSupervision
            ' Cleared last because the assignments above fired the change handlers.
            m_InfoChanged = False
            m_IgnoreClicks = IgnoreClicks
        End Try

        Return RetVal
    End Function
    ''' <summary>
    ''' The result is returned through the function name. It becomes True only when nothing changed
    ''' or after the transaction commits, while RetVal tracks progress inside the transaction.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim RetVal As Boolean = False
        Dim strTrans As String = ""
        Dim rptTyp As IntervalTypes
        Try
            RetVal = True
            SaveData = False
            MsgShown = False
            Me.Cursor = Cursors.WaitCursor

            ' An unchanged form counts as a successful save, so OK just closes.
            If Not m_InfoChanged Then
                SaveData = True

            ElseIf String.IsNullOrWhiteSpace(m_MacNum) OrElse _
                Not VerifyData(MsgShown) Then

                ' leave the result as false since data not verified

            Else
                ' update the db
                Dim dialCode As String
                Dim logMsg As String
                Dim intVal As Integer = 0

                ' get info
                Dim testTime As String = String.Empty
                dialCode = Trim(txtDialCode.Text)
                ' The syslog message goes through FixStringForTool; the dial code is only trimmed,
                ' since VerifyData has already checked its length and digits.
                logMsg = FixStringForTool(txtSyslogMsg.Text)
                ' A self-supervised channel saves a test time and an interval of 0. Otherwise,
                ' testTime stays empty.
                If m_SelfSupervision Then

                    Dim timeVal As Date
                    Dim tmpBuilder As New System.Text.StringBuilder(10)
                    tmpBuilder.Clear()
                    ' The picker's hour and minute, each passed to LeadingZeros with width 2, are
                    ' joined to form the stored test time.
                    timeVal = dtpTestTime.Value
                    tmpBuilder.Append(LeadingZeros(timeVal.Hour, 2))
                    tmpBuilder.Append(LeadingZeros(timeVal.Minute, 2))
                    testTime = tmpBuilder.ToString

                Else

                    rptTyp = DirectCast(cboRptType.SelectedItem, clsItemForList).ItemVal
                    ' A blank box saves 0. Seconds need no scaling, so the Select has no Seconds
                    ' case; for example, 3 Hours is saved as 10800.
                    If Not String.IsNullOrWhiteSpace(txtRptInterval.Text) Then
                        intVal = txtRptInterval.Text
                        Select Case rptTyp
                            Case IntervalTypes.Days
                                intVal *= DAYS_FACTOR
                            Case IntervalTypes.Hours
                                intVal *= HOURS_FACTOR
                            Case IntervalTypes.Minutes
                                intVal *= MINS_FACTOR
                        End Select
                    End If

                End If


                ' do transaction so all changes saved at once
                If RetVal Then
                    ' The record update and the box's update-required flag commit together or not
                    ' at all.
                    If Not dbAccess.Transaction_Begin(strTrans) Then
                        RetVal = False
                    Else

                        If RetVal Then
                            Select Case m_SuperType
                                Case SupervisionTypes.Channel
                                    If Not dbAccess.Channels_UpdateSupervision(m_MacNum, m_ItemIndex, _
                                        dialCode, logMsg, intVal, testTime) Then
                                        RetVal = False
                                    End If
                                Case SupervisionTypes.Input
                                    If Not dbAccess.InputChannels_UpdateSupervision(m_MacNum, m_ItemIndex, _
                                        dialCode, logMsg, intVal) Then
                                        RetVal = False
                                    End If
                                Case SupervisionTypes.GroundFault
                                    If Not dbAccess.Properties_UpdateSupervision(m_MacNum, _
                                        dialCode, logMsg, intVal) Then
                                        RetVal = False
                                    End If
                                ' A type not handled above fails the save and rolls back the
                                ' transaction.
                                Case Else
                                    RetVal = False
                            End Select
                        End If
                        If RetVal Then
                            ' Marks the box as needing an update only when its settings update
                            ' succeeded, inside the same transaction.
                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                RetVal = False
                            End If
                        End If

                        ' end transaction to save changes
                        If Not RetVal Then
                            ' Any failure after Begin discards the partial writes before returning
                            ' False.
                            dbAccess.Transaction_Rollback()
                        ElseIf Not dbAccess.Transaction_Commit() Then
                            RetVal = False
                        Else
                            ' signal changes
                            SaveData = True
                            ' The remembered unit is updated only after a commit, and only when a
                            ' unit was actually used.
                            If Not m_SelfSupervision Then
                                m_LastIntType = rptTyp
                            End If
                            ' The main form is told only after the commit, so it never flags a
                            ' change that was rolled back.
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        End If

                    End If


                End If

            End If

        Catch ex As Exception
            RetVal = False
            ' An exception after Begin rolls back the named transaction; if Begin was never
            ' reached, strTrans is still empty.
            dbAccess.Transaction_Rollback(strTrans)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function
    ''' <summary>
    ''' Checks the fields in order and stops at the first problem. It shows one message box, focuses
    ''' the offending field if enabled, and reports through MsgShown so cmdOK_Click does not show a
    ''' second message.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim IsValid As Boolean
        Dim MsgString As String
        Dim TempString As String
        Dim FocusField As Control = Nothing
        Dim IntervalVal As Integer
        Dim MaxInterval As Integer
        Dim DataOkay As Boolean
        Dim RptDesc As String
        Dim RptTyp As IntervalTypes
        Try
            Me.Cursor = Cursors.WaitCursor
            IsValid = False
            MsgShown = False
            MsgString = ""

            If String.IsNullOrWhiteSpace(MsgString) And Not MsgShown Then
                ' verify
                DataOkay = False
                TempString = Trim(txtDialCode.Text)
                ' Writes the trimmed text back so the box shows exactly what will be saved.
                txtDialCode.Text = TempString
                If Not String.IsNullOrWhiteSpace(TempString) Then
                    ' A non-blank dial code must have exactly CURRENT_CODE_LENGTH characters, all
                    ' digits; blank is accepted.
                    If TempString.Length = CURRENT_CODE_LENGTH AndAlso AllDigits(TempString) Then
                        DataOkay = True
                    End If
                    If Not DataOkay Then
                        MsgString = "The External Dial Code must be " & CStr(CURRENT_CODE_LENGTH) & " digits or left blank."
                        FocusField = txtDialCode
                    End If
                End If
            End If

            ' The interval is checked only when its panel is visible; self-supervised channels
            ' skip it.
            If String.IsNullOrWhiteSpace(MsgString) And Not MsgShown And Not m_SelfSupervision Then
                ' verify
                IntervalVal = 0
                TempString = Trim(txtRptInterval.Text)
                ' A blank interval is normalised to "0" in the box and accepted.
                If String.IsNullOrWhiteSpace(TempString) Then
                    txtRptInterval.Text = IntervalVal
                ElseIf AllDigits(TempString) Then
                    ' The digits are rewritten as a number, so "007" becomes "7". The limit is
                    ' then checked in the selected unit, so 200 Hours is rejected against 168.
                    IntervalVal = TempString
                    txtRptInterval.Text = IntervalVal
                    RptDesc = DirectCast(cboRptType.SelectedItem, clsItemForList).ItemDesc
                    RptTyp = DirectCast(cboRptType.SelectedItem, clsItemForList).ItemVal
                    MaxInterval = GetMaxInterval(RptTyp)
                    If IntervalVal > MaxInterval Then
                        MsgString = String.Format("The Repeat Interval cannot be larger than {0} {1}.", _
                                                  MaxInterval, RptDesc.ToLower)
                        FocusField = txtRptInterval
                    End If
                Else
                    MsgString = "An invalid value was entered for the Repeat Interval."
                    FocusField = txtRptInterval
                End If
            End If

            If String.IsNullOrWhiteSpace(MsgString) And Not MsgShown Then
                IsValid = True
            Else
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(MsgString, MsgBoxStyle.Exclamation, "Invalid Data")
                End If
                ' Focus is moved only when the field can take it.
                If Not FocusField Is Nothing Then
                    If FocusField.Enabled Then FocusField.Focus()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return IsValid
    End Function
End Class
