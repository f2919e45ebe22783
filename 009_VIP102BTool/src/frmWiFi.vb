Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Wi-Fi settings dialog for the device with MacNum, opened from the network page (frmNetworkBox).
''' The Wi-Fi connection and, where the device has one, its access point are edited here. Passwords
''' are kept encrypted in the database (DataHelper).
''' </summary>
Friend Class frmWiFi

    ''' <summary>
    ''' Key for every database read and write in LoadData and SaveData. It must be set through
    ''' MacNum before the form loads.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' Set by user edits and by Defaults, and cleared after LoadData and after a committed save.
    ''' While it is False, SaveData returns True without writing anything.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' True while code is filling controls, so FieldChanged events raised by those assignments are
    ''' not counted as user edits.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Whether this device's type and software version have the Wi-Fi access point feature. It
    ''' enables GroupBox2, gates the access point password check, and decides whether SaveData keeps
    ''' the stored access point values.
    ''' </summary>
    Private m_AllowAP As Boolean

    Public Sub New()
        ' InitializeComponent can raise change events while it builds the controls; the flag keeps
        ' them from marking the data as changed.
        m_IgnoreClicks = True
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Private Sub frmWiFi_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray

            ' InitControls must run before LoadData, because FillControls selects combo items by
            ' value and needs the item lists to exist already.
            InitControls()
            LoadData()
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
            Dim Rec As New dbWiFi
            ' Only the controls are filled, nothing is saved. FillControls ignores its own change
            ' events, so the change flag is set here explicitly to make OK write these values.
            modDefaultVIP.InitDefaults(Rec, False)
            FillControls(Rec)
            m_InfoChanged = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim MsgShown As Boolean
            ' SaveData also returns True when nothing changed, so OK closes without writing.
            ' MsgShown stops a second message after a validation message.
            If SaveData(MsgShown) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            ElseIf Not MsgShown Then
                MsgBox("The Wi-Fi Settings could not be saved at this time.", _
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) _
        Handles cboIntfConfig.SelectedIndexChanged, cboWiFiAuth.SelectedIndexChanged, txtWiFiSSID.TextChanged, _
                txtWiFiPasswd.TextChanged, chkAPEnabled.CheckedChanged, txtAPSSID.TextChanged, txtAPPasswd.TextChanged
        Try
            ' Runs for programmatic changes too, so the enabled state always follows the values
            ' shown.
            SetFieldStates()
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function FillControls(ByVal Rec As dbWiFi) As Boolean
        ' The caller's flag is restored in Finally. A call from LoadData therefore leaves it True,
        ' and a call from Defaults leaves it False.
        Dim PrevIgnore As Boolean = m_IgnoreClicks
        Try
            m_IgnoreClicks = True

            ' A stored value that matches no list item falls back to Ethernet and Wi-Fi; likewise,
            ' the authentication falls back to None.
            If Not SelectComboByValue(cboIntfConfig, Rec.IntfConfig) Then SelectComboByValue(cboIntfConfig, CInt(IntfConfigTypes.EthernetWiFi))
            If Not SelectComboByValue(cboWiFiAuth, Rec.WiFiAuth) Then SelectComboByValue(cboWiFiAuth, CInt(WiFiAuthTypes.None))
            txtWiFiSSID.Text = Rec.WiFiSSID
            txtWiFiPasswd.Text = DataHelper.DecryptPasswdFromDB(Rec.WiFiPasswd)

            chkAPEnabled.Checked = Rec.APEnabled
            txtAPSSID.Text = Rec.APSSID
            txtAPPasswd.Text = DataHelper.DecryptPasswdFromDB(Rec.APPasswd)

            ' Called directly because assigning a value equal to the current one raises no change
            ' event.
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
            cboIntfConfig.Items.Clear()
            ' Each item pairs the enum value with its display text; SaveData and SetFieldStates
            ' read the value back through ItemVal.
            cboIntfConfig.Items.Add(New clsItemForList(CInt(IntfConfigTypes.EthernetWiFi), "Ethernet and Wi-Fi"))
            cboIntfConfig.Items.Add(New clsItemForList(CInt(IntfConfigTypes.EthernetOnly), "Ethernet Only"))
            cboIntfConfig.Items.Add(New clsItemForList(CInt(IntfConfigTypes.WiFiOnly), "Wi-Fi Only"))
            cboIntfConfig.SelectedIndex = 0

            cboWiFiAuth.Items.Clear()
            cboWiFiAuth.Items.Add(New clsItemForList(CInt(WiFiAuthTypes.None), "None"))
            cboWiFiAuth.Items.Add(New clsItemForList(CInt(WiFiAuthTypes.WPA_WPA2_Personal), "WPA/WPA2 Personal"))
            cboWiFiAuth.SelectedIndex = 0

            ' MaxLength only caps typing at the maximum; the minimum password length is checked in
            ' SaveData.
            txtWiFiSSID.MaxLength = DeviceConstants.WIFI_SSID_LEN_MAX
            txtAPSSID.MaxLength = DeviceConstants.WIFI_SSID_LEN_MAX
            txtWiFiPasswd.MaxLength = DeviceConstants.WIFI_PASS_LEN_MAX
            txtAPPasswd.MaxLength = DeviceConstants.WIFI_PASS_LEN_MAX
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Friend Function LoadData() As Boolean
        Dim Rec As dbWiFi = Nothing
        Dim BoxItem As dbBox = Nothing
        Dim FeatSet As FeatureSet = Nothing
        Dim RetVal As Boolean = True

        Try
            ' Reset first, so any failed lookup leaves the access point controls disabled.
            m_AllowAP = False

            If Not dbAccess.Boxes_GetItem(BoxItem, m_MacNum) Then
                RetVal = False
            Else
                ' A failed feature read makes the result False but does not stop loading; an empty
                ' FeatureSet for this MAC is used for the check instead.
                If Not dbAccess.Features_GetDeviceSet(FeatSet, m_MacNum, Nothing, False) Then RetVal = False
                If FeatSet Is Nothing Then FeatSet = New FeatureSet(m_MacNum)
                m_AllowAP = DEVINFO(BoxItem.DevType).WiFi_AP.HasFeature(FeatSet, BoxItem.GetVersion())
            End If
            GroupBox2.Enabled = m_AllowAP

            ' A device without a stored record starts from the active defaults, as a copy does.
            If Not dbAccess.WiFi_Exists(m_MacNum) OrElse Not dbAccess.WiFi_GetItem(m_MacNum, Rec) OrElse Rec Is Nothing Then
                Rec = New dbWiFi
                modDefaultVIP.InitDefaults(Rec, True)
                Rec.MacNum = m_MacNum
            End If

            ' On failure the controls keep whatever was filled and the form stays open.
            If Not FillControls(Rec) Then RetVal = False

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Cleared even after an exception, so values loaded into the form never count as
            ' edits.
            m_InfoChanged = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' True when nothing changed or the record was committed. MsgShown tells the caller that a
    ''' message was already shown.
    ''' </summary>
    Friend Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim RetVal As Boolean = False
        Dim SaveOK As Boolean = True
        Dim TrxID As String = ""
        Dim ErrMsg As String = ""
        Dim ErrCtrl As Control = Nothing
        Dim OldRec As dbWiFi = Nothing

        Try
            MsgShown = False

            ' Nothing was edited, so nothing is written and no message is shown.
            If Not m_InfoChanged Then Return True

            ' The record starts from defaults, and the form values then overwrite it; a combo with
            ' no selection keeps its default.
            Dim Rec As New dbWiFi
            modDefaultVIP.InitDefaults(Rec, False)
            Rec.MacNum = m_MacNum

            If cboIntfConfig.SelectedItem IsNot Nothing Then Rec.IntfConfig = CType(cboIntfConfig.SelectedItem, clsItemForList).ItemVal
            If cboWiFiAuth.SelectedItem IsNot Nothing Then Rec.WiFiAuth = CType(cboWiFiAuth.SelectedItem, clsItemForList).ItemVal
            ' SSIDs are trimmed, but passwords are kept as typed, so leading or trailing spaces
            ' count toward their length.
            Rec.WiFiSSID = Trim(txtWiFiSSID.Text)
            Dim WiFiPass As String = txtWiFiPasswd.Text
            Rec.APEnabled = chkAPEnabled.Checked
            Rec.APSSID = Trim(txtAPSSID.Text)
            Dim APPass As String = txtAPPasswd.Text

            ' Ethernet Only skips every Wi-Fi check. Wi-Fi Only needs an SSID. The key length is
            ' checked only when authentication is not None and an SSID is given, so an open
            ' network or an empty SSID passes with any key.
            If Rec.IntfConfig <> CInt(IntfConfigTypes.EthernetOnly) Then
                If Rec.IntfConfig = CInt(IntfConfigTypes.WiFiOnly) AndAlso Rec.WiFiSSID.Length = 0 Then
                    ErrMsg = "A Wi-Fi Network Name is required when the device uses Wi-Fi only."
                    ErrCtrl = txtWiFiSSID
                ElseIf Rec.WiFiAuth <> CInt(WiFiAuthTypes.None) AndAlso Rec.WiFiSSID.Length > 0 AndAlso _
                       (WiFiPass.Length < DeviceConstants.WIFI_PASS_LEN_MIN Or WiFiPass.Length > DeviceConstants.WIFI_PASS_LEN_MAX) Then
                    ErrMsg = String.Format("A Network Key of {0} to {1} characters is required.", DeviceConstants.WIFI_PASS_LEN_MIN, DeviceConstants.WIFI_PASS_LEN_MAX)
                    ErrCtrl = txtWiFiPasswd
                End If
            End If

            ' Checked only if no earlier error exists. An empty access point password is accepted;
            ' a non-empty one must be within the minimum and maximum lengths.
            If ErrMsg = "" AndAlso m_AllowAP AndAlso Rec.APEnabled AndAlso APPass.Length > 0 AndAlso _
               (APPass.Length < DeviceConstants.WIFI_PASS_LEN_MIN Or APPass.Length > DeviceConstants.WIFI_PASS_LEN_MAX) Then
                ErrMsg = String.Format("An Access Point Password of {0} to {1} characters is required.", DeviceConstants.WIFI_PASS_LEN_MIN, DeviceConstants.WIFI_PASS_LEN_MAX)
                ErrCtrl = txtAPPasswd
            End If

            ' Only the first error found is reported, and focus moves to the control that holds
            ' it.
            If ErrMsg <> "" Then
                MsgShown = True
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If ErrCtrl IsNot Nothing Then ErrCtrl.Focus()
                Return False
            End If

            ' Both passwords are encrypted even when empty. The access point password may be
            ' replaced just below by the stored one.
            Rec.WiFiPasswd = DataHelper.EncryptPasswdForDB(WiFiPass)
            Rec.APPasswd = DataHelper.EncryptPasswdForDB(APPass)

            ' A device without an access point keeps the stored access point values.
            If Not m_AllowAP AndAlso dbAccess.WiFi_GetItem(m_MacNum, OldRec) AndAlso OldRec IsNot Nothing Then
                Rec.APEnabled = OldRec.APEnabled
                Rec.APSSID = OldRec.APSSID
                Rec.APPasswd = OldRec.APPasswd
            End If

            Me.Cursor = Cursors.WaitCursor

            ' The Wi-Fi record and the device's update-required flag are written in one
            ' transaction, so either both are kept or both are rolled back.
            If Not dbAccess.Transaction_Begin(TrxID) Then
                SaveOK = False
            Else
                If SaveOK AndAlso Not dbAccess.WiFi_AddEdit(Rec) Then SaveOK = False
                If SaveOK AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then SaveOK = False

                If Not SaveOK Then
                    dbAccess.Transaction_Rollback()
                Else
                    ' The commit result becomes the return value; the main form is updated and the
                    ' change flag cleared only after a successful commit.
                    RetVal = dbAccess.Transaction_Commit()
                    If RetVal Then
                        m_InfoChanged = False
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                    End If
                End If
            End If

        Catch ex As Exception
            RetVal = False
            ' Rolls back the transaction begun here when any step throws; the wait cursor is reset
            ' in Finally either way.
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return RetVal
    End Function

    Private Sub SetFieldStates()
        Try
            ' With no selection, Wi-Fi is treated as in use; the Wi-Fi fields are disabled only
            ' for Ethernet Only.
            Dim UseWiFi As Boolean = True
            If cboIntfConfig.SelectedItem IsNot Nothing Then
                UseWiFi = (CType(cboIntfConfig.SelectedItem, clsItemForList).ItemVal <> CInt(IntfConfigTypes.EthernetOnly))
            End If
            cboWiFiAuth.Enabled = UseWiFi
            txtWiFiSSID.Enabled = UseWiFi
            txtWiFiPasswd.Enabled = UseWiFi

            ' These follow the check box alone. When the device has no access point, GroupBox2
            ' being disabled blocks them anyway.
            txtAPSSID.Enabled = chkAPEnabled.Checked
            txtAPPasswd.Enabled = chkAPEnabled.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
