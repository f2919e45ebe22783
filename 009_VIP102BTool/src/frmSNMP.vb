Option Strict On
Option Explicit On

Imports VoipShell

''' <summary>
''' Edits the SNMP settings of the one device named by MacNum. MacNum must be set before the form is
''' shown, because Load reads the record with it.
''' </summary>
Friend Class frmSNMP

    '------------------------------------------------------------------------
    ' Local Variables
    '------------------------------------------------------------------------
    Private m_MacNum As String
    ''' <summary>
    ''' True once any text box changes after loading. While it is False, SaveData writes nothing and
    ''' still reports success.
    ''' </summary>
    Private m_InfoChanged As Boolean

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    '------------------------------------------------------------------------
    ' Event Routine called during startup of this form.
    '------------------------------------------------------------------------
    Private Sub frmSNMP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Icon = My.Resources.BoxGray

            ' The result is ignored. If the read fails, the form still opens showing defaults.
            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Filling the boxes during load fires TextChanged, which sets the flag. Clearing it
            ' here means an untouched form is not treated as edited.
            m_InfoChanged = False
        End Try
    End Sub

    '------------------------------------------------------------------------
    ' Public Property to set the Mac Number to be edited.
    '------------------------------------------------------------------------
    Public Property MacNum() As String
        Get
            Return Me.m_MacNum
        End Get
        Set(ByVal Value As String)
            ' Set this before the form loads. A later change does not reload the boxes.
            Me.m_MacNum = Value
        End Set
    End Property

    '------------------------------------------------------------------------
    ' Event routine called when the Cancel button is clicked.
    '------------------------------------------------------------------------
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
            Return
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '------------------------------------------------------------------------
    ' Event routine called when the Defaults button is clicked.
    '------------------------------------------------------------------------
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            Dim NewRec As VoipDataAccess.DataItems.dbSNMP
            NewRec = New VoipDataAccess.DataItems.dbSNMP
            InitDefaults(NewRec)
            ' Set after InitDefaults so the record stays tied to this device whatever InitDefaults
            ' assigns.
            NewRec.MacNum = m_MacNum
            ' Filling the boxes marks the form as changed, so OK will save these defaults.
            FillControls(NewRec)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '------------------------------------------------------------------------
    ' Event routine called when the OK button is clicked.
    '------------------------------------------------------------------------
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean
        Try
            ' True also when nothing was edited, so the form closes without a database write.
            If SaveData(MsgShown) = True Then
                Me.Close()
            Else
                ' VerifyData shows its own message, so the generic one appears only when none was
                ' shown, never both.
                If Not MsgShown Then
                    MsgBox("The SNMP Options could not be saved at this time.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '------------------------------------------------------------------------
    ' Event routine to mark when a field has been modified.
    '------------------------------------------------------------------------
    Private Sub FieldChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPort.TextChanged, txtCommunity.TextChanged, txtLocation.TextChanged, txtContact.TextChanged
        Try
            m_InfoChanged = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '------------------------------------------------------------------------
    ' Event routine called when any key is pressed down in the Port Number
    ' textbox.
    '------------------------------------------------------------------------
    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        Try
            Dim NewChar As Integer

            NewChar = AscW(e.KeyChar)
            Allow_Digits_Only(NewChar)

            ' A zero code after the filter means the key is refused.
            If NewChar = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' If the filter throws, the key is dropped rather than let through.
            e.Handled = True
        End Try
    End Sub

    '------------------------------------------------------------------------
    ' Event routine called when any key is pressed down in the Community
    ' String textbox.
    '------------------------------------------------------------------------
    Private Sub txtCommunity_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCommunity.KeyPress
        Try
            Dim NewChar As Integer

            NewChar = AscW(e.KeyChar)
            Allow_SNMP_Community_Only(NewChar)

            If NewChar = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub

    '------------------------------------------------------------------------
    ' This routine is passed a dbSNMP variable.  All of this dbSNMP variable
    ' is loaded into the form's input controls.  No save of any kind is done.
    '
    ' Passing in a Nothing SNMP variable will deliberately reset the screen.
    '------------------------------------------------------------------------
    Private Function FillControls(ByVal Rec As VoipDataAccess.DataItems.dbSNMP) As Boolean

        Try

            If Rec Is Nothing Then
                txtCommunity.Text = ""
                txtPort.Text = ""
                txtLocation.Text = ""
                txtContact.Text = ""
            Else
                txtCommunity.Text = Rec.SnmpCommunity
                txtPort.Text = CStr(Rec.SnmpPort)
                txtLocation.Text = Rec.SysLocation
                txtContact.Text = Rec.SysContact
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    '------------------------------------------------------------------------
    ' This routine is called to get the information stored in the database
    ' for this form and load it into the form's controls.
    '------------------------------------------------------------------------
    Private Function LoadData() As Boolean

        Dim m_Rec As VoipDataAccess.DataItems.dbSNMP = Nothing

        Try
            LoadData = True

            txtCommunity.MaxLength = 30
            txtLocation.MaxLength = 255
            txtContact.MaxLength = 255

            ' Equals the five digits of "65535". Values up to 99999 fit in the box, so VerifyData
            ' checks the range.
            txtPort.MaxLength = CStr(PORT_MAX).Length

            'read from the database item only.
            If Not dbAccess.SNMP_GetItem(m_MacNum, m_Rec) Then

                'Set Form Data to Defaults.
                LoadData = False
                ' A failed or missing read shows defaults for this device, and the function
                ' returns False.
                m_Rec = New VoipDataAccess.DataItems.dbSNMP
                InitDefaults(m_Rec)
                m_Rec.MacNum = m_MacNum

            End If

            If FillControls(m_Rec) = False Then
                LoadData = False
            End If

        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Clears the flag set by filling the boxes, even when loading fails.
            m_InfoChanged = False
        End Try
    End Function

    '------------------------------------------------------------------------
    ' This routine is called to save the form's data to the database.
    '------------------------------------------------------------------------
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim Success As Boolean
        Dim Msg As String = ""
        Dim Rec As VoipDataAccess.DataItems.dbSNMP = Nothing

        Try
            ' Starts True so that a form with no changes returns success without touching the
            ' database.
            Success = True
            MsgShown = False

            'Validate Data.
            If m_InfoChanged Then

                If VerifyData(MsgShown) = False Then
                    Success = False
                Else

                    Me.Cursor = Cursors.WaitCursor

                    'Prepare Data object for save.
                    If Success Then
                        ' Rereads the stored record so that any fields this form does not edit
                        ' keep their stored values. Only the four shown fields are overwritten.
                        If dbAccess.SNMP_GetItem(m_MacNum, Rec) = False Then
                            Rec = New VoipDataAccess.DataItems.dbSNMP
                            InitDefaults(Rec)
                            Rec.MacNum = m_MacNum
                        End If
                        Rec.SnmpCommunity = txtCommunity.Text
                        ' Relies on VerifyData having already rewritten txtPort as a plain number.
                        Rec.SnmpPort = CInt(txtPort.Text)

                        ' Text made only of whitespace is stored as an empty string.
                        If String.IsNullOrWhiteSpace(txtLocation.Text) Then
                            Rec.SysLocation = String.Empty
                        Else
                            Rec.SysLocation = txtLocation.Text
                        End If

                        If String.IsNullOrWhiteSpace(txtContact.Text) Then
                            Rec.SysContact = String.Empty
                        Else
                            Rec.SysContact = txtContact.Text
                        End If

                    End If

                    If Success Then
                        ' The SNMP record and the box's update flag are committed together. Either
                        ' both are saved or neither is.
                        If dbAccess.Transaction_Begin(Msg) = False Then
                            Success = False
                        Else
                            'Execute Database Saves
                            If Success Then
                                If dbAccess.SNMP_AddEdit(Rec) = False Then
                                    Success = False
                                End If
                            End If
                            If Success Then
                                If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then
                                    Success = False
                                End If
                            End If

                            If Success = False Then
                                dbAccess.Transaction_Rollback()
                            Else
                                If dbAccess.Transaction_Commit = False Then
                                    ' On a failed commit, m_InfoChanged stays True, so pressing OK
                                    ' again retries the save.
                                    Success = False
                                Else
                                    'Everything worked.
                                    m_InfoChanged = False
                                    ' The main form is told only after a successful commit, so it
                                    ' never shows an update that was rolled back.
                                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                End If
                            End If

                        End If
                    End If
                End If
            End If

            Return Success
        Catch ex As Exception
            Success = False
            dbAccess.Transaction_Rollback(Msg)
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' Restores the cursor on every path, including when nothing changed.
            Me.Cursor = Cursors.Default
        End Try
    End Function

    '------------------------------------------------------------------------
    ' This routine verifies the data in all controls of this form.
    '
    ' Only the very first error encountered is reported.
    '
    ' If there is an error, False is returned, the problem message is shown
    ' to the user, focus is moved to the control that has the problem and
    ' MsgShown is returned as True.
    '------------------------------------------------------------------------
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean

        Dim Into As Boolean
        Dim Msg As String
        Dim Port As Integer
        Dim Str As String
        Dim ErrCtrl As Windows.Forms.Control = Nothing
        Dim DupChecks As VoipDataAccess.DataSupport.AddrCheckParams

        Try
            Me.Cursor = Cursors.WaitCursor
            Into = False
            MsgShown = False
            Msg = ""

            'Current settings for checks.
            DupChecks = New VoipDataAccess.DataSupport.AddrCheckParams
            ' CheckSNMP is False for this check, in line with the message about a port used by
            ' another feature.
            DupChecks.CheckSNMP = False

            'Verify SNMP Community String
            If Msg = "" Then
                Str = Trim(txtCommunity.Text)
                ' The trimmed text is written back so the saved value matches what was checked.
                ' This also marks the form as changed.
                txtCommunity.Text = Str
                If String.IsNullOrWhiteSpace(Str) Then
                    Msg = "A valid Community String is required."
                    ErrCtrl = txtCommunity
                ElseIf All_SNMP_Community_Chars(Str) = False Then
                    Msg = "The Community String contains invalid characters."
                    ErrCtrl = txtCommunity
                End If
            End If

            'Verify SNMP Port number
            If Msg = "" Then
                Str = Trim(txtPort.Text)
                If ValidPort(Str, True) = False Then
                    ' The message gives the range 1 to 65535.
                    Msg = "The SNMP Port must be a valid number between 1 and " & CStr(PORT_MAX) & "."
                    ErrCtrl = txtPort
                Else
                    Port = CInt(Str)
                    ' Normalises the box. For example, "0080" becomes "80", and SaveData later
                    ' parses that text.
                    txtPort.Text = CStr(Port)

                    'Is SNMP Port in use?
                    If dbAccess.Devices_PortInUse(CStr(Port), DupChecks) Then
                        Msg = "The SNMP Port that was entered is already in use" & " by another feature.  " & "Please enter a different port."
                        ErrCtrl = txtPort
                    End If

                End If
            End If

            'Return The Results.
            If Msg = "" Then
                Into = True
            Else
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(Msg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Invalid Data")
                ' Focus is moved only to an enabled control.
                If Not ErrCtrl Is Nothing Then
                    If ErrCtrl.Enabled Then
                        ErrCtrl.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try

        ' Stays False if an exception was caught. MsgShown is then False, so the caller shows its
        ' generic message.
        Return Into

    End Function

End Class
