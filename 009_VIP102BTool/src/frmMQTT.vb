' Edits the MQTT settings of the single device whose MAC number is put in MacNum before the form
' loads. On load the device record decides the address style, which limits what the server box
' accepts and how long it may be. The stored MQTT record, or defaults when none exists, then fills
' the controls. Keystroke filters restrict several boxes, and any edit sets a changed flag. OK
' validates and normalises the input, then saves the record and marks the device as needing an
' update in one database transaction, and the form closes only on success.
#Region "Imports"

Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems
Imports Nortavio.Common

#End Region 'Imports

Friend Class frmMQTT
#Region "Declarations"

#Region "Class Level Variables"

    ''' <summary>
    ''' Key for both the device lookup and the MQTT record, so it must be set before the form loads.
    ''' </summary>
    Private m_MacNum As String

    ''' <summary>
    ''' Set by FieldChanged and cleared after loading and after a successful commit; while it is
    ''' False, SaveData skips validation and writing and reports success, so OK with no edits just
    ''' closes.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Chosen in LoadData from the device type and version; IPOnly limits server keystrokes to IP
    ''' characters and makes VerifyData reject host names.
    ''' </summary>
    Private m_AddrStyle As DeviceEnums.AddrStyles = DeviceEnums.AddrStyles.Unlimited

#End Region 'Class Level Variables
#End Region 'Declarations

    Private Sub frmMQTT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray

            LoadData()

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        Finally
            ' Filling the controls raises TextChanged and CheckedChanged, so the flag is cleared
            ' here to keep an untouched form from counting as edited.
            m_InfoChanged = False
        End Try
    End Sub

    ''' <summary>
    ''' The caller sets this before showing the form; LoadData reads it during Load.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' Only the controls get the default values, and nothing is stored until OK. The change
            ' events raised while filling set m_InfoChanged, so a following OK saves the defaults.
            Dim Rec As New dbMQTT

            Call InitDefaults(Rec)
            Rec.MacNum = m_MacNum

            FillControls(Rec)

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' VerifyData sets this when it has already shown a specific message, so the generic
        ' message below appears only for failures without one, such as a database error.
        Dim MsgShown As Boolean

        Try
            If SaveData(MsgShown) Then
                Me.Close()

            ElseIf Not MsgShown Then
                MsgBox("The MQTT settings could not be saved at this time.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Also fires for changes made in code, including FillControls and the normalising that
    ''' VerifyData does, so those count as edits too.
    ''' </summary>
    Private Sub FieldChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServer.TextChanged, txtPort.TextChanged,
        txtTopic.TextChanged, txtAreaID.TextChanged, txtUserName.TextChanged, txtPasswd1.TextChanged, txtPasswd2.TextChanged,
        chkEnabled.CheckedChanged
        Try
            m_InfoChanged = True

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub txtAreaID_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtAreaID.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            ' A key code of 0 after the filter means the key is rejected, and setting Handled
            ' keeps it out of the box; on an exception the key is dropped as well.
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
            e.Handled = True
        End Try
    End Sub

    Private Sub txtPort_KeyPress(eventSender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
            e.Handled = True
        End Try
    End Sub

    Private Sub txtServer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtServer.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            ' The filter depends on the style loaded in LoadData; with the default Unlimited
            ' style, host name characters are allowed.
            If m_AddrStyle = DeviceEnums.AddrStyles.IPOnly Then
                Allow_IPDigits_Only(KeyAscii)
            Else
                Allow_HostNameChars_Only(KeyAscii, True, False)
            End If
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
            e.Handled = True
        End Try
    End Sub

    Private Sub txtTopic_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtTopic.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            Allow_MQTT_Topic_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing record is replaced by defaults. Returns False if an exception occurs while
    ''' filling.
    ''' </summary>
    Private Function FillControls(ByVal Rec As dbMQTT) As Boolean
        Try
            If Rec Is Nothing Then
                Rec = New dbMQTT

                Call InitDefaults(Rec)
            End If

            chkEnabled.Checked = Rec.MQTTEnabled

            txtServer.Text = Rec.MQTTServer
            txtPort.Text = Rec.MQTTPort

            txtTopic.Text = Rec.Topic
            txtAreaID.Text = Rec.AreaID

            txtUserName.Text = Rec.UserName

            Dim Passwd As String = DataHelper.DecryptPasswdFromDB(Rec.Passwd)

            ' The same decrypted password goes into both boxes, so the match check in VerifyData
            ' passes when the user leaves them unchanged.
            txtPasswd1.SetPassword(Passwd)
            txtPasswd2.SetPassword(Passwd)

            Return True

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False if the device lookup, the MQTT lookup or the fill fails, but it still goes on
    ''' so the form stays usable; the Load handler ignores the result.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim Rec As dbMQTT = Nothing
        Dim RecBox As dbBox = Nothing

        Try
            LoadData = True

            ' The style is reset to Unlimited first, so a failed device lookup or an unknown device type
            ' still allows host names.
            m_AddrStyle = DeviceEnums.AddrStyles.Unlimited
            If Not dbAccess.Boxes_GetItem(RecBox, m_MacNum) Then
                LoadData = False
            Else
                Dim DevType As Integer = RecBox.DevType
                Dim Ver As Version = RecBox.GetVersion

                If DEVINFO.IsValidDevice(DevType) Then
                    m_AddrStyle = DEVINFO(DevType).GetAddrStyle(Ver)
                End If
            End If

            ' The server length is the limit for the address style, capped at 99, and the port
            ' length is the number of digits in PORT_MAX.
            Dim MaxAddrLen As Integer = DeviceInfo.GetMaxAddrLength(m_AddrStyle)

            txtServer.MaxLength = Math.Min(MaxAddrLen, 99)
            txtPort.MaxLength = CStr(PORT_MAX).Length
            txtTopic.MaxLength = 99
            txtAreaID.MaxLength = 29

            txtUserName.MaxLength = 59
            txtPasswd1.MaxLength = 59
            txtPasswd2.MaxLength = 59

            ' A missing MQTT record is replaced by defaults carrying this MAC, so the user starts
            ' from defaults; LoadData still reports False.
            If Not dbAccess.MQTT_GetItem(m_MacNum, Rec) Then
                LoadData = False

                Rec = New dbMQTT

                Call InitDefaults(Rec)

                Rec.MacNum = m_MacNum
            End If

            If Not FillControls(Rec) Then
                LoadData = False
            End If

        Catch exp As Exception
            LoadData = False
            Trace.WriteLine(exp.ToString())
        Finally
            m_InfoChanged = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True without doing anything when nothing changed. Otherwise it validates first, then
    ''' reloads the stored record, or defaults if there is none, so fields this form does not show
    ''' keep their stored values before the edited ones are copied over.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Success As Boolean, ErrMsg As String = ""
        Dim Rec As dbMQTT = Nothing
        Dim Passwd As String

        Try
            Success = True
            MsgShown = False

            If m_InfoChanged Then
                If Not VerifyData(MsgShown) Then
                    Success = False
                Else
                    Cursor = Cursors.WaitCursor

                    If Success Then
                        If Not dbAccess.MQTT_GetItem(m_MacNum, Rec) Then
                            Rec = New dbMQTT

                            Call InitDefaults(Rec)

                            Rec.MacNum = m_MacNum
                        End If

                        Rec.MQTTEnabled = chkEnabled.Checked

                        Rec.MQTTServer = txtServer.Text
                        Rec.MQTTPort = txtPort.Text

                        Rec.Topic = txtTopic.Text
                        Rec.AreaID = txtAreaID.Text

                        Rec.UserName = txtUserName.Text

                        ' The password is trimmed before encryption, while VerifyData compares the
                        ' untrimmed texts of both boxes.
                        Passwd = Trim(txtPasswd1.Text)
                        Rec.Passwd = DataHelper.EncryptPasswdForDB(Passwd)
                    End If

                    If Success Then
                        ' The record write and the update-required flag are committed together or
                        ' rolled back together; the main form is told about the pending update
                        ' only after a successful commit.
                        If Not dbAccess.Transaction_Begin(ErrMsg) Then
                            Success = False
                        Else
                            If Success AndAlso Not dbAccess.MQTT_AddEdit(Rec) Then
                                Success = False
                            End If

                            If Success AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                Success = False
                            End If

                            If Not Success Then
                                dbAccess.Transaction_Rollback()

                            ElseIf Not dbAccess.Transaction_Commit() Then
                                Success = False

                            Else
                                m_InfoChanged = False

                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                            End If
                        End If
                    End If
                End If
            End If

            Return Success

        Catch exp As Exception
            Success = False

            ' An exception after the transaction began rolls it back, and SaveData then returns
            ' False.
            dbAccess.Transaction_Rollback(ErrMsg)

            Trace.WriteLine(exp.ToString())
            Return False
        Finally
            ' Runs on every exit path, so the wait cursor never stays after a save attempt.
            Cursor = Cursors.Default

        End Try
    End Function

    ''' <summary>
    ''' Checks run in order: server, port, topic, then password. Each block runs only while ErrMsg
    ''' is empty, so only the first error is reported. As it goes it rewrites the boxes with trimmed
    ''' or normalised text, which also raises FieldChanged.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim FocusCtrl As Control = Nothing

        Try
            Cursor = Cursors.WaitCursor

            VerifyData = False
            MsgShown = False

            Dim ErrTitle As String = String.Empty
            Dim ErrMsg As String = String.Empty

            Dim Enabled As Boolean = chkEnabled.Checked

            txtUserName.Text = Trim(txtUserName.Text)
            txtAreaID.Text = FixStringForTool(txtAreaID.Text)

            If (ErrMsg = String.Empty) Then
                Dim strTemp As String = Trim(txtServer.Text)
                txtServer.Text = strTemp

                ' A blank server is an error only when MQTT is enabled; when disabled, it is
                ' stored blank.
                If String.IsNullOrWhiteSpace(strTemp) Then
                    If Enabled Then
                        ErrMsg = "A valid Server is required when MQTT is enabled."
                        FocusCtrl = txtServer
                    End If
                Else
                    Dim ValidAddr As Boolean = False
                    Dim HostType As IPHOST_TYPE

                    ' IP addresses are accepted under any style and rewritten by FixIP. Host names
                    ' are accepted only when the style is not IPOnly, and anything else gets the
                    ' error message that matches the style.
                    If ValidNetAddress(strTemp, m_AddrStyle, HostType) Then
                        If HostType = IPHOST_TYPE.IPAddr Then
                            ValidAddr = True

                            txtServer.Text = FixIP(strTemp)

                        ElseIf HostType = IPHOST_TYPE.HostName And m_AddrStyle <> DeviceEnums.AddrStyles.IPOnly Then
                            ValidAddr = True
                        End If
                    End If

                    If Not ValidAddr Then
                        If m_AddrStyle = DeviceEnums.AddrStyles.IPOnly Then
                            ErrMsg = "The Server must be a valid IP Address."
                        Else
                            ErrMsg = "The Server must be a valid IP Address or Host Name."
                        End If
                        FocusCtrl = txtServer
                    End If
                End If
            End If

            If (ErrMsg = String.Empty) Then
                Dim strTemp As String = Trim(txtPort.Text)

                ' A blank port is filled with DEF_MQTT_PORT rather than reported, even when MQTT
                ' is disabled.
                If String.IsNullOrWhiteSpace(strTemp) Then
                    txtPort.Text = CStr(DEF_MQTT_PORT)

                ElseIf Not ValidPort(strTemp, True) Then
                    ErrMsg = "The Server Port must be a valid number between 1 and 65535."
                    FocusCtrl = txtPort
                Else
                    ' A valid port is rewritten through CInt, so for example "0080" becomes "80".
                    Dim MQTTPort As Integer = CInt(strTemp)

                    txtPort.Text = MQTTPort
                End If
            End If

            If ErrMsg = String.Empty Then
                Dim strTemp As String = Trim(txtTopic.Text)
                txtTopic.Text = strTemp

                ' A blank topic is an error only when enabled, but a non-blank topic must pass the
                ' character check either way.
                If String.IsNullOrWhiteSpace(strTemp) Then
                    If Enabled Then
                        ErrMsg = "A valid Topic is required when MQTT is enabled."
                        FocusCtrl = txtTopic
                    End If

                ElseIf Not AllMQTTTopicChars(strTemp) Then
                    ErrMsg = "The Topic contains characters that are not allowed."
                    FocusCtrl = txtTopic
                End If
            End If

            ' Applies when either password box has text. A username is then required, and both
            ' boxes must match exactly. A mismatch sets no focus control, so focus stays where it
            ' was.
            If ErrMsg = String.Empty AndAlso (Not String.IsNullOrWhiteSpace(txtPasswd1.Text) Or Not String.IsNullOrWhiteSpace(txtPasswd2.Text)) Then
                If String.IsNullOrWhiteSpace(txtUserName.Text) Then
                    ErrMsg = "A Username is required when a Password is entered."
                    FocusCtrl = txtUserName
                ElseIf StrComp(txtPasswd1.Text, txtPasswd2.Text) <> 0 Then
                    ErrMsg = "The Passwords that were entered do not match."
                End If
            End If

            '***************************************************
            'Display Error Message.
            '***************************************************

            If ErrMsg = String.Empty Then
                Return True
            Else
                ' The cursor is reset before the message box so it does not show a wait cursor.
                ' Focus then moves to the failing control only if that control is enabled.
                MsgShown = True
                Cursor = Cursors.Default
                MsgBox(ErrMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Data")

                If FocusCtrl IsNot Nothing Then
                    If FocusCtrl.Enabled Then FocusCtrl.Focus()
                End If

                Return False
            End If

        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
            Return False
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

End Class
