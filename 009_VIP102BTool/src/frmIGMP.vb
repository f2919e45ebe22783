
''' <summary>
''' A dialog edits the keep-alive settings (enabled flag, port and interval) of the IGMP record
''' keyed by MacNum, which the caller must set before the form loads because LoadData reads it. On
''' load, InitControls sets the control limits, then LoadData fetches the record and FillControls
''' shows it, or shows defaults if the fetch fails. User edits raise m_InfoChanged only after
''' loading ends. OK runs SaveData, which validates the port and may warn that the port is in use.
''' It then writes the record and flags the box for update in one transaction, and Cancel just
''' closes with a Cancel result.
''' </summary>
Friend Class frmIGMP
	
	'UPGRADE_NOTE: DefInstance was removed from the following class: frmIGMP
	Private m_MacNum As String
    ''' <summary>
    ''' Set by FieldChanged and cleared after loading and after a successful commit; while it is
    ''' False, SaveData writes nothing and reports success.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' True only while the form loads, so the change events raised by filling controls in code are
    ''' not counted as user edits.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    Private Sub frmIGMP_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray

            InitControls()
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Reset in Finally so user edits are still tracked even if loading threw.
            m_IgnoreClicks = False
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

	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
	
	Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' Passing Nothing shows the defaults; because loading is over, each control whose
            ' value changes marks the form as edited, so OK will save the defaults.
            FillControls(Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
	
	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim bAccepted As Boolean
            ' A False result with bAccepted True means SaveData already showed its own message, so
            ' no second message appears and the dialog stays open either way.
            If SaveData(bAccepted) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            ElseIf Not bAccepted Then
                MsgBox("The IGMP Settings could not be saved at this time.", _
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
	
	Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) _
        Handles chkKAEnabled.CheckedChanged, dpKAInterval.DurationChanged, txtKAPort.TextChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
	
	Private Sub NumBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtKAPort.KeyPress
        Try
            ' A zero left in KeyAscii after the utility call is treated as a rejected key.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            modUtility.Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' A failure while checking also blocks the key, so nothing unchecked reaches the port
            ' box.
            e.Handled = True
        End Try
    End Sub

    Private Function FillControls(ByVal Rec As VoipDataAccess.DataItems.dbIGMP) As Boolean
        Try
            ' Nothing means no stored record, so a fresh record filled by InitDefaults is shown
            ' instead.
            If Rec Is Nothing Then
                Rec = New VoipDataAccess.DataItems.dbIGMP()
                modDefaultVIP.InitDefaults(Rec)
            End If

            chkKAEnabled.Checked = Rec.KAEnabled
            txtKAPort.Text = CStr(Rec.KAPort)
            dpKAInterval.Duration = Rec.KAInterval

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function InitControls() As Boolean

        Try

            InitControls = True

            ' Limits typing to the digit count of PORT_MAX; for example, a five-digit maximum
            ' allows five characters.
            txtKAPort.MaxLength = CStr(PORT_MAX).Length

            ' The interval is limited to 1 to 3600, and the starting value of 10 is replaced when
            ' LoadData fills the controls.
            dpKAInterval.MinValue = 1
            dpKAInterval.MaxValue = 3600
            dpKAInterval.Duration = 10

        Catch ex As Exception
            InitControls = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    Private Function LoadData() As Boolean

        Dim Rec As VoipDataAccess.DataItems.dbIGMP = Nothing

        Try
            LoadData = True

            ' A failed fetch clears Rec so FillControls shows defaults; the form still opens, but
            ' LoadData returns False.
            If Not dbAccess.IGMP_GetItem(m_MacNum, Rec) Then
                LoadData = False
                Rec = Nothing
            End If

            If Not FillControls(Rec) Then
                LoadData = False
            End If

        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            'Always blank this flag, avoid unintended info loss
            'if a sub form sets it and other afterwards activities
            'fail
            m_InfoChanged = False

        End Try

    End Function

    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim blnOk As Boolean
        Dim Success As Boolean
        Dim TrxID As String = ""
        Dim strPort As String

        Try
            blnOk = False

            ' The SaveData variable tracks whether saving may go on, while the real return value
            ' is blnOk.
            SaveData = True
            MsgShown = False

            ' With no edits, the call succeeds without touching the database.
            If Not m_InfoChanged Then
                blnOk = True
            Else
                Dim Rec As New VoipDataAccess.DataItems.dbIGMP

                ' Defaults are applied first, so any field the form does not set keeps its default
                ' value.
                modDefaultVIP.InitDefaults(Rec)

                Rec.MacNum = m_MacNum

                'If successful add or edit,
                'then mark system to indicate box update
                'is required.

                Rec.KAEnabled = chkKAEnabled.Checked
                Rec.KAInterval = dpKAInterval.Duration

                'port validation and potential use checks

                strPort = Trim(txtKAPort.Text)
                ' A port that ValidPort accepts is stored as an integer and written back in normal
                ' form; for example, "0080" becomes 80.
                If modUtility.ValidPort(strPort, True) Then
                    Rec.KAPort = CInt(strPort)
                    txtKAPort.Text = CStr(Rec.KAPort)
                ElseIf (String.IsNullOrWhiteSpace(strPort) Or Not Rec.KAEnabled) Then
                    Rec.KAPort = 4127
                    txtKAPort.Text = CStr(Rec.KAPort)
                Else
                    ' An invalid port with keep-alive enabled stops the save, and MsgShown stops
                    ' cmdOK from showing a second message.
                    SaveData = False
                    MsgShown = True
                    MsgBox(String.Format("A Port between {0} and {1} is required.", _
                           1, PORT_MAX), _
                        MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _
                        "Invalid Keep Alive Port")
                End If

                ' The in-use check runs only for an enabled keep-alive on a port other than the
                ' 4127 fallback.
                If SaveData AndAlso (Rec.KAEnabled And (Rec.KAPort <> 4127)) Then

                    Dim AddrParams As New VoipDataAccess.DataSupport.AddrCheckParams

                    If dbAccess.Devices_PortInUse(CStr(Rec.KAPort), AddrParams) Then
                        'prompt user to continue with invalid port selection
                        If (MsgBox(String.Format("The entered Keep Alive Port ({0})" & _
                                       " is used by other system features and is" & _
                                       " not recommended.  Do you want to" & _
                                       " continue to use this port?", Rec.KAPort), _
                                       MsgBoxStyle.YesNo _
                                       Or MsgBoxStyle.Question _
                                       Or MsgBoxStyle.DefaultButton2, "Port In Use") <> _
                                       MsgBoxResult.Yes) Then
                            ' Any answer but Yes cancels the save, and No is the default button.
                            SaveData = False
                            MsgShown = True
                        End If
                    End If

                End If

                If SaveData Then

                    Cursor = Cursors.WaitCursor

                    ' The record write and the box update flag share one transaction, so neither
                    ' is kept without the other.
                    If Not dbAccess.Transaction_Begin(TrxID) Then
                        SaveData = False
                    Else

                        If SaveData Then
                            Success = dbAccess.IGMP_AddEdit(Rec)
                            If Not Success Then
                                SaveData = False
                            End If
                        End If

                        If SaveData Then
                            Success = dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)
                            If Not Success Then
                                SaveData = False
                            End If
                        End If

                        ' Any failed write rolls back with MsgShown still False, so cmdOK shows
                        ' its generic error.
                        If Not SaveData Then

                            dbAccess.Transaction_Rollback()

                        Else

                            ' Only a successful commit makes the function return True.
                            blnOk = dbAccess.Transaction_Commit()

                            If blnOk Then
                                'Always blank this flag, avoid unintended info loss
                                'if a sub form sets it and other afterwards activities
                                'fail
                                m_InfoChanged = False

                                'Update main form setting to indicate change
                                frmMaine.DefInstance.SetUpdateRequired(True, _
                                    m_MacNum)

                                ' The main form is refreshed only after the commit has succeeded.
                                frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                            End If

                        End If

                    End If

                End If
            End If


        Catch ex As Exception
            SaveData = False
            ' This path rolls back the transaction begun above, if one was started, before
            ' reporting failure.
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
        Finally
            ' Restores the cursor in Finally, covering every exit, including exceptions.
            Me.Cursor = Cursors.Default
        End Try

        ' Returns blnOk, not the SaveData flag, so validation stops, user refusals and database
        ' failures all return False.
        Return blnOk

    End Function

End Class
