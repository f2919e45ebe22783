Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' VLAN settings dialog for the device with MacNum, opened from the network page (frmNetworkBox).
''' Only one way of getting the VLAN ID can be chosen: a static ID, DHCP or LLDP. Ways the device
''' does not support are disabled. OK saves to the VLAN table and flags the device for update.
''' </summary>
Friend Class frmVLAN

    Private m_MacNum As String = ""
    ''' <summary>
    ''' Set by FieldChanged and cmdDefaults_Click, and cleared at the end of LoadData and after a
    ''' commit. While it is False, SaveData returns True without writing anything.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While True, control events raised by the code itself (designer setup, filling from a record)
    ''' still update the field states but do not count as user changes.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' DHCP assignment only works while the device itself takes its address by DHCP.
    ''' </summary>
    Private m_NetDHCP As Boolean

    Public Sub New()
        ' InitializeComponent can raise CheckedChanged and TextChanged through FieldChanged. The
        ' flag keeps those events from marking the form changed.
        m_IgnoreClicks = True
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Private Sub frmVLAN_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' InitControls sets cboAppType.SelectedIndex, and FillControls sets radio buttons and
            ' text, which both raise FieldChanged. The flag keeps the load from counting as an
            ' edit.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray

            InitControls()
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Reset in Finally, even when loading throws, so that later user edits are tracked.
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
            ' Setting DialogResult closes the modal form; nothing is written.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' m_IgnoreClicks is off here, so the defaults mark the form changed and OK saves them.
            FillControls(Nothing)
            ' Set explicitly because FillControls suppresses change tracking while it fills the
            ' controls.
            m_InfoChanged = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim MsgShown As Boolean
            ' SaveData also returns True when nothing changed, so OK closes the form in that case
            ' as well.
            If SaveData(MsgShown) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            ElseIf Not MsgShown Then
                MsgBox("The VLAN Settings could not be saved at this time.", _
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) _
        Handles rbDisabled.CheckedChanged, rbStatic.CheckedChanged, rbDHCP.CheckedChanged, rbLLDP.CheckedChanged, _
                txtStaticID.TextChanged, cboAppType.SelectedIndexChanged, txtLLDPTimeout.TextChanged
        Try
            ' Runs on every event, including those raised while filling, so the enabled inputs
            ' always follow the checked radio button.
            SetFieldStates()
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub NumBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStaticID.KeyPress, txtLLDPTimeout.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            modUtility.Allow_Digits_Only(KeyAscii)
            ' A KeyAscii of 0 after the check means the key is rejected. Handled keeps the
            ' character out of the box.
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On an error the key is dropped rather than let through.
            e.Handled = True
        End Try
    End Sub

    Private Function FillControls(ByVal Rec As dbVLAN) As Boolean
        ' Keeps the caller's flag: Load calls this with the flag already True, and cmdDefaults
        ' calls it with the flag False. Each caller gets its own state back in Finally.
        Dim PrevIgnore As Boolean = m_IgnoreClicks
        Try
            m_IgnoreClicks = True

            ' Nothing means defaults. A fresh record filled by InitDefaults serves both the
            ' Defaults button and a device with no stored row.
            If Rec Is Nothing Then
                Rec = New dbVLAN()
                modDefaultVIP.InitDefaults(Rec)
            End If

            ' The stored record may carry more than one method; the static ID wins, then DHCP,
            ' then LLDP, the order the device uses.
            If Rec.StaticID > 0 Then
                rbStatic.Checked = True
            ElseIf Rec.VlanDHCP Then
                rbDHCP.Checked = True
            ElseIf Rec.VlanLLDP Then
                rbLLDP.Checked = True
            Else
                rbDisabled.Checked = True
            End If

            ' A zero or negative static ID shows as an empty box. For example, StaticID 0 gives ""
            ' while DHCP, LLDP or Disabled is checked.
            txtStaticID.Text = If(Rec.StaticID > 0, CStr(Rec.StaticID), "")
            ' When the stored app type matches neither combo item, the default app type is
            ' selected instead.
            If Not SelectComboByValue(cboAppType, Rec.VlanAppType) Then
                SelectComboByValue(cboAppType, CInt(DefaultConstants.DEF_VLAN_APP_TYPE))
            End If
            txtLLDPTimeout.Text = CStr(Rec.LLDPTimeout)

            ' Checking a radio button that is already checked raises no CheckedChanged, so the
            ' field states are set here explicitly.
            SetFieldStates()
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_IgnoreClicks = PrevIgnore
        End Try
    End Function

    Private Function InitControls() As Boolean
        Try
            cboAppType.Items.Clear()
            ' Each item carries its enum value. SelectComboByValue matches against that value, and
            ' SaveData reads it back through ItemVal.
            cboAppType.Items.Add(New clsItemForList(CInt(VlanAppTypes.Voice), "Voice"))
            cboAppType.Items.Add(New clsItemForList(CInt(VlanAppTypes.VoiceSignal), "Voice Signaling"))
            cboAppType.SelectedIndex = 0

            ' MaxLength is the digit count of the largest allowed value; a maximum of 4094 would
            ' allow 4 characters. Values such as 9999 still fit, so SaveData checks the range
            ' again.
            txtStaticID.MaxLength = CStr(DeviceConstants.VLAN_ID_MAX).Length
            txtLLDPTimeout.MaxLength = CStr(DeviceConstants.VLAN_LLDP_TIMEOUT_MAX).Length
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Friend Function LoadData() As Boolean
        Dim Rec As dbVLAN = Nothing
        Dim BoxItem As dbBox = Nothing
        Dim NetItem As dbNetwork = Nothing
        Dim FeatSet As FeatureSet = Nothing
        Dim VersObj As Version
        Dim RetVal As Boolean = True

        Try
            ' Reset before the lookup, so a device without a network row leaves DHCP assignment
            ' unavailable.
            m_NetDHCP = False

            ' The methods the device does not support stay disabled.
            If Not dbAccess.Boxes_GetItem(BoxItem, m_MacNum) Then
                ' Without a device record, only Disabled can be chosen. LoadData reports failure,
                ' but the form is still filled.
                RetVal = False
                rbStatic.Enabled = False
                rbDHCP.Enabled = False
                rbLLDP.Enabled = False
            Else
                VersObj = BoxItem.GetVersion()
                ' A failed feature read still goes on, with an empty FeatureSet for the MAC, so
                ' the HasFeature checks below always get a set.
                If Not dbAccess.Features_GetDeviceSet(FeatSet, m_MacNum, Nothing, False) Then RetVal = False
                If FeatSet Is Nothing Then FeatSet = New FeatureSet(m_MacNum)

                If dbAccess.Network_GetItem(NetItem, m_MacNum) AndAlso NetItem IsNot Nothing Then
                    m_NetDHCP = NetItem.EditDHCP
                End If

                rbStatic.Enabled = DEVINFO(BoxItem.DevType).VLAN_Static.HasFeature(FeatSet, VersObj)
                ' DHCP assignment needs both the feature and the device itself taking its address
                ' by DHCP.
                rbDHCP.Enabled = DEVINFO(BoxItem.DevType).VLAN_DHCP.HasFeature(FeatSet, VersObj) And m_NetDHCP
                rbLLDP.Enabled = DEVINFO(BoxItem.DevType).VLAN_LLDP.HasFeature(FeatSet, VersObj)
            End If

            If Not dbAccess.VLAN_GetItem(m_MacNum, Rec) Then
                ' No stored row: defaults are shown and nothing is written until OK.
                Rec = Nothing
            End If

            ' A failed fill makes LoadData return False, but the form stays open with whatever was
            ' set.
            If Not FillControls(Rec) Then RetVal = False

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Cleared in Finally, so a load, even a failed one, leaves nothing to save until the
            ' user edits.
            m_InfoChanged = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' True when nothing changed or the record was committed. MsgShown tells the caller that a
    ''' message was already shown, so no generic one follows.
    ''' </summary>
    Friend Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim RetVal As Boolean = False
        Dim SaveOK As Boolean = True
        Dim TrxID As String = ""
        Dim ErrMsg As String = ""
        Dim ErrCtrl As Control = Nothing
        Dim TmpVal As Integer

        Try
            MsgShown = False

            ' Unchanged forms report success, so OK closes without touching the database.
            If Not m_InfoChanged Then Return True

            ' Built from defaults rather than from the loaded row. Only the chosen method is set
            ' on top of the defaults, and with Disabled checked none of the three is set.
            Dim Rec As New dbVLAN
            modDefaultVIP.InitDefaults(Rec)
            Rec.MacNum = m_MacNum

            If cboAppType.SelectedItem IsNot Nothing Then
                Rec.VlanAppType = CType(cboAppType.SelectedItem, clsItemForList).ItemVal
            End If

            If rbStatic.Checked Then
                ' The text is trimmed before parsing. For example, " 100 " becomes 100 and is
                ' stored if it lies within the ID range; an empty or out-of-range entry gives an
                ' error and moves focus to the box.
                If Integer.TryParse(Trim(txtStaticID.Text), TmpVal) AndAlso _
                   TmpVal >= DeviceConstants.VLAN_ID_MIN AndAlso TmpVal <= DeviceConstants.VLAN_ID_MAX Then
                    Rec.StaticID = TmpVal
                Else
                    ErrMsg = String.Format("A VLAN ID between {0} and {1} is required.", DeviceConstants.VLAN_ID_MIN, DeviceConstants.VLAN_ID_MAX)
                    ErrCtrl = txtStaticID
                End If
            ElseIf rbDHCP.Checked Then
                Rec.VlanDHCP = True
            ElseIf rbLLDP.Checked Then
                Rec.VlanLLDP = True
            End If

            ' The LLDP timeout is kept even when LLDP is not chosen, but it must be valid when it is.
            If ErrMsg = "" Then
                ' Skipped when the static ID already failed, so only one message is shown. An
                ' invalid timeout with LLDP not chosen is not an error, and the record keeps the
                ' default timeout from InitDefaults.
                If Integer.TryParse(Trim(txtLLDPTimeout.Text), TmpVal) AndAlso _
                   TmpVal >= DeviceConstants.VLAN_LLDP_TIMEOUT_MIN AndAlso TmpVal <= DeviceConstants.VLAN_LLDP_TIMEOUT_MAX Then
                    Rec.LLDPTimeout = TmpVal
                ElseIf rbLLDP.Checked Then
                    ErrMsg = String.Format("An LLDP Timeout between {0} and {1} seconds is required.", DeviceConstants.VLAN_LLDP_TIMEOUT_MIN, DeviceConstants.VLAN_LLDP_TIMEOUT_MAX)
                    ErrCtrl = txtLLDPTimeout
                End If
            End If

            If ErrMsg <> "" Then
                ' MsgShown stops cmdOK_Click from adding its generic message on top of this one.
                MsgShown = True
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If ErrCtrl IsNot Nothing Then ErrCtrl.Focus()
                Return False
            End If

            Me.Cursor = Cursors.WaitCursor

            ' The VLAN row and the device's update flag are written in one transaction, so a
            ' failure of either rolls back both.
            If Not dbAccess.Transaction_Begin(TrxID) Then
                SaveOK = False
            Else
                If SaveOK AndAlso Not dbAccess.VLAN_AddEdit(Rec) Then SaveOK = False
                If SaveOK AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then SaveOK = False

                If Not SaveOK Then
                    dbAccess.Transaction_Rollback()
                Else
                    ' RetVal becomes True only on a successful commit; the rollback path leaves it
                    ' False.
                    RetVal = dbAccess.Transaction_Commit()
                    If RetVal Then
                        m_InfoChanged = False
                        ' The main form is told only after the commit, so its display matches the
                        ' database.
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                    End If
                End If
            End If

        Catch ex As Exception
            RetVal = False
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return RetVal
    End Function

    Private Sub SetFieldStates()
        Try
            ' The static ID is editable only for a static ID, and the app type and timeout only
            ' for LLDP. Disabled boxes keep their text, which SaveData still reads.
            txtStaticID.Enabled = rbStatic.Checked
            lblAppType.Enabled = rbLLDP.Checked
            cboAppType.Enabled = rbLLDP.Checked
            lblLLDPTimeout.Enabled = rbLLDP.Checked
            txtLLDPTimeout.Enabled = rbLLDP.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
