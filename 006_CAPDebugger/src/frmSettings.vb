''' <summary>
''' Dialog that shows and edits three network settings, the setup port, the debug port and the debug
''' multicast address, reading and writing them through the modRegSettings helpers. Loading fills
''' the boxes from stored values or defaults and then clears both change flags, and any later edit
''' sets m_InfoChanged. The KeyPress handlers filter typing through Allow_Digits_Only and
''' Allow_IPDigits_Only, dropping a key when the helper leaves its code at zero. OK runs
''' SaveSettings, which validates the fields in order, stops at the first bad one with a message and
''' focus on that box, and otherwise writes all three. After the dialog closes, SettingsChanged
''' tells the caller whether anything reached the store.
''' </summary>
Friend Class frmSettings

    ''' <summary>
    ''' Set by any text change in the three boxes; SaveSettings validates and writes only while it
    ''' is True, and it is cleared only after loading or a fully successful save.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Becomes True once any single write succeeds, so OK can close the dialog even when other
    ''' writes failed; exposed read-only through SettingsChanged.
    ''' </summary>
    Private m_SettingsChanged As Boolean

    Private Sub frmSettings_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Initialization
        Try
            Me.Icon = My.Resources.AppIcon
            LoadSettings()
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    Public ReadOnly Property SettingsChanged() As Boolean
        Get
            Return m_SettingsChanged
        End Get
    End Property

    ' cmdCancel_Click(sender As Object, e As System.EventArgs) - Cancel Button press
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    ' cmdDefaults_Click() - Set Default Values Button press
    Private Sub cmdDefaults_Click(sender As Object, e As System.EventArgs) Handles cmdDefaults.Click

        ' Set Factory Default Settings
        Try
            ' Only the boxes change here and nothing is stored until OK; the TextChanged events
            ' these assignments raise set m_InfoChanged, so SaveSettings will validate and write
            ' the defaults.
            Me.txtSetupPort.Text = CStr(DEF_NET_SETUP_PORT)
            Me.txtDebugPort.Text = CStr(DEF_NET_DEBUG_PORT)
            Me.txtDebugMcast.Text = DEF_NET_DEBUG_MCAST
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ' cmdOK_Click() - OK Button press
    Private Sub cmdOK_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click

        ' Save Program Settings if required & close form
        Try
            ' When SaveSettings fails and nothing was written, no DialogResult is set, so this
            ' handler leaves the form open for the user to correct the reported field.
            If SaveSettings() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            ElseIf m_SettingsChanged Then
                ' Some settings were saved, even though SaveSettings failed
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ' AddressBox_KeyPress() - key press on address, check for valid IP chars only
    Private Sub AddressBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtDebugMcast.KeyPress

        Dim KeyAscii As Integer

        Try
            KeyAscii = AscW(e.KeyChar)
            ' A zero code after the call means the helper rejected the character, and marking the
            ' event handled keeps it out of the text box.
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True ' discard the keystroke
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            ' On any error the key is dropped rather than passed to the box.
            e.Handled = True ' discard the keystroke
        End Try

    End Sub

    ' PortBoxKeyPress(eventSender As Object, e As System.Windows.Forms.KeyPressEventArgs) - key press on port, check for digits only
    Private Sub PortBoxKeyPress(ByVal eventSender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSetupPort.KeyPress, txtDebugPort.KeyPress

        Dim KeyAscii As Integer

        Try
            KeyAscii = AscW(e.KeyChar)
            ' Same rejection rule as the address box, using the digits-only filter shared by both
            ' port boxes.
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True ' discard the keystroke
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            e.Handled = True ' discard the keystroke
        End Try

    End Sub

    ' SetInfoChanged(eventSender As Object, e As EventArgs) - Info changed
    Private Sub SetInfoChanged(ByVal eventSender As Object, ByVal e As System.EventArgs) Handles txtSetupPort.TextChanged, txtDebugPort.TextChanged, txtDebugMcast.TextChanged
        Try
            m_InfoChanged = True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    ' LoadSettings() - Loads the Program Settings info
    Private Function LoadSettings() As Boolean

        Try
            ' Display program settings
            txtSetupPort.MaxLength = Len(CStr(MAX_PORT))
            txtDebugPort.MaxLength = Len(CStr(MAX_PORT))
            ' Each value falls back to its default constant when the stored setting is missing.
            txtSetupPort.Text = GetStringFromReg(REG_KEY_SETUP_PORT, CStr(DEF_NET_SETUP_PORT))
            txtDebugPort.Text = GetStringFromReg(REG_KEY_DEBUG_PORT, CStr(DEF_NET_DEBUG_PORT))
            txtDebugMcast.Text = GetStringFromReg(REG_KEY_DEBUG_MCAST, DEF_NET_DEBUG_MCAST)
            Return True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        Finally
            ' Runs after the Text assignments above, whose TextChanged events set m_InfoChanged,
            ' so loading itself never counts as an edit.
            m_InfoChanged = False ' reset the changed flag
            m_SettingsChanged = False ' reset the changed flag
        End Try

    End Function

    ' SaveSettings() - Saves the program info
    Private Function SaveSettings() As Boolean

        Dim MsgStr As String = ""
        Dim ErrTitle As String = ""
        Dim DebugMcast As String = ""
        Dim AllFieldsOK As Boolean
        Dim ErrCtl As Control = Nothing
        Dim SetupPort As Integer
        Dim DebugPort As Integer
        Dim tmpStr As String

        Try
            MsgStr = ""
            AllFieldsOK = True
            ' The wait cursor is reset in Finally, so it cannot stay on after a failure or an
            ' early return.
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' With no edits since load or the last full save, nothing is validated or written and
            ' True is returned, letting OK close the dialog.
            If m_InfoChanged Then

                ' Validate Setup Port entry
                If Len(MsgStr) = 0 Then
                    tmpStr = Trim(txtSetupPort.Text)
                    If ValidPort(tmpStr) Then
                        ' CInt(Val(...)) drops leading zeros, so an accepted entry of "0443" would
                        ' be stored and shown as 443.
                        SetupPort = CInt(Val(tmpStr))
                        txtSetupPort.Text = CStr(SetupPort)
                    Else
                        MsgStr = "A Primary Setup Port between " & CStr(MIN_PORT) & " and " & CStr(MAX_PORT) & " is required."
                        ErrTitle = "Invalid Port"
                        ErrCtl = txtSetupPort
                    End If
                End If

                ' Validate Debug Port entry
                If Len(MsgStr) = 0 Then
                    tmpStr = Trim(txtDebugPort.Text)
                    If ValidPort(tmpStr) Then
                        DebugPort = CInt(Val(tmpStr))
                        txtDebugPort.Text = CStr(DebugPort)
                    Else
                        MsgStr = "A Secondary Debug Port between " & CStr(MIN_PORT) & " and " & CStr(MAX_PORT) & " is required."
                        ErrTitle = "Invalid Port"
                        ErrCtl = txtDebugPort
                    End If
                End If

                ' Validate Debug Multicast Address entry
                If Len(MsgStr) = 0 Then
                    tmpStr = Trim(txtDebugMcast.Text)
                    If ValidMulticast(tmpStr) Then
                        ' The FixIP result is both shown and saved, so the stored address is the
                        ' form it returns rather than the raw text.
                        DebugMcast = FixIP(tmpStr)
                        txtDebugMcast.Text = DebugMcast
                    Else
                        MsgStr = "Invalid Debug Multicast Address." & vbNewLine & vbNewLine & "Valid range is 224.0.1.0 to 239.255.255.255"
                        ErrTitle = "Invalid Address"
                        ErrCtl = txtDebugMcast
                    End If
                End If

                ' Make sure all OK
                If Len(MsgStr) > 0 Then
                    AllFieldsOK = False
                    ' The cursor is restored before the message box so the user does not see a
                    ' wait cursor while reading it.
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    MsgBox(MsgStr, MsgBoxStyle.Exclamation, ErrTitle)
                    If Not ErrCtl Is Nothing Then
                        ' Focus is moved only to an enabled box.
                        If ErrCtl.Enabled Then
                            ErrCtl.Focus()
                        End If
                    End If
                Else
                    ' Validated OK, Save settings
                    If SaveStringToReg(REG_KEY_SETUP_PORT, CStr(SetupPort)) Then
                        m_SettingsChanged = True
                    Else
                        AllFieldsOK = False
                    End If
                    If SaveStringToReg(REG_KEY_DEBUG_PORT, CStr(DebugPort)) Then
                        m_SettingsChanged = True
                    Else
                        AllFieldsOK = False
                    End If
                    If SaveStringToReg(REG_KEY_DEBUG_MCAST, DebugMcast) Then
                        m_SettingsChanged = True
                    Else
                        AllFieldsOK = False
                    End If
                End If
            End If
            Return AllFieldsOK

        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' The generic message appears only when no validation message was set, such as after a
            ' failed write; on failure m_InfoChanged stays set, so the next OK validates and saves
            ' again.
            If AllFieldsOK Then
                m_InfoChanged = False ' reset the changed flag
            ElseIf Len(MsgStr) = 0 Then
                MsgStr = "The settings could not be completely saved at this time."
                MsgBox(MsgStr, MsgBoxStyle.Exclamation, "Data Error")
            End If
        End Try

    End Function

End Class
