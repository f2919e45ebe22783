' Edits the DHCP fallback network settings (static IP, subnet mask, gateway and DHCP timeout) of
' the device identified by MacNum. On load, the controls are prepared first and then the stored
' fallback values and the device's current active address are read from the database. Any edit
' sets a changed flag. OK calls SaveData, which first runs VerifyData and then writes the values
' inside a transaction. A separate flag carries back whether the user has already seen a message,
' so the caller shows its generic error only when no other message was shown.
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmDhcpFallback

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitControls must run before LoadData, because LoadData selects the stored mask by value and
    ''' that needs the combo already filled. Failures are only traced and the form still opens.
    ''' </summary>
    Private Sub frmDhcpFallback_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray

            InitControls()
            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Every database read and write keys on this value, so it must be assigned before the form
    ''' loads.
    ''' </summary>
    Public Property MacNum As String

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            ' Closes the modal dialog without saving anything.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCurrent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCurrent.Click
        Try
            ' These values are captured by LoadData only when the box reports a defined active IP,
            ' so this button can blank the fields.
            txtIPAddr.Text = m_ActiveIP
            txtGateway.Text = m_ActiveGW
            modUtility.SelectStrComboByValue(cboNetMask, m_ActiveNM)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDefaults.Click
        Try
            ' The 180-second timeout matches the default set in InitControls. These assignments
            ' fire FieldChanged, so OK will treat the form as changed.
            txtIPAddr.Text = String.Empty
            txtGateway.Text = String.Empty
            cboNetMask.SelectedIndex = -1
            dpTimeout.Duration = 180
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean

        Try
            ' A failed save leaves the dialog open. The generic message appears only when
            ' VerifyData has not already shown a validation error or the duplicate-address prompt.
            If Me.SaveData(MsgShown) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                If Not MsgShown Then
                    MsgBox("The Fallback Settings could not be saved at this time.", _
                           MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Data Error")
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Set by any field edit and cleared in LoadData's Finally and after a successful commit. While
    ''' it is False, SaveData reports success without touching the database.
    ''' </summary>
    Private m_InfoChanged As Boolean

    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) _
                                                                    Handles txtIPAddr.TextChanged, _
                                                                            txtGateway.TextChanged, _
                                                                            cboNetMask.SelectedIndexChanged, _
                                                                            dpTimeout.DurationChanged
        Try
            m_InfoChanged = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub IPBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtIPAddr.KeyPress, txtGateway.KeyPress
        Try
            Dim Ascii As Integer

            ' Allow_IPDigits_Only leaves a zero code for a rejected key, which is then swallowed.
            ' A key that raises an exception is also swallowed.
            Ascii = AscW(e.KeyChar)
            modUtility.Allow_IPDigits_Only(Ascii)
            If Ascii = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub Settings_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) _
                                                             Handles txtGateway.GotFocus, _
                                                                     cboNetMask.GotFocus
        Dim IPStr As String
        Dim oItem As dbSubnet
        Dim SubnetList As List(Of dbSubnet) = Nothing

        ' Auto-fill runs only when no mask is selected and the gateway is blank, so values the
        ' user has entered are never overwritten.
        Try
            'Auto Entry of Subnet Mask and Gateway IP Address Fields
            If cboNetMask.SelectedItem Is Nothing And String.IsNullOrWhiteSpace(Me.txtGateway.Text) Then

                IPStr = Trim(Me.txtIPAddr.Text)
                If modUtility.ValidIPString(IPStr) Then
                    IPStr = modUtility.FixIP(IPStr)

                    'Look for Matching Subnet Entry
                    oItem = dbAccess.Subnets_FindForAddress(IPStr, True, SubnetList)
                    ' A subnet record is applied only if the entered address lies inside that
                    ' record's gateway and mask. The gateway is copied only when it is a defined
                    ' address.
                    If oItem IsNot Nothing AndAlso IPSupport.IsSameSubnet(IPStr, oItem.Gateway, oItem.NetMask) Then
                        modUtility.SelectStrComboByValue(cboNetMask, oItem.NetMask)
                        If DeviceSupport.IsDefinedAddress(oItem.Gateway) Then Me.txtGateway.Text = oItem.Gateway
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Function FillMaskList() As Boolean
        Try
            ' The combo is rebuilt from the full mask list. Each item stores the mask string as
            ' its value, with display text and CIDR alongside. EndUpdate sits in Finally so
            ' painting resumes even after an error.
            FillMaskList = True
            Me.cboNetMask.BeginUpdate()

            Me.cboNetMask.Items.Clear()
            For Each maskDef As NetMaskDef In IPSupport.GetAllNetMasks()
                Me.cboNetMask.Items.Add(New clsItemForStrList(maskDef.NetMask, maskDef.ToString, maskDef.CIDR))
            Next

        Catch ex As Exception
            FillMaskList = False
            Trace.WriteLine(ex.ToString)
        Finally
            Me.cboNetMask.EndUpdate()
        End Try

    End Function

    Private Function GetSelectedNetMask() As String
        ' Returns an empty string when nothing is selected, which ValidSubnetMask then rejects in
        ' VerifyData.
        Dim ID As String = String.Empty
        Dim oItem As clsItemForStrList

        If Me.cboNetMask.SelectedItem IsNot Nothing Then
            oItem = CType(Me.cboNetMask.SelectedItem, clsItemForStrList)
            ID = oItem.ItemVal
        End If

        Return ID

    End Function

    Private Function InitControls() As Boolean
        Try
            InitControls = True

            ' LoadData applies the same 60–1200 second bounds when accepting a stored timeout, so
            ' both places must change together.
            dpTimeout.MinValue = 60 '60 seconds = 1 minute minimum
            dpTimeout.MaxValue = 20 * 60 '1200 seconds = 20 minutes maximum
            dpTimeout.Duration = 180 '180 seconds = 3 minutes default

            ' LoadData copies this colour to the IP label when the stored fallback address
            ' conflicts with another device.
            lblConflicts.ForeColor = modVIPTool.FAIL_COLOR

            If Not FillMaskList() Then InitControls = False

        Catch ex As Exception
            InitControls = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' The device's live network values, offered by the Current button. They stay empty when the
    ''' box has no defined active IP.
    ''' </summary>
    Private m_ActiveIP As String = String.Empty
    Private m_ActiveNM As String = String.Empty
    Private m_ActiveGW As String = String.Empty


    ''' <summary>
    ''' Returns False when the network record is missing or the stored mask is not in the combo
    ''' list. Otherwise it fills the fields with the stored fallback values and flags an address
    ''' conflict.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim ActiveIPAddr As String
        Dim NetInfo As dbNetwork = Nothing

        Try
            LoadData = True
            m_ActiveIP = String.Empty
            m_ActiveNM = String.Empty
            m_ActiveGW = String.Empty
            lblConflicts.Visible = False
            lblIPAddr.ForeColor = SystemColors.ControlText

            ActiveIPAddr = dbAccess.Boxes_GetIPAddress(Me.MacNum)
            If DeviceSupport.IsDefinedAddress(ActiveIPAddr) Then m_ActiveIP = ActiveIPAddr

            If Not dbAccess.Network_GetItem(NetInfo, Me.MacNum) Then
                LoadData = False
            Else
                txtIPAddr.Text = NetInfo.DefaultIP
                txtGateway.Text = NetInfo.DefaultGW
                If Not modUtility.SelectStrComboByValue(cboNetMask, NetInfo.DefaultNM) Then LoadData = False

                ' A stored timeout outside the range is replaced by the default; for example, 30
                ' becomes 180, while 1200 is kept.
                If NetInfo.DHCPTimeout >= 60 And NetInfo.DHCPTimeout <= (20 * 60) Then
                    dpTimeout.Duration = NetInfo.DHCPTimeout
                Else
                    dpTimeout.Duration = 180
                End If

                ' The active mask and gateway are recorded only alongside a defined active IP, so
                ' the Current button never mixes a live mask with a blank address.
                If DeviceSupport.IsDefinedAddress(Me.m_ActiveIP) Then
                    If DeviceSupport.IsDefinedAddress(NetInfo.NetMask) Then m_ActiveNM = NetInfo.NetMask
                    If DeviceSupport.IsDefinedAddress(NetInfo.Gateway) Then m_ActiveGW = NetInfo.Gateway
                End If

                If DeviceSupport.IsDefinedAddress(NetInfo.DefaultIP) Then
                    'Check for a Duplicate IP Address in use by another Device
                    If dbAccess.Devices_IPAddressInUse(NetInfo.DefaultIP, Me.MacNum) Then
                        lblConflicts.Visible = True
                        lblIPAddr.ForeColor = lblConflicts.ForeColor
                    End If
                End If
            End If


        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Assigning the text boxes above fires FieldChanged, so the flag is reset here to mark
            ' the freshly loaded data as unchanged.
            m_InfoChanged = False
        End Try
    End Function

    ''' <summary>
    ''' The result is assigned in Finally, so an exception yields False. The cursor is restored on
    ''' every path.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Success As Boolean
        Dim IsOK As Boolean
        Dim NewAddr As String = ""
        Dim NewNetMask As String = ""
        Dim NewGateway As String = ""
        Dim TransID As String = ""

        Try
            Success = False
            IsOK = True
            MsgShown = False
            If Not m_InfoChanged Then

                Success = True

            ElseIf Not VerifyData(MsgShown) Then

                IsOK = False

            Else

                Me.Cursor = Cursors.WaitCursor
                NewAddr = Trim(txtIPAddr.Text)
                NewNetMask = GetSelectedNetMask()
                NewGateway = Trim(txtGateway.Text)

                ' The timeout control is range-limited by InitControls, so no further check is
                ' needed here.
                Dim DHCPTimeout As Integer = dpTimeout.Duration

                ' Transaction_Begin fills TransID, which the Catch block uses for rollback.
                If Not dbAccess.Transaction_Begin(TransID) Then

                    IsOK = False

                Else
                    'Update IP and Gateway and Mask for Device
                    If IsOK Then
                        If Not dbAccess.Network_UpdateDhcpFallback(Me.MacNum, NewAddr, NewNetMask, NewGateway, DHCPTimeout) Then IsOK = False
                    End If

                    ' The update-required flag is written in the same transaction as the fallback
                    ' values, so both commit or roll back together.
                    If IsOK Then If Not dbAccess.Boxes_SetUpdateRequired(True, Me.MacNum) Then IsOK = False

                    If Not IsOK Then

                        dbAccess.Transaction_Rollback()

                    Else

                        Success = dbAccess.Transaction_Commit()
                        If Success Then
                            m_InfoChanged = False
                            ' The main form is updated only after a successful commit, so it never
                            ' shows uncommitted state.
                            frmMaine.DefInstance.SetUpdateRequired(True, Me.MacNum)
                            frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            IsOK = False
            dbAccess.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            SaveData = Success
        End Try

    End Function

    ''' <summary>
    ''' All three fields blank is accepted and clears the fallback. Otherwise the checks run in
    ''' order and stop at the first error: IP address, local PC address, mask, gateway, then the
    ''' whole configuration. Normalised addresses are written back to the boxes.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim IsOK As Boolean
        Dim ErrMsg As String
        Dim NewAddr As String = ""
        Dim NewNetMask As String = ""
        Dim NewGateway As String = ""
        Dim FieldStr As String
        Dim errCtrl As Control = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor
            IsOK = False
            MsgShown = False
            ErrMsg = ""

            ' This branch leaves ErrMsg empty and NewAddr blank, so the code below returns True
            ' without the duplicate check.
            If String.IsNullOrWhiteSpace(txtIPAddr.Text) And String.IsNullOrWhiteSpace(txtGateway.Text) And cboNetMask.SelectedItem Is Nothing Then
                Me.txtIPAddr.Text = ""
                Me.txtGateway.Text = ""
            Else

                If ErrMsg = "" Then
                    FieldStr = Trim(Me.txtIPAddr.Text)
                    If modUtility.ValidIPString(FieldStr) Then
                        NewAddr = modUtility.FixIP(FieldStr)
                        txtIPAddr.Text = NewAddr
                    Else
                        ErrMsg = "A valid IP Address is required."
                        errCtrl = txtIPAddr
                    End If
                End If

                'Confirm that entered address does not match IP Address of Current PC
                If ErrMsg = "" Then
                    Dim LocalIP As Net.IPAddress
                    LocalIP = clsNetInterface.GetLocalIPAddress()
                    ' NewAddr has been normalised by FixIP, so it is compared against the local
                    ' address in its standard text form.
                    If NewAddr = LocalIP.ToString Then
                        ErrMsg = "The entered IP Address cannot match the address of this PC."
                        errCtrl = txtIPAddr
                    End If
                End If


                'Validate Subnet
                If ErrMsg = "" Then
                    FieldStr = GetSelectedNetMask()
                    If modUtility.ValidSubnetMask(FieldStr) Then
                        NewNetMask = modUtility.FixIP(FieldStr)
                    Else
                        ' No control is recorded for this error, so focus does not move.
                        ErrMsg = "A valid Subnet Mask is required."
                    End If
                End If

                'Validate Gateway
                If ErrMsg = "" Then
                    FieldStr = Trim(txtGateway.Text)
                    ' The gateway is optional; a blank one is saved as an empty string.
                    If String.IsNullOrWhiteSpace(FieldStr) Then
                        NewGateway = ""
                        Me.txtGateway.Text = ""
                    ElseIf modUtility.ValidIPString(FieldStr) Then
                        NewGateway = modUtility.FixIP(FieldStr)
                        Me.txtGateway.Text = NewGateway
                    Else
                        ErrMsg = "The Gateway IP Address that was entered is invalid."
                        errCtrl = txtGateway
                    End If
                End If

                'Confirm that New Values are Valid for Network
                If ErrMsg = "" Then
                    Dim TestMsg As String = String.Empty
                    ' The configuration message is shown to the user verbatim as the error.
                    If Not IPSupport.ValidNetworkConfig(NewAddr, NewNetMask, NewGateway, TestMsg) Then
                        ErrMsg = TestMsg
                    End If
                End If
            End If

            If Not String.IsNullOrWhiteSpace(ErrMsg) Then
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(ErrMsg, _
                       MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _
                       "Invalid Data")
                ' Focus moves only to an enabled control, because Focus on a disabled control has
                ' no effect.
                If errCtrl IsNot Nothing AndAlso errCtrl.Enabled Then errCtrl.Focus()

            Else
                'ErrMsg = "" - No errors found in data that is entered
                If String.IsNullOrWhiteSpace(NewAddr) Then
                    IsOK = True
                Else
                    If Not dbAccess.Devices_IPAddressInUse(NewAddr, Me.MacNum) Then
                        IsOK = True
                    Else
                        Me.Cursor = Cursors.Default
                        ErrMsg = "The entered IP address may be in use by another device on the network.  Do you want to continue to use this address?"
                        ' The prompt defaults to No. On No, MsgShown stops cmdOK from showing a
                        ' second message; on Yes, the address is accepted despite the possible
                        ' conflict.
                        If (MsgBox(ErrMsg, _
                                   MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
                                   "Possible Duplicate Address") = MsgBoxResult.Yes) Then
                            IsOK = True
                        Else
                            MsgShown = True
                            IsOK = False
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' An exception leaves IsOK False and MsgShown unchanged, so the caller shows its
            ' generic failure message.
            Me.Cursor = Cursors.Default
            VerifyData = IsOK
        End Try

    End Function

End Class
