' Edits the connection timeout, in seconds, for the shell protocol given in ProtocolType, which
' must be set before the form loads. On load, LoadData reads the stored network options, picks the
' current value and a per-protocol default, and fills the text box and range label. On OK,
' SaveData validates the entry and writes it through the matching update call, setting
' TimeoutChanged on success. m_IgnoreClicks keeps TextChanged quiet while the form fills itself
' in, and SetDefaultState disables the Default button whenever the text equals the default.
Imports VoipShell

Friend Class frmTimeout

  Private m_MinVal As Integer = 0
  Private m_MaxVal As Integer = 0
  Private m_InitialVal As Integer = 0
  Private m_DefaultVal As Integer = 0

  ''' <summary>
  ''' While True, TextChanged skips SetDefaultState, so text set by the code itself does not trigger
  ''' it.
  ''' </summary>
  Private m_IgnoreClicks As Boolean = False

  ''' <summary>
  ''' Set True only after a successful database update and reset to False by LoadData, so the caller
  ''' can read it after the form closes.
  ''' </summary>
  Public Property TimeoutChanged As Boolean = False

  Public Property ProtocolType As ShellSupport.ShellProtocols = ShellSupport.ShellProtocols.Undefined

  Private Sub frmTimeout_Load(ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Me.m_IgnoreClicks = True

      Me.Icon = My.Resources.BoxGray

      Call Me.LoadData()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      Me.m_IgnoreClicks = False
    End Try
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As System.Object, _
                      ByVal e As System.EventArgs) Handles cmdCancel.Click
    Try
      Me.Close()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdDefault_Click(ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) Handles cmdDefault.Click
    Try
      ' A default of 0 means none is known, as for an Undefined protocol, so the box is cleared
      ' instead.
      If Me.m_DefaultVal > 0 Then
        Me.txtTimeout.Text = Me.m_DefaultVal
      Else
        Me.txtTimeout.Text = ""
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdOK_Click(ByVal sender As System.Object, _
                         ByVal e As System.EventArgs) Handles cmdOK.Click
    Try
      If Me.SaveData Then
        Me.Close()
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub txtTimeout_TextChanged(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles txtTimeout.TextChanged
    Try
      If Not Me.m_IgnoreClicks Then
        Me.SetDefaultState()
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

    Private Sub txtTimeout_KeyPress(eventSender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtTimeout.KeyPress
    Try
      Dim KeyAscii As Integer = AscW(e.KeyChar)
      Call Allow_Digits_Only(KeyAscii) 'Call is optional.
      ' The keystroke is discarded when KeyAscii comes back as 0; on an error it is also discarded
      ' below.
      If KeyAscii = 0 Then
        e.Handled = True
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      e.Handled = True
    End Try
  End Sub

  Private Function LoadData() As Boolean
    Dim bOK As Boolean
    Dim OldIgnoreClicks As Boolean
    Dim oNetOpt As VoipDataAccess.DataItems.dbNetOption = Nothing
    Try
      bOK = True

      ' The previous flag is kept so the Finally block restores whatever the caller had set.
      OldIgnoreClicks = Me.m_IgnoreClicks
      Me.m_IgnoreClicks = True

      Me.m_InitialVal = 0
      Me.m_DefaultVal = 0
      Me.m_MinVal = 1
      Me.m_MaxVal = 300

      If ProtocolType = ShellSupport.ShellProtocols.Undefined Then
        Me.lblTimeout.Text = "Timeout:"
      Else
        Me.lblTimeout.Text = ShellSupport.GetProtocolDesc(ProtocolType) + " Timeout:"
      End If

      ' If the options cannot be read, fresh defaults fill the form, but the False result still
      ' reports the failure.
      If Not dbAccess.NetOptions_GetOptions(oNetOpt) Then
        bOK = False
        oNetOpt = New VoipDataAccess.DataItems.dbNetOption
        InitDefaults(oNetOpt)
      End If

      Select Case ProtocolType
        Case ShellSupport.ShellProtocols.FTP
          Me.m_InitialVal = oNetOpt.FTPConnectSeconds
          Me.m_DefaultVal = 10
        Case ShellSupport.ShellProtocols.SCP
          Me.m_InitialVal = oNetOpt.SCPConnectSeconds
          Me.m_DefaultVal = 60
        Case ShellSupport.ShellProtocols.SFTP
          Me.m_InitialVal = oNetOpt.SFTPConnectSeconds
          Me.m_DefaultVal = 30
        Case ShellSupport.ShellProtocols.SSH
          Me.m_InitialVal = oNetOpt.SSHConnectSeconds
          Me.m_DefaultVal = 60
          Me.m_MinVal = 1
          Me.m_MaxVal = 300
      End Select

      ' A stored 0 means "use the default", because SaveData stores 0 for the default value; an
      ' SFTP value of 0 shows as 30.
      If Me.m_InitialVal > 0 Then
        Me.txtTimeout.Text = Me.m_InitialVal
      ElseIf Me.m_DefaultVal > 0 Then
        Me.txtTimeout.Text = Me.m_DefaultVal
      End If

      ' The length is the digit count of the maximum, so 300 allows three characters.
      Me.txtTimeout.MaxLength = Me.m_MaxVal.ToString.Length

      Me.lblRange.Text = String.Format("( {0} to {1} seconds )", Me.m_MinVal, Me.m_MaxVal)

      Return bOK
    Catch ex As Exception
      bOK = False
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      ' These steps run even after an exception, so the Default button state always matches the
      ' final text.
      Me.m_IgnoreClicks = OldIgnoreClicks
      Me.TimeoutChanged = False

      Me.SetDefaultState()
    End Try

  End Function

  Private Function SaveData() As Boolean
    Dim bValid As Boolean
    Dim bNeedSave As Boolean
    Dim bStatus As Boolean

    Dim sMsg As String = ""
    Try
      bNeedSave = False

      Me.Cursor = Cursors.WaitCursor

      Dim iVal As Integer
      Dim sNew As String
      iVal = 0
      sNew = Trim(Me.txtTimeout.Text)
      If sNew.Length > 0 Then
        If AllDigits(sNew) Then
          iVal = CInt(sNew)
          ' The default is stored as 0, even when it lies outside the min/max range; entering 10
          ' for FTP saves 0.
          If iVal = Me.m_DefaultVal Then
            iVal = 0
            bValid = True
          ElseIf (iVal >= Me.m_MinVal) And (iVal <= Me.m_MaxVal) Then
            bValid = True
          End If
        End If
      End If

      If bValid Then

        ' With no change, nothing is written, but True is still returned so the dialog closes.
        If iVal = Me.m_InitialVal Then
          '-- nothing to do
          bNeedSave = True
        Else
          ' For an Undefined protocol no case matches, so bStatus stays False and the generic
          ' error is shown.
          Select Case ProtocolType
            Case ShellSupport.ShellProtocols.FTP
              bStatus = dbAccess.NetOptions_UpdateFTPTimeout(iVal)
            Case ShellSupport.ShellProtocols.SCP
              bStatus = dbAccess.NetOptions_UpdateSCPTimeout(iVal)
            Case ShellSupport.ShellProtocols.SFTP
              bStatus = dbAccess.NetOptions_UpdateSFTPTimeout(iVal)
            Case ShellSupport.ShellProtocols.SSH
              bStatus = dbAccess.NetOptions_UpdateSSHTimeout(iVal)
          End Select

          If bStatus Then
            bNeedSave = True
            Me.TimeoutChanged = True
          End If
        End If

      Else
        ' The range is quoted only when both limits are set, which LoadData always does (1 to
        ' 300).
        If (Me.m_MinVal > 0) And (Me.m_MaxVal > 0) Then
          sMsg = "A valid timeout between " & _
                    Me.m_MinVal & " and " & Me.m_MaxVal & _
                    " is required."
        Else
          sMsg = "A valid timeout value is required."
        End If

        Me.Cursor = Cursors.Default
        MsgBox(sMsg, MsgBoxStyle.Exclamation, "Invalid Data")
        Me.txtTimeout.Focus()
      End If

      Return bNeedSave
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      Me.Cursor = Cursors.Default
      ' The generic error covers a failed update, an exception or an unmatched protocol, but never
      ' doubles a validation message already shown.
      If Not bNeedSave And Len(sMsg) = 0 Then
        sMsg = "The timeout could not be changed at this time."
        MsgBox(sMsg, MsgBoxStyle.Exclamation, "Data Error")
      End If
    End Try

  End Function

  Private Sub SetDefaultState()
    Dim bAtDefault As Boolean
    Try
      If Me.m_DefaultVal > 0 Then
        ' This is a plain text comparison, so "060" does not count as the default 60.
        If Me.txtTimeout.Text = Me.m_DefaultVal.ToString Then
          bAtDefault = True
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      Me.cmdDefault.Enabled = Not bAtDefault
    End Try
  End Sub

End Class
