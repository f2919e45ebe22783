' Edits a device's email notification settings (server, port, two destination addresses and
' installation and contact details), checks them, and saves them to the database, and can ask the
' device to send a test email. MacNum must be set before the form loads: load reads the device
' record by it, which sets the address style, the encryption key and whether Test is enabled, and
' then fills the controls from the stored email record. OK runs SaveData, which calls VerifyData
' and then writes inside a transaction. Test runs SendTestEmail on a background thread, and the
' flag m_Active blocks the buttons and closing until SendTestComplete clears it.
Option Strict Off
Option Explicit On

Imports System.Runtime.Remoting.Messaging
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmEmail
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Started with BeginInvoke so the UDP request runs on a thread-pool thread; SendTestComplete
    ''' calls EndInvoke on it to get the result.
    ''' </summary>
    Private Delegate Function SendTestEmailDelegate() As Boolean
    ''' <summary>
    ''' Used by SetNotActive to call itself again on the UI thread when it is reached from the
    ''' worker callback.
    ''' </summary>
    Private Delegate Sub SetNotActiveDelegate()
    ''' <summary>
    ''' Used by UpdateStatus to post itself to the UI thread when it is called from the worker
    ''' callback.
    ''' </summary>
    Private Delegate Sub UpdateStatusDelegate(msgStr As String, msgColor As System.Drawing.Color)
    ''' <summary>
    ''' Character limit for the seven free-text fields; the server and port limits are set
    ''' separately in LoadData.
    ''' </summary>
    Private Const FIELD_MAX_LEN As Integer = 31

    ''' <summary>
    ''' Device address, type and key read from the device record in InitDeviceSettings;
    ''' SendTestEmail uses them to reach the device.
    ''' </summary>
    Private m_IPAddr As String = ""
    Private m_DevType As Integer = -1
    Private m_MacNum As String
    Private m_EncryptKey As String = ""

    ''' <summary>
    ''' Set by any TextChanged on the edit fields. SaveData skips checking and writing while it is
    ''' False, so a change of text is the only thing that triggers a save.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' True from the moment a test is started until SendTestComplete finishes; while set, OK,
    ''' Cancel, Defaults, Test and closing the form all do nothing.
    ''' </summary>
    Private m_Active As Boolean = False
    ''' <summary>
    ''' Drives both the server field's maximum length and which characters its key filter lets
    ''' through.
    ''' </summary>
    Private m_AddrStyle As AddrStyles = 0

    ''' <summary>
    ''' InitDeviceSettings must run before LoadData, because LoadData sizes the server field from
    ''' m_AddrStyle.
    ''' </summary>
    Private Sub frmEmail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            Call InitDeviceSettings()
            Call LoadData()
            Call SetNotActive()
            Call UpdateStatus("", WORK_COLOR)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Filling the controls raises TextChanged, so the flag is cleared here to keep the
            ' loaded values from counting as edits.
            m_InfoChanged = False
        End Try

    End Sub

    ''' <summary>
    ''' Closing is refused while a test is running, so the worker callback never updates a form that
    ''' has already closed.
    ''' </summary>
    Private Sub frmEmail_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If m_Active Then
                e.Cancel = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Property MacNum() As String
        Get
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            If Not m_Active Then
                Me.Close()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only puts the default values into the controls and saves nothing. The text changes set
    ''' m_InfoChanged, so a later OK writes the defaults.
    ''' </summary>
    Private Sub cmdDefaults_Click(sender As Object, e As EventArgs) Handles cmdDefaults.Click
        Dim Rec As dbEmail

        Try
            If Not m_Active Then
                Rec = New dbEmail
                InitDefaults(Rec)
                Rec.MacNum = m_MacNum
                Call FillControls(Rec)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' MsgShown tells a validation failure, whose message VerifyData has already shown, apart from
    ''' any other failure, so the user sees only one message. On failure the form stays open.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean

        Try
            If Not m_Active Then
                If SaveData(MsgShown) Then
                    Me.Close()
                ElseIf Not MsgShown Then
                    MsgBox("The settings could not be saved at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Sample devices are skipped without a prompt. The test sends the device's stored address and
    ''' key, not the text in the form, which is why the user is asked to confirm that the device
    ''' already has the settings.
    ''' </summary>
    Private Sub cmdTest_Click(sender As Object, e As EventArgs) Handles cmdTest.Click
        Dim ar As IAsyncResult = Nothing

        Try
            If Not m_Active Then
                If Not VoipDeviceInfo.DeviceInfo.IsSampleDevice(m_MacNum) Then
                    Call UpdateStatus("", WORK_COLOR)
                    If MsgBox("Please ensure the device has been updated with the desired settings " &
                            "before performing a test.  Do you want to continue?",
                            MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.Critical, "Test Email") = MsgBoxResult.Yes Then
                        Try
                            Call SetActive()
                            Call UpdateStatus("Requesting a test email message...", WORK_COLOR)
                            ' The callback SendTestComplete resets the active state when the
                            ' worker ends, so on success nothing is reset here.
                            ar = New SendTestEmailDelegate(AddressOf SendTestEmail).BeginInvoke(New AsyncCallback(AddressOf SendTestComplete), Nothing)

                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)

                        Finally
                            ' ar is still Nothing only when BeginInvoke did not start, and in that
                            ' case the form has to leave the active state here.
                            If ar Is Nothing Then
                                Call UpdateStatus("Failed to initialize the test", FAIL_COLOR)
                                Call SetNotActive()
                            End If
                        End Try
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub FieldChanged(sender As Object, e As EventArgs) Handles txtContactName.TextChanged, txtContactPhone.TextChanged, txtContactEmail.TextChanged, txtLocation.TextChanged, _
                txtInstallation.TextChanged, txtDest2.TextChanged, txtDest1.TextChanged, txtEmailPort.TextChanged, txtEmailServer.TextChanged

        Try
            m_InfoChanged = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The key is offered to the digit filter as a character code. A code of 0 after the filter
    ''' drops the key by setting Handled, and an error also drops it.
    ''' </summary>
    Private Sub txtEmailPort_KeyPress(eventSender As Object, e As KeyPressEventArgs) Handles txtEmailPort.KeyPress

        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            Call Allow_Digits_Only(KeyAscii)

            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub txtEmailServer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtEmailServer.KeyPress

        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            ' The allowed characters follow the device's address style: IP characters only for
            ' IPOnly, host-name characters otherwise.
            If m_AddrStyle = AddrStyles.IPOnly Then
                Call Allow_IPDigits_Only(KeyAscii)
            Else
                Call Allow_HostNameChars_Only(KeyAscii, True, False)
            End If

            ' As with the port field, a code of 0 after filtering rejects the keystroke.
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing record is swapped for one holding defaults, so the controls are always filled with
    ''' something. Returns False only when an exception occurs part way through filling them.
    ''' </summary>
    Private Function FillControls(ByVal Rec As dbEmail) As Boolean

        Try
            If Rec Is Nothing Then
                Rec = New dbEmail
                Call InitDefaults(Rec)
            End If

            txtEmailServer.Text = Rec.EmailServer
            txtEmailPort.Text = CStr(Rec.EmailPort)
            txtDest1.Text = Rec.Dest1
            txtDest2.Text = Rec.Dest2
            txtInstallation.Text = Rec.Installation
            txtLocation.Text = Rec.Location
            txtContactEmail.Text = Rec.ContactEmail
            txtContactPhone.Text = Rec.ContactPhone
            txtContactName.Text = Rec.ContactName

            FillControls = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillControls = False
        End Try

    End Function

    ''' <summary>
    ''' Returns False when the device record cannot be read or an error occurs. The Finally block
    ''' sets the Test button in every case, so Test stays disabled unless the record was read and
    ''' the device is verified and not a sample.
    ''' </summary>
    Private Function InitDeviceSettings() As Boolean
        Dim verified As Boolean
        Dim ver As Version
        Dim box As dbBox = Nothing

        Try
            InitDeviceSettings = True
            verified = False

            ' The style stays AddrStyle_NoAddress when the device record cannot be read, and that value then
            ' drives the server length limit and key filter.
            m_AddrStyle = AddrStyles.AddrStyle_NoAddress
            If Not dbAccess.Boxes_GetItem(box, m_MacNum) Then
                InitDeviceSettings = False
            Else
                m_IPAddr = box.IPAddr
                m_DevType = box.DevType
                ver = box.GetVersion
                ' The address style comes from the entry for this device type, given the version
                ' taken from the record.
                m_AddrStyle = DEVINFO(m_DevType).GetAddrStyle(ver)
                m_EncryptKey = dbAccess.EncryptComms_GetActiveKey(m_MacNum)
                If box.WasVerified AndAlso Not VoipDeviceInfo.DeviceInfo.IsSampleDevice(m_MacNum) Then
                    verified = True
                End If
            End If

        Catch ex As Exception
            InitDeviceSettings = False
            Trace.WriteLine(ex.ToString)

        Finally
            cmdTest.Enabled = verified
        End Try

    End Function

    ''' <summary>
    ''' Sets the field limits, then fills the controls from the stored email record. When no record
    ''' exists, it fills them with defaults tied to this MacNum and returns False, but the form
    ''' still shows those values.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim Rec As dbEmail = Nothing

        Try
            LoadData = True
            txtEmailServer.MaxLength = VoipDeviceInfo.DeviceInfo.GetMaxAddrLength(m_AddrStyle)
            ' The limit is the digit count of UShort.MaxValue, so 65535 gives 5 characters.
            txtEmailPort.MaxLength = CStr(UShort.MaxValue).Length
            txtDest1.MaxLength = FIELD_MAX_LEN
            txtDest2.MaxLength = FIELD_MAX_LEN
            txtInstallation.MaxLength = FIELD_MAX_LEN
            txtLocation.MaxLength = FIELD_MAX_LEN
            txtContactEmail.MaxLength = FIELD_MAX_LEN
            txtContactPhone.MaxLength = FIELD_MAX_LEN
            txtContactName.MaxLength = FIELD_MAX_LEN
            If Not dbAccess.Email_GetItem(m_MacNum, Rec) Then
                LoadData = False
                Rec = New dbEmail
                Call InitDefaults(Rec)
                Rec.MacNum = m_MacNum
            End If

            If Not FillControls(Rec) Then
                LoadData = False
            End If

        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)

        Finally
            m_InfoChanged = False
        End Try

    End Function

    ''' <summary>
    ''' Returns True without writing when nothing was edited. Otherwise it checks the fields, reads
    ''' the stored record (or builds a default one), copies in the trimmed field values, and writes
    ''' the record and the device's update-required flag in one transaction.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Success As Boolean
        Dim TransName As String = ""
        Dim Rec As dbEmail = Nothing

        Try
            Success = True
            MsgShown = False

            If m_InfoChanged Then
                If Not VerifyData(MsgShown) Then
                    Success = False
                Else

                    Me.Cursor = Cursors.WaitCursor

                    If Success Then
                        ' The stored record is read again so that any values the form does not
                        ' show keep what is in the database.
                        If Not dbAccess.Email_GetItem(m_MacNum, Rec) Then
                            Rec = New dbEmail
                            InitDefaults(Rec)
                            Rec.MacNum = m_MacNum
                        End If

                        Rec.EmailServer = Trim(txtEmailServer.Text)
                        ' VerifyData has already put either the default port or a checked number
                        ' in this field, so the conversion is expected to succeed.
                        Rec.EmailPort = CInt(txtEmailPort.Text)
                        Rec.Dest1 = Trim(txtDest1.Text)
                        Rec.Dest2 = Trim(txtDest2.Text)
                        Rec.Installation = Trim(txtInstallation.Text)
                        Rec.Location = Trim(txtLocation.Text)
                        Rec.ContactEmail = Trim(txtContactEmail.Text)
                        Rec.ContactPhone = Trim(txtContactPhone.Text)
                        Rec.ContactName = Trim(txtContactName.Text)

                        If String.IsNullOrWhiteSpace(Rec.Dest1) AndAlso Not String.IsNullOrWhiteSpace(Rec.Dest2) Then
                            Rec.Dest1 = Rec.Dest2
                            Rec.Dest2 = String.Empty
                        End If

                    End If

                    If Success Then
                        If Not dbAccess.Transaction_Begin(TransName) Then
                            Success = False
                        Else

                            If Success Then
                                If Not dbAccess.Email_AddEdit(Rec) Then
                                    Success = False
                                End If
                            End If

                            If Success Then
                                If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                    Success = False
                                End If
                            End If

                            ' The email record and the update-required flag are committed together
                            ' or rolled back together. The main form is told of the pending update
                            ' only after the commit succeeds.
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

            SaveData = Success

        Catch ex As Exception
            Success = False
            ' Any exception after the transaction began rolls back the transaction named by
            ' TransName.
            dbAccess.Transaction_Rollback(TransName)
            Trace.WriteLine(ex.ToString)
            SaveData = False
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Runs as the BeginInvoke callback on the worker thread, so the status and active-state
    ''' updates go through the methods that marshal to the UI thread. EndInvoke returns the worker's
    ''' result and rethrows its exception, which is caught here. The Finally block clears the active
    ''' state even when the test fails.
    ''' </summary>
    Private Sub SendTestComplete(ar As IAsyncResult)
        Dim Worker As SendTestEmailDelegate
        Dim Result As AsyncResult
        Dim RetVal As Boolean

        Try
            Result = CType(ar, AsyncResult)
            Worker = CType(Result.AsyncDelegate, SendTestEmailDelegate)
            RetVal = Worker.EndInvoke(ar)

            If RetVal Then
                Call UpdateStatus("The test email was requested", GOOD_COLOR)
            Else
                Call UpdateStatus("The test email has failed", FAIL_COLOR)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            Call SetNotActive()

        End Try
    End Sub

    ''' <summary>
    ''' Runs off the UI thread and touches no controls. On an exception the function keeps its
    ''' default value of False, which SendTestComplete reports as a failed test.
    ''' </summary>
    Private Function SendTestEmail() As Boolean

        Try
            ' The comm object is built with the active encryption key and disposed when the
            ' request returns.
            Using com As New VoipComm.clsUDPComm(m_EncryptKey)
                SendTestEmail = com.SendTestEmail(m_MacNum, m_DevType, m_IPAddr, m_EncryptKey)
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Called on the UI thread just before the worker starts.
    ''' </summary>
    Private Sub SetActive()

        Try
            m_Active = True
            Me.Cursor = Cursors.WaitCursor

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub SetNotActive()

        Try
            ' Invoke blocks until the UI thread has run the call, so the flag is cleared before
            ' the callback returns.
            If Me.InvokeRequired Then
                Me.Invoke(New SetNotActiveDelegate(AddressOf SetNotActive))
            Else
                m_Active = False
                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub UpdateStatus(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)

        Try
            ' BeginInvoke posts the update without waiting, so the worker thread is not held up by
            ' the UI thread.
            If StatusStrip1.InvokeRequired Then
                StatusStrip1.BeginInvoke(New UpdateStatusDelegate(AddressOf UpdateStatus), msgStr, msgColor)
            Else
                StatusLabelMsg.ForeColor = msgColor
                ' A blank message is shown as a single space rather than as an empty label.
                StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(msgStr), " ", msgStr)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Function ValidEmailSyntax(ByVal str As String) As Boolean

        Try

            Dim mailstr As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\A.+@.+\..+\z")

            ValidEmailSyntax = mailstr.Match(str).Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ValidEmailSyntax = False

        End Try

    End Function

    ''' <summary>
    ''' Runs the checks in order and stops at the first error, since each block runs only while
    ''' ErrMsg is empty. It also rewrites some fields in place: the server is trimmed and IP
    ''' addresses go through FixIP, a blank port becomes DEF_EMAIL_PORT, and a valid port is
    ''' normalized, so "0080" becomes "80". On an error it shows one message, sets MsgShown, and
    ''' tries to focus the field at fault.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim AnyValue As Boolean
        Dim IPType As IPHOST_TYPE
        Dim ErrMsg As String
        Dim IPValid As Boolean
        Dim Port As Integer
        Dim StrTemp As String
        Dim FocusCtrl As Control = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor
            VerifyData = False
            MsgShown = False
            ErrMsg = String.Empty

            ' EMAIL SERVER
            If ErrMsg = String.Empty Then
                StrTemp = Trim(txtEmailServer.Text)
                txtEmailServer.Text = StrTemp

                If Not String.IsNullOrWhiteSpace(StrTemp) Then
                    IPValid = False
                    ' A host name is accepted only when the device's address style is not
                    ' IPOnly. An IP address is rewritten through FixIP before it is kept.
                    If ValidNetAddress(StrTemp, m_AddrStyle, IPType) Then
                        If IPType = IPHOST_TYPE.IPAddr Then
                            IPValid = True
                            txtEmailServer.Text = FixIP(StrTemp)
                        ElseIf IPType = IPHOST_TYPE.HostName And
                        m_AddrStyle <> AddrStyles.IPOnly Then
                            IPValid = True
                        End If
                    End If
                    If Not IPValid Then
                        If m_AddrStyle = AddrStyles.IPOnly Then
                            ErrMsg = "The Server must be a valid IP Address."
                        Else
                            ErrMsg = "The Server must be a valid IP Address or Host Name."
                        End If
                        FocusCtrl = txtEmailServer
                    End If

                End If
            End If

            ' EMAIL PORT
            If ErrMsg = String.Empty Then
                StrTemp = Trim(txtEmailPort.Text)

                If String.IsNullOrWhiteSpace(StrTemp) Then
                    txtEmailPort.Text = CStr(DEF_EMAIL_PORT)

                ElseIf ValidPort(StrTemp, True) Then
                    Port = CInt(StrTemp)
                    txtEmailPort.Text = CStr(Port)

                Else
                    ' The text of this message gives the range 1 to UShort.MaxValue, which is
                    ' 65535.
                    ErrMsg = "The Server Port must be a valid number between " &
                        "1 and " & CStr(UShort.MaxValue) & "."
                    FocusCtrl = txtEmailPort

                End If
            End If

            ' DESTINATION EMAIL 1
            If ErrMsg = String.Empty Then
                StrTemp = Trim(txtDest1.Text)
                If Not String.IsNullOrWhiteSpace(StrTemp) AndAlso Not ValidEmailSyntax(StrTemp) Then
                    ErrMsg = "Destination Email 1 is an invalid address."
                    FocusCtrl = txtDest1

                End If

            End If

            ' DESTINATION EMAIL 2
            If ErrMsg = String.Empty Then
                StrTemp = Trim(txtDest2.Text)
                If Not String.IsNullOrWhiteSpace(StrTemp) AndAlso Not ValidEmailSyntax(StrTemp) Then
                    ErrMsg = "Destination Email 2 is an invalid address."
                    FocusCtrl = txtDest2

                End If

            End If

            If ErrMsg = String.Empty Then
                ' When any text box in GroupBox1 other than the port holds text, a server and at
                ' least one destination are required. For example, if only the contact name is
                ' filled in, a server address must be given; the port alone does not count,
                ' because a blank port has just been set to the default.
                For Each c As Windows.Forms.Control In GroupBox1.Controls
                    If TypeOf c Is TextBox AndAlso Not String.IsNullOrWhiteSpace(c.Text) AndAlso c.Name <> txtEmailPort.Name Then
                        AnyValue = True
                        Exit For
                    End If
                Next

                ' SERVER
                ' DESTINATION EMAIL 1 or 2
                If AnyValue Then
                    If String.IsNullOrWhiteSpace(txtEmailServer.Text) Then
                        ErrMsg = "A Server Address is required."
                        FocusCtrl = txtEmailServer
                    ElseIf String.IsNullOrWhiteSpace(txtDest1.Text) And String.IsNullOrWhiteSpace(txtDest2.Text) Then
                        ErrMsg = "A Destination Email is required."
                        FocusCtrl = txtDest1
                    End If
                End If

            End If

            ' CONTACT EMAIL
            If ErrMsg = String.Empty Then
                StrTemp = Trim(txtContactEmail.Text)

                If Not String.IsNullOrWhiteSpace(StrTemp) AndAlso Not ValidEmailSyntax(StrTemp) Then
                    ErrMsg = "The Contact Email is an invalid address."
                    FocusCtrl = txtContactEmail

                End If
            End If

            If ErrMsg = String.Empty Then
                VerifyData = True
            Else
                MsgShown = True
                ' The cursor is reset before the message box so the user does not see a wait
                ' cursor while the dialog is open.
                Me.Cursor = Cursors.Default
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Data")
                ' set the focus if possible
                If FocusCtrl IsNot Nothing Then
                    If FocusCtrl.Enabled Then FocusCtrl.Focus()
                End If
            End If

            ' An exception leaves the function at its initial False, so an unexpected error blocks
            ' the save without showing a validation message.
            Exit Function

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            Me.Cursor = Cursors.Default

        End Try

    End Function

End Class
