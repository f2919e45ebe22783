' Lets the user pick a volume offset from -12 to +12 for each of five priority levels (10 through
' 50), loading the current values from the database and saving them back in one transaction. On
' load, InitializeItem queries the offsets in use for each priority and puts the slider at the
' offset used by the most devices. When more than one offset is reported, it also shows a
' clickable alert icon whose Tag holds a per-offset summary. The loaded values become the baseline
' kept in the m_Init fields. Each slider's ValueChanged handler goes through UpdateSliderInfo,
' which styles the value label against that baseline and enables Refresh. OK saves through
' SaveData and closes only on success; Refresh restores the baseline, and Defaults sets fixed
' values without saving.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports Nortavio.Common


Friend Class frmVolumeOffsets
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Baseline slider values captured after loading; Refresh restores them, and UpdateSliderInfo
    ''' highlights a label whose slider matches. These initial values only apply until Load
    ''' overwrites them.
    ''' </summary>
    Private m_InitLow As Integer = 0
    Private m_InitMedium As Integer = 0
    Private m_InitHigh As Integer = 0
    Private m_InitEmergency As Integer = 6
    Private m_InitAbsolute As Integer = 6

    ''' <summary>
    ''' InitColor marks a value equal to its baseline; BaseColor marks a changed one.
    ''' </summary>
    Private InitColor As Drawing.Color = Drawing.Color.RoyalBlue
    Private BaseColor As Drawing.Color = Drawing.SystemColors.ControlText

    Private m_Scaler As New GuiScaler

    ''' <summary>
    ''' Runs whenever Windows Forms scales the form; the scaler gets the new factor before the
    ''' images are reselected, so the large/small choice follows the current scale.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)

        Try
            MyBase.ScaleControl(factor, specified)

            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub frmVolumeOffsets_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Me.Icon = My.Resources.BoxGray

            ' The fourth argument is the priority queried, and the fifth is the value kept when
            ' the database reports no offset in use.
            InitializeItem(tbLow, pbLow, lblLow, 10, 0)
            InitializeItem(tbMedium, pbMedium, lblMedium, 20, 0)
            InitializeItem(tbHigh, pbHigh, lblHigh, 30, 0)
            InitializeItem(tbEmergency, pbEmergency, lblEmergency, 40, 6)
            InitializeItem(tbAbsolute, pbAbsolute, lblAbsolute, 50, 6)


            ' Captured only after all sliders are loaded; any ValueChanged raised while
            ' InitializeItem set the values compared against the older field values, so the labels
            ' are restyled below.
            m_InitLow = tbLow.Value
            m_InitMedium = tbMedium.Value
            m_InitHigh = tbHigh.Value
            m_InitEmergency = tbEmergency.Value
            m_InitAbsolute = tbAbsolute.Value

            tbLow_ValueChanged(tbLow, New System.EventArgs())
            tbMedium_ValueChanged(tbMedium, New System.EventArgs())
            tbHigh_ValueChanged(tbHigh, New System.EventArgs())
            tbEmergency_ValueChanged(tbEmergency, New System.EventArgs())
            tbAbsolute_ValueChanged(tbAbsolute, New System.EventArgs())

            ' Every UpdateSliderInfo call enables Refresh, so it is disabled after the styling
            ' calls to show nothing has changed yet.
            cmdRefresh.Enabled = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Try
            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try

            ' On failure the form stays open with the user's slider values intact, so they can
            ' retry or cancel.
            If SaveData() Then
                Me.Close()
            Else
                MsgBox("The Volume Offset Settings could not be modified at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' Only moves the sliders; nothing is written until OK. Each change fires ValueChanged, which
    ''' restyles the label and enables Refresh.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click

        Try
            tbLow.Value = 0
            tbMedium.Value = 0
            tbHigh.Value = 0
            tbEmergency.Value = 6
            tbAbsolute.Value = 6

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click

        Try
            tbLow.Value = m_InitLow
            tbMedium.Value = m_InitMedium
            tbHigh.Value = m_InitHigh
            tbEmergency.Value = m_InitEmergency
            tbAbsolute.Value = m_InitAbsolute

            ' Must follow the value assignments, since each one that changes a slider fires
            ' ValueChanged and re-enables this button.
            cmdRefresh.Enabled = False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' Shared handler for the five alert icons; it shows the Tag text built by InitializeItem in a
    ''' message dialog, and ignores a Tag that is not a String.
    ''' </summary>
    Private Sub PictureBoxClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbLow.Click, pbMedium.Click, pbHigh.Click, pbEmergency.Click, pbAbsolute.Click

        Try
            Dim strMessage As String

            If sender IsNot Nothing AndAlso sender.GetType Is GetType(PictureBox) Then
                With DirectCast(sender, PictureBox)
                    If .Tag IsNot Nothing AndAlso .Tag.GetType Is GetType(String) Then
                        strMessage = .Tag
                        Dim dbox As New frmTextMessage
                        dbox.MessageString = strMessage
                        dbox.MessageTitle = "Current Settings"
                        dbox.ShowDialog()
                        dbox.Dispose()
                    End If
                End With
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    Private Sub tbLow_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLow.ValueChanged

        Try
            UpdateSliderInfo(tbLow, lblLowVal, m_InitLow)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbMedium_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbMedium.ValueChanged

        Try
            UpdateSliderInfo(tbMedium, lblMediumVal, m_InitMedium)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbHigh_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbHigh.ValueChanged

        Try
            UpdateSliderInfo(tbHigh, lblHighVal, m_InitHigh)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbEmergency_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbEmergency.ValueChanged

        Try
            UpdateSliderInfo(tbEmergency, lblEmergencyVal, m_InitEmergency)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub tbAbsolute_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbAbsolute.ValueChanged

        Try
            UpdateSliderInfo(tbAbsolute, lblAbsoluteVal, m_InitAbsolute)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub


    ''' <summary>
    ''' Sets the slider range and default, then reads rows of (offset, device count) for the
    ''' priority. Each row with at least one device adds a line to the summary, and the slider moves
    ''' to the offset used by the most devices. On a tie the earlier row wins because the comparison
    ''' is strict. Example: rows (3,2) then (-1,5) set the slider to -1, with the lines "+3 : (
    ''' Currently used by 2 devices )" and "-1 : ( Currently used by 5 devices )". Returns False if
    ''' the lookup fails or throws.
    ''' </summary>
    Private Function InitializeItem(ByRef tb1 As TrackBar, ByRef pb1 As PictureBox, ByRef lblMain As Label, _
                                    ByVal PriorityType As Integer, ByVal DefValue As Integer) As Boolean

        Dim n, OffsetVal, CurVal, NumTimes, CountMatch As Integer
        Dim blnOK As Boolean = False
        Dim blnShowAlert As Boolean
        Dim strTemp As String = ""
        Dim aValues As Integer(,) = Nothing

        Try
            'Check current settings, setup picture box for any configuration errors (i.e. more than one offset of the same value, but assigned to different groups)

            NumTimes = 0
            blnShowAlert = False
            lblMain.Text = "Priority " & PriorityType & " Offset:"
            pb1.Tag = ""

            tb1.Minimum = -12
            tb1.Maximum = 12
            ' A default outside -12..12 is ignored, and the slider keeps its previous value.
            If (DefValue >= tb1.Minimum And DefValue <= tb1.Maximum) Then
                tb1.Value = DefValue
            End If

            If dbAccess.VolumeOffsets_GetInfo(PriorityType, aValues, CountMatch) Then

                If CountMatch > 0 And aValues IsNot Nothing Then

                    ' The alert depends on the row count from the lookup, not on how many rows
                    ' have devices, so a row with zero devices still counts toward it.
                    If CountMatch > 1 Then blnShowAlert = True

                    For n = 0 To CountMatch - 1
                        OffsetVal = aValues(n, 0)
                        CurVal = aValues(n, 1)
                        If CurVal > 0 Then

                            If Len(strTemp) > 0 Then
                                strTemp &= vbCrLf
                            End If

                            If OffsetVal > 0 Then
                                strTemp &= "+" & OffsetVal
                            Else
                                strTemp &= OffsetVal
                            End If

                            strTemp &= " : ( Currently used by " & CurVal
                            If CurVal = 1 Then
                                strTemp &= " device )"
                            Else
                                strTemp &= " devices )"
                            End If

                            If CurVal > NumTimes Then
                                ' Offsets outside the slider range are listed in the summary but
                                ' never selected.
                                If OffsetVal >= tb1.Minimum And OffsetVal <= tb1.Maximum Then
                                    tb1.Value = OffsetVal
                                    NumTimes = CurVal
                                End If
                            End If

                        End If
                    Next n

                End If

                blnOK = True
            End If
            Return blnOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return blnOK
        Finally
            ' Done in Finally so the icon's Tag, its visibility and the label colour reflect
            ' whatever was gathered, even if an exception stopped the loop partway.
            pb1.Tag = strTemp
            pb1.Visible = blnShowAlert
            If blnShowAlert = True Then lblMain.ForeColor = FAIL_COLOR
        End Try

    End Function


    ''' <summary>
    ''' Writes all five slider values in one transaction. VolumeOffsets_AddEdit fills Devs, which is
    ''' passed to the main form after a successful commit so it refreshes its list. A failed AddEdit
    ''' rolls back and returns False, and a False commit result is returned as it is.
    ''' </summary>
    Private Function SaveData() As Boolean

        Dim blnOK As Boolean = False
        Dim strCurrentAction As String = ""
        Dim dbData As dbVolumeOffsets = Nothing
        Dim Devs As List(Of String) = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            dbData = New dbVolumeOffsets()
            ' Sets the record's other fields before the five offsets overwrite their own.
            InitDefaults(dbData)

            dbData.VolOffLow = tbLow.Value
            dbData.VolOffMed = tbMedium.Value
            dbData.VolOffHigh = tbHigh.Value
            dbData.VolOffEmerg = tbEmergency.Value
            dbData.VolOffAbs = tbAbsolute.Value

            If dbAccess.Transaction_Begin(strCurrentAction) = True Then

                If Not dbAccess.VolumeOffsets_AddEdit(dbData, Devs) Then
                    dbAccess.Transaction_Rollback()
                Else
                    blnOK = dbAccess.Transaction_Commit()

                    If blnOK Then
                        frmMaine.DefInstance.SetListUpdateRequired(True, Devs)
                    End If
                End If

            End If

            Return blnOK

        Catch ex As Exception
            ' Rollback uses the action name filled in by Transaction_Begin; it is also called when
            ' the exception came before the transaction began.
            dbAccess.Transaction_Rollback(strCurrentAction)
            Trace.WriteLine(ex.ToString)
            Return blnOK
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function


    ''' <summary>
    ''' Picks large or small icons according to the scaler's current setting; ScaleControl calls it
    ''' after each rescale.
    ''' </summary>
    Private Sub SetupButtonImages()

        Try
            If m_Scaler.UseLargeImages Then
                cmdRefresh.Image = My.Resources.UndoLarge
                pbLow.Image = My.Resources.ErrorInfoLarge
                pbMedium.Image = My.Resources.ErrorInfoLarge
                pbHigh.Image = My.Resources.ErrorInfoLarge
                pbEmergency.Image = My.Resources.ErrorInfoLarge
                pbAbsolute.Image = My.Resources.ErrorInfoLarge
            Else
                cmdRefresh.Image = My.Resources.UndoSmall
                pbLow.Image = My.Resources.ErrorInfoSmall
                pbMedium.Image = My.Resources.ErrorInfoSmall
                pbHigh.Image = My.Resources.ErrorInfoSmall
                pbEmergency.Image = My.Resources.ErrorInfoSmall
                pbAbsolute.Image = My.Resources.ErrorInfoSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the value with an explicit plus sign when positive, so 3 becomes "+3" while 0 and -4
    ''' display as they are. A value equal to InitValue is bold in InitColor; any other value is
    ''' regular in BaseColor. Refresh is enabled on every call, and the result is True unless an
    ''' exception occurs.
    ''' </summary>
    Private Function UpdateSliderInfo(ByRef tb1 As TrackBar, ByRef lblVal As Label, ByVal InitValue As Integer) As Boolean

        Dim f As Drawing.Font
        Dim oldFont As Drawing.Font = Nothing

        Try
            Dim i As Integer

            With tb1
                i = .Value
                If i > 0 Then
                    lblVal.Text = "+" & i
                Else
                    lblVal.Text = i
                End If

                oldFont = lblVal.Font
                If i = InitValue Then
                    lblVal.ForeColor = InitColor
                    f = New Drawing.Font(lblVal.Font, Drawing.FontStyle.Bold)
                    lblVal.Font = f
                Else
                    lblVal.ForeColor = BaseColor
                    f = New Drawing.Font(lblVal.Font, Drawing.FontStyle.Regular)
                    lblVal.Font = f
                End If
                ' The replaced font is disposed unless it is the parent's font object, which the
                ' label may be sharing; a label with no parent keeps its old font undisposed.
                If oldFont IsNot Nothing AndAlso lblVal.Parent IsNot Nothing AndAlso oldFont IsNot lblVal.Parent.Font Then
                    oldFont.Dispose()
                End If

                cmdRefresh.Enabled = True

                Return True
            End With

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

End Class
