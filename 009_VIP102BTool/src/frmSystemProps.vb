Option Explicit On

Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Nortavio.Common

Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo

Partial Friend Class frmSystemProps

#Region "Private Constants"
    Private Const ALLOW_EMERG_GROUP As Boolean = False     'Allow access emergency group
    Private Const ALLOW_SIGN_GROUP As Boolean = False      'Allow access signalling group
    Private Const ALLOW_LCD_TIME_FORMAT As Boolean = False  'Prototype, this field is never visible in GUI - for now

#End Region

#Region "Private Variables"

    Private m_MacNum As String
    Private m_DevType As Integer
    Private m_HasIOCode As Boolean
    ''' <summary>
    ''' Starts at None until a different type is assigned.
    ''' </summary>
    Private m_PropType As PropTypes = PropTypes.None
    Private m_GroupBoxTop As Integer

    Private m_Scaler As New GuiScaler
    Private m_AppServerAddr As String = ""

    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Dim at class level is Private, like the fields above.
    ''' </summary>
    Dim m_IgnoreClicks As Boolean
    Private m_VersObj As System.Version
    Private m_FeatSet As FeatureSet
    ''' <summary>
    ''' Codecs the device offers; the codec row is shown only when there is a choice.
    ''' </summary>
    Private m_CodecList As New List(Of Codecs)

#End Region

    ''' <summary>
    ''' Because this constructor replaces the default one, it must call InitializeComponent itself,
    ''' or none of the designer controls are created.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs on every DPI or font rescale. The scaler must learn the new factor before
    ''' SetupButtonImages picks small or large images.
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

    Private Sub frmSystemProps_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            m_IgnoreClicks = True
            ' All four group boxes share one place in the designer. Its top is kept so the box
            ' shown for the device, and the buttons under it, can be placed from it.
            m_GroupBoxTop = GroupBoxHybrid.Top
            Call SetChangedState(False)
            Call InitializeControls()
            ' LoadData saves m_IgnoreClicks and puts it back afterwards, so it stays True until
            ' this Finally clears it.
            Call LoadData(True)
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

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            Call ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Reloads only the stored values. The device type and features from the first load
            ' are kept.
            Call LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the controls with the defaults of the device's property type but saves nothing. The
    ''' I/O access code and description are not settings with a default, so they stay as shown.
    ''' Only controls whose value actually changes mark the form dirty.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            Dim HybridRec As VoipDataAccess.DataItems.dbHybridProps = Nothing
            Dim AdminRec As VoipDataAccess.DataItems.dbAdminProps = Nothing
            Dim RCARec As VoipDataAccess.DataItems.dbRCAProps = Nothing
            Dim GatewayRec As VoipDataAccess.DataItems.dbClockGateway = Nothing
            Select Case m_PropType
                Case PropTypes.Hybrid, PropTypes.RCA
                    HybridRec = New VoipDataAccess.DataItems.dbHybridProps
                    Call InitDefaults(HybridRec, m_DevType)
                    HybridRec.MacNum = m_MacNum
                    If m_PropType = PropTypes.RCA Then
                        RCARec = New VoipDataAccess.DataItems.dbRCAProps
                        Call InitDefaults(RCARec)
                        RCARec.MacNum = m_MacNum
                    End If
                Case PropTypes.Admin
                    AdminRec = New VoipDataAccess.DataItems.dbAdminProps
                    Call InitDefaults(AdminRec)
                    AdminRec.MacNum = m_MacNum
                Case PropTypes.ClockGW
                    GatewayRec = New VoipDataAccess.DataItems.dbClockGateway
                    Call InitDefaults(GatewayRec)
                    GatewayRec.MacNum = m_MacNum
            End Select
            Call LoadValues(HybridRec, AdminRec, RCARec, GatewayRec, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The day and night times are kept in their own table; the dialog saves them itself and
    ''' flags the device for update.
    ''' </summary>
    Private Sub cmdDayNight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDayNight.Click
        Try
            Dim DayNight As New frmDayNight
            DayNight.MacNum = m_MacNum
            DayNight.ShowDialog()
            DayNight.Dispose()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The email settings go out with the clock/gateway file; the dialog saves them itself.
    ''' </summary>
    Private Sub cmdEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEmail.Click
        Try
            Dim Email As New frmEmail
            Email.MacNum = m_MacNum
            Email.ShowDialog()
            Email.Dispose()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checkboxes that enable other controls. The dependent states are recomputed by
    ''' LoadValues after a bulk load, so here only user edits are handled.
    ''' </summary>
    Private Sub StateItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDigitalCorrect.CheckedChanged, chkRcaDigitalCorrect.CheckedChanged, chkEmergXferPage.CheckedChanged, chkEmergXferTimeout.CheckedChanged, chkPresenceEnable.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
                Call SetDependentStates()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' One handler marks the form dirty for every control that has no side effects.
    ''' </summary>
    Private Sub Item_DataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccessDialCode.TextChanged, txtDirectCtrlSense.TextChanged, txtSilencePeriod.TextChanged, cboEmergLevel.SelectedIndexChanged, cboEmergRelayLevel.SelectedIndexChanged, cboCodecHybrid.SelectedIndexChanged, cboSignGroup.SelectedIndexChanged, cboEmergXferGroup.SelectedIndexChanged, chkDetectCardFaults.CheckedChanged, chkConfirmationTone.CheckedChanged, chkOWPreAnnounce.CheckedChanged, chkSwitchFailNotify.CheckedChanged, chkMicVOX.CheckedChanged, dpQueueTimeout.DurationChanged, dpRingbackTimeout.DurationChanged, dpDigitalInterval.DurationChanged, dpEmergXferTimeout.DurationChanged, txtAdminIOCode.TextChanged, txtAdminIODesc.TextChanged, dpRingbackAdmin.DurationChanged, cboCodecAdmin.SelectedIndexChanged, txtRcaAttack.TextChanged, txtRcaRelease.TextChanged, dpRcaDigitalInterval.DurationChanged, txtHFGainToSpkr.TextChanged, txtHFGainFromSpkr.TextChanged, txtHFGainPrivacy.TextChanged, txtHFGainPreAnn.TextChanged, txtHFGainConf.TextChanged, txtOWGainToSpkr.TextChanged, txtOWGainPreAnn.TextChanged, txtClockIOCode.TextChanged, txtClockIODesc.TextChanged, txtLCDTimeout.TextChanged, cboLCDTimeFormat.SelectedIndexChanged, txtPresenceInterval.TextChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub NumBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAccessDialCode.KeyPress, txtDirectCtrlSense.KeyPress, txtSilencePeriod.KeyPress, txtAdminIOCode.KeyPress, txtRcaAttack.KeyPress, txtRcaRelease.KeyPress, txtClockIOCode.KeyPress, txtLCDTimeout.KeyPress, txtPresenceInterval.KeyPress
        Try
            ' The helper clears KeyAscii to zero to reject a key. Pasted text is checked again in
            ' VerifyData.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Function ApplyChanges() As Boolean
        Dim Saved As Boolean
        Dim MsgShown As Boolean
        Try
            Saved = SaveData(True, MsgShown)
            ' VerifyData shows its own message and sets MsgShown, so this one covers only
            ' database or transaction failures.
            If Saved = False And MsgShown = False Then
                MsgBox("Modified settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Saved
    End Function

    ''' <summary>
    ''' Fills a codec chooser with the codecs the device offers. Codecs without a description are
    ''' left out.
    ''' </summary>
    Private Function FillCodecList(ByVal cboCodec As System.Windows.Forms.ComboBox) As Boolean
        Try
            FillCodecList = True
            cboCodec.BeginUpdate()
            cboCodec.Items.Clear()
            For Each CodecVal As Codecs In m_CodecList
                Dim Description As String = DeviceInfo.GetCodecDesc(CodecVal)
                If Not String.IsNullOrWhiteSpace(Description) Then
                    cboCodec.Items.Add(New clsItemForList(CodecVal, Description))
                End If
            Next
            If cboCodec.Items.Count > 0 Then cboCodec.SelectedIndex = 0
        Catch ex As Exception
            FillCodecList = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboCodec.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Fills a page group chooser: "None" first, then every group ID once. A stored group that
    ''' is no longer in the list is added by SelectGroup when it is shown.
    ''' </summary>
    Private Function FillGroupList(ByVal cboGroup As System.Windows.Forms.ComboBox, ByVal GroupRecs As List(Of VoipDataAccess.DataItems.dbGroup)) As Boolean
        Try
            FillGroupList = True
            cboGroup.BeginUpdate()
            cboGroup.Items.Clear()
            cboGroup.Items.Add(New clsItemForStrList("", "None"))
            Dim SeenGroups As New HashSet(Of String)
            If GroupRecs IsNot Nothing Then
                For Each GroupRec As VoipDataAccess.DataItems.dbGroup In GroupRecs
                    If Not String.IsNullOrEmpty(GroupRec.GroupID) AndAlso SeenGroups.Add(GroupRec.GroupID) Then
                        If String.IsNullOrWhiteSpace(GroupRec.GroupName) Then
                            cboGroup.Items.Add(New clsItemForStrList(GroupRec.GroupID, GroupRec.GroupID))
                        Else
                            cboGroup.Items.Add(New clsItemForStrList(GroupRec.GroupID, GroupRec.GroupID & " - " & GroupRec.GroupName))
                        End If
                    End If
                Next
            End If
            cboGroup.SelectedIndex = 0
        Catch ex As Exception
            FillGroupList = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboGroup.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' With a single codec there is nothing to choose, so the chooser is hidden and the stored
    ''' codec is kept.
    ''' </summary>
    Private Function CodecChoiceShown(ByVal cboCodec As System.Windows.Forms.ComboBox) As Boolean
        Return (cboCodec.Items.Count > 1)
    End Function

    Private Function GetGroupValue(ByVal cboGroup As System.Windows.Forms.ComboBox) As String
        If cboGroup.SelectedItem Is Nothing Then Return ""
        Return CType(cboGroup.SelectedItem, clsItemForStrList).ItemVal
    End Function

    Private Function SelectGroup(ByVal cboGroup As System.Windows.Forms.ComboBox, ByVal GroupID As String) As Boolean
        If SelectStrComboByValue(cboGroup, GroupID) Then Return True
        ' A group that no longer exists stays selectable, so loading and saving keep it.
        cboGroup.Items.Add(New clsItemForStrList(GroupID, GroupID))
        Return SelectStrComboByValue(cboGroup, GroupID)
    End Function

    Private Function InitializeControls() As Boolean
        InitializeControls = True
        Try
            ' Dial codes are blank or exactly CURRENT_CODE_LENGTH digits; VerifyData checks that.
            txtAccessDialCode.MaxLength = CURRENT_CODE_LENGTH
            txtAdminIOCode.MaxLength = CURRENT_CODE_LENGTH
            txtClockIOCode.MaxLength = CURRENT_CODE_LENGTH
            txtDirectCtrlSense.MaxLength = 5
            txtSilencePeriod.MaxLength = 5
            txtRcaAttack.MaxLength = 5
            txtRcaRelease.MaxLength = 5
            txtLCDTimeout.MaxLength = 4
            txtPresenceInterval.MaxLength = 4
            For Each GainBox As System.Windows.Forms.TextBox In New System.Windows.Forms.TextBox() {txtHFGainToSpkr, txtHFGainFromSpkr, txtHFGainPrivacy, txtHFGainPreAnn, txtHFGainConf, txtOWGainToSpkr, txtOWGainPreAnn}
                GainBox.MaxLength = 4
            Next

            ' The pickers keep the designer's ceiling; the clock intervals start at one second,
            ' as the clock gateway's intervals do.
            dpDigitalInterval.MinValue = 1
            dpRcaDigitalInterval.MinValue = 1
            For Each Picker As DurationPicker In New DurationPicker() {dpQueueTimeout, dpRingbackTimeout, dpDigitalInterval, dpEmergXferTimeout, dpRingbackAdmin, dpRcaDigitalInterval}
                Picker.SetAllToolTips(ToolTip1, "Max value is " & Picker.MaxDurationString)
            Next

            ' The page groups can be seen but not changed while access to them is not allowed.
            lblEmergXferGroup.Visible = ALLOW_EMERG_GROUP
            cboEmergXferGroup.Visible = ALLOW_EMERG_GROUP
            cboSignGroup.Enabled = ALLOW_SIGN_GROUP
            lblLCDTimeFormat.Visible = ALLOW_LCD_TIME_FORMAT
            cboLCDTimeFormat.Visible = ALLOW_LCD_TIME_FORMAT
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        End Try

        Try
            cboEmergLevel.BeginUpdate()
            cboEmergRelayLevel.BeginUpdate()
            cboEmergLevel.Items.Clear()
            cboEmergRelayLevel.Items.Clear()
            ' Priorities are added as integers 0 to 99, so each list index equals its priority.
            For Level As Integer = 0 To 99
                cboEmergLevel.Items.Add(Level)
                cboEmergRelayLevel.Items.Add(Level)
            Next
            cboEmergLevel.SelectedIndex = 0
            cboEmergRelayLevel.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboEmergLevel.EndUpdate()
            cboEmergRelayLevel.EndUpdate()
        End Try

        Try
            cboLCDTimeFormat.BeginUpdate()
            cboLCDTimeFormat.Items.Clear()
            cboLCDTimeFormat.Items.Add(New clsItemForList(LCDTimeFormats.AMPM, "12 Hour ( AM / PM )"))
            cboLCDTimeFormat.Items.Add(New clsItemForList(LCDTimeFormats.Hour24, "24 Hour"))
            cboLCDTimeFormat.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboLCDTimeFormat.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' InitForDevice True also rereads the device record and features and picks the group box
    ''' for the device's property type. False reloads only the stored values. Returns False on any
    ''' read failure, but the controls still get defaults.
    ''' </summary>
    Public Function LoadData(ByVal InitForDevice As Boolean) As Boolean
        Dim PrevIgnoreClicks As Boolean
        Try
            LoadData = True
            PrevIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            If InitForDevice Then
                Dim BoxRec As VoipDataAccess.DataItems.dbBox = Nothing
                Dim ValidDevice As Boolean = False
                Try
                    ' Every device-derived value is reset first, so a failed read hides the page
                    ' instead of keeping the last device's layout.
                    m_DevType = -1
                    m_VersObj = Nothing
                    m_FeatSet = Nothing
                    m_PropType = PropTypes.None
                    m_HasIOCode = False
                    m_CodecList = New List(Of Codecs)

                    If dbAccess.Boxes_GetItem(BoxRec, m_MacNum) = False Then
                        LoadData = False
                    ElseIf DEVINFO.IsValidDevice(BoxRec.DevType) = False Then
                        LoadData = False
                    Else
                        m_DevType = BoxRec.DevType
                        m_VersObj = BoxRec.GetVersion
                        m_PropType = DEVINFO(m_DevType).PropType
                        m_HasIOCode = DEVINFO(m_DevType).IODialCode.HasFeature(m_VersObj)
                        Dim ListOfTypes As New List(Of FeatureTypes) From {FeatureTypes.Codecs_G722, FeatureTypes.Codecs_G711_G722}
                        If dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, ListOfTypes, False) = False Then
                            LoadData = False
                        Else
                            m_CodecList = DEVINFO(m_DevType).GetSupportedCodecs(m_FeatSet, m_VersObj)
                            ValidDevice = True
                        End If
                    End If

                    If ValidDevice And m_PropType = PropTypes.Hybrid Then
                        Dim GroupRecs As List(Of VoipDataAccess.DataItems.dbGroup) = Nothing
                        If dbAccess.Groups_GetAllDistinct(GroupRecs) = False Then LoadData = False
                        Call FillGroupList(cboSignGroup, GroupRecs)
                        Call FillGroupList(cboEmergXferGroup, GroupRecs)
                    End If
                Catch
                    LoadData = False
                Finally
                    ' Runs even after a failed read, so the layout always matches the reset values.
                    Call FillCodecList(cboCodecHybrid)
                    Call FillCodecList(cboCodecAdmin)
                    Call SetMainControlStates(ValidDevice)
                End Try
            End If

            Dim HybridRec As VoipDataAccess.DataItems.dbHybridProps = Nothing
            Dim AdminRec As VoipDataAccess.DataItems.dbAdminProps = Nothing
            Dim RCARec As VoipDataAccess.DataItems.dbRCAProps = Nothing
            Dim GatewayRec As VoipDataAccess.DataItems.dbClockGateway = Nothing
            Dim IOCodeRec As VoipDataAccess.DataItems.dbCodeMisc = Nothing
            ' A missing record is not fatal. Defaults are shown and can be saved as a new record,
            ' but LoadData reports False.
            If GetStoredRecs(HybridRec, AdminRec, RCARec, GatewayRec, IOCodeRec) = False Then LoadData = False
            ' The server address is set on the network tab; it only decides whether the hint
            ' next to the overhead page transfer is shown.
            If HybridRec Is Nothing Then
                m_AppServerAddr = ""
            Else
                m_AppServerAddr = HybridRec.AppServerAddr
            End If
            If Me.LoadValues(HybridRec, AdminRec, RCARec, GatewayRec, IOCodeRec) = False Then LoadData = False
        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Loading always leaves the form clean, whether it succeeded or not.
            Call SetChangedState(False)
            m_IgnoreClicks = PrevIgnoreClicks
        End Try
    End Function

    ''' <summary>
    ''' Reads the records the device's property type uses; the others stay Nothing. A record that
    ''' is not stored is replaced by defaults and the result is False.
    ''' </summary>
    Private Function GetStoredRecs(ByRef HybridRec As VoipDataAccess.DataItems.dbHybridProps,
                                   ByRef AdminRec As VoipDataAccess.DataItems.dbAdminProps,
                                   ByRef RCARec As VoipDataAccess.DataItems.dbRCAProps,
                                   ByRef GatewayRec As VoipDataAccess.DataItems.dbClockGateway,
                                   ByRef IOCodeRec As VoipDataAccess.DataItems.dbCodeMisc) As Boolean
        Dim AllRead As Boolean = True
        HybridRec = Nothing
        AdminRec = Nothing
        RCARec = Nothing
        GatewayRec = Nothing
        IOCodeRec = Nothing

        ' Hybrid and RCA devices share the hybrid record; the RCA keeps its gains apart.
        If m_PropType = PropTypes.Hybrid Or m_PropType = PropTypes.RCA Then
            If dbAccess.HybridProps_GetItem(m_MacNum, HybridRec) = False OrElse HybridRec Is Nothing Then
                AllRead = False
                HybridRec = New VoipDataAccess.DataItems.dbHybridProps
                Call InitDefaults(HybridRec, m_DevType)
                HybridRec.MacNum = m_MacNum
            End If
        End If
        If m_PropType = PropTypes.RCA Then
            If dbAccess.RCAProps_GetItem(m_MacNum, RCARec) = False OrElse RCARec Is Nothing Then
                AllRead = False
                RCARec = New VoipDataAccess.DataItems.dbRCAProps
                Call InitDefaults(RCARec)
                RCARec.MacNum = m_MacNum
            End If
        End If
        If m_PropType = PropTypes.Admin Then
            If dbAccess.AdminProps_GetItem(m_MacNum, AdminRec) = False OrElse AdminRec Is Nothing Then
                AllRead = False
                AdminRec = New VoipDataAccess.DataItems.dbAdminProps
                Call InitDefaults(AdminRec)
                AdminRec.MacNum = m_MacNum
            End If
        End If
        If m_PropType = PropTypes.ClockGW Then
            If dbAccess.ClockGateway_GetItem(m_MacNum, GatewayRec) = False OrElse GatewayRec Is Nothing Then
                AllRead = False
                GatewayRec = New VoipDataAccess.DataItems.dbClockGateway
                Call InitDefaults(GatewayRec)
                GatewayRec.MacNum = m_MacNum
            End If
        End If
        ' The I/O access code is code item 0 of the I/O control type, the same record the
        ' admin and clock/gateway files are written from.
        If m_HasIOCode And (m_PropType = PropTypes.Admin Or m_PropType = PropTypes.ClockGW) Then
            If dbAccess.CodeMisc_GetItem(m_MacNum, 0, CodeListItemTypes.IOControl, IOCodeRec) = False OrElse IOCodeRec Is Nothing Then
                IOCodeRec = New VoipDataAccess.DataItems.dbCodeMisc(m_MacNum, 0, CodeListItemTypes.IOControl)
            End If
        End If
        Return AllRead
    End Function

    ''' <summary>
    ''' Shows the given records; a Nothing record leaves its controls as they are.
    ''' </summary>
    Private Function LoadValues(ByVal HybridRec As VoipDataAccess.DataItems.dbHybridProps,
                                ByVal AdminRec As VoipDataAccess.DataItems.dbAdminProps,
                                ByVal RCARec As VoipDataAccess.DataItems.dbRCAProps,
                                ByVal GatewayRec As VoipDataAccess.DataItems.dbClockGateway,
                                ByVal IOCodeRec As VoipDataAccess.DataItems.dbCodeMisc) As Boolean
        LoadValues = True
        Try
            If HybridRec IsNot Nothing Then
                If m_PropType = PropTypes.RCA Then
                    txtRcaAttack.Text = CStr(HybridRec.DirectCtrlSense)
                    txtRcaRelease.Text = CStr(HybridRec.SilencePeriod)
                    chkRcaDigitalCorrect.Checked = HybridRec.DigitalCorrect
                    dpRcaDigitalInterval.Duration = HybridRec.DigitalInterval
                Else
                    txtAccessDialCode.Text = HybridRec.AccessDialCode
                    dpQueueTimeout.Duration = HybridRec.QueueTimeout
                    dpRingbackTimeout.Duration = HybridRec.RingbackTimeout
                    txtDirectCtrlSense.Text = CStr(HybridRec.DirectCtrlSense)
                    txtSilencePeriod.Text = CStr(HybridRec.SilencePeriod)
                    chkDigitalCorrect.Checked = HybridRec.DigitalCorrect
                    dpDigitalInterval.Duration = HybridRec.DigitalInterval
                    chkDetectCardFaults.Checked = HybridRec.DetectCardFaults
                    chkConfirmationTone.Checked = HybridRec.ConfirmationTone
                    chkOWPreAnnounce.Checked = HybridRec.OWPreAnnounce
                    chkSwitchFailNotify.Checked = HybridRec.SwitchFailNotify
                    chkMicVOX.Checked = HybridRec.MicVOX
                    chkEmergXferPage.Checked = HybridRec.EmergXferPage
                    ' A timeout of 0 means the overhead page has none; the picker then shows the
                    ' default, ready for when the timeout is ticked.
                    chkEmergXferTimeout.Checked = (HybridRec.EmergXferTimeout > 0)
                    If HybridRec.EmergXferTimeout > 0 Then
                        dpEmergXferTimeout.Duration = HybridRec.EmergXferTimeout
                    Else
                        dpEmergXferTimeout.Duration = DEF_EMERG_XFER_TIMEOUT
                    End If

                    ' Each failed match clears the selection and sets the result to False, but
                    ' loading goes on. VerifyData later rejects a blank level.
                    If SelectComboValue(cboEmergLevel, HybridRec.EmergLevel) = False Then
                        LoadValues = False
                        cboEmergLevel.SelectedIndex = -1
                    End If
                    If SelectComboValue(cboEmergRelayLevel, HybridRec.EmergRelayLevel) = False Then
                        LoadValues = False
                        cboEmergRelayLevel.SelectedIndex = -1
                    End If
                    If SelectComboByValue(cboCodecHybrid, HybridRec.CodecType) = False Then
                        LoadValues = False
                        cboCodecHybrid.SelectedIndex = -1
                    End If
                    If SelectGroup(cboSignGroup, HybridRec.SignGroup) = False Then LoadValues = False
                    If SelectGroup(cboEmergXferGroup, HybridRec.EmergXferGroup) = False Then LoadValues = False
                End If
            End If

            If RCARec IsNot Nothing Then
                txtHFGainToSpkr.Text = CStr(RCARec.HFGainToSpkr)
                txtHFGainFromSpkr.Text = CStr(RCARec.HFGainFromSpkr)
                txtHFGainPrivacy.Text = CStr(RCARec.HFGainPrivacy)
                txtHFGainPreAnn.Text = CStr(RCARec.HFGainPreAnn)
                txtHFGainConf.Text = CStr(RCARec.HFGainConf)
                txtOWGainToSpkr.Text = CStr(RCARec.OWGainToSpkr)
                txtOWGainPreAnn.Text = CStr(RCARec.OWGainPreAnn)
            End If

            If AdminRec IsNot Nothing Then
                dpRingbackAdmin.Duration = AdminRec.RingbackTimeout
                If SelectComboByValue(cboCodecAdmin, AdminRec.CodecType) = False Then
                    LoadValues = False
                    cboCodecAdmin.SelectedIndex = -1
                End If
            End If

            If GatewayRec IsNot Nothing Then
                txtLCDTimeout.Text = CStr(GatewayRec.RestoreLCD)
                chkPresenceEnable.Checked = GatewayRec.PresenceEnable
                txtPresenceInterval.Text = CStr(GatewayRec.PresenceInterval)
                If SelectComboByValue(cboLCDTimeFormat, GatewayRec.LCDTimeFormat) = False Then
                    LoadValues = False
                    cboLCDTimeFormat.SelectedIndex = -1
                End If
            End If

            If IOCodeRec IsNot Nothing Then
                If m_PropType = PropTypes.ClockGW Then
                    txtClockIOCode.Text = IOCodeRec.DialCode
                    txtClockIODesc.Text = IOCodeRec.Description
                Else
                    txtAdminIOCode.Text = IOCodeRec.DialCode
                    txtAdminIODesc.Text = IOCodeRec.Description
                End If
            End If
        Catch ex As Exception
            LoadValues = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The change events that usually do this were suppressed while the values were set.
            Call SetDependentStates()
        End Try
    End Function

    ''' <summary>
    ''' Callers without an Apply button can never let a conflicting dial code through.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Return SaveData(False, MsgShown)
    End Function

    ''' <summary>
    ''' Writes the shown values into the stored records, which are read again first, so values
    ''' this page does not show keep what is stored. The records and the device's update flag are
    ''' written in one transaction.
    ''' </summary>
    Public Function SaveData(ByVal FromApplyButton As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim Goodtogo As Boolean = True
        Dim SaveComplete As Boolean = False
        Dim TransName As String = ""
        Dim HybridRec As VoipDataAccess.DataItems.dbHybridProps = Nothing
        Dim AdminRec As VoipDataAccess.DataItems.dbAdminProps = Nothing
        Dim RCARec As VoipDataAccess.DataItems.dbRCAProps = Nothing
        Dim GatewayRec As VoipDataAccess.DataItems.dbClockGateway = Nothing
        Dim IOCodeRec As VoipDataAccess.DataItems.dbCodeMisc = Nothing
        Dim OldAccessCode As String = ""
        Dim OldIOCode As String = ""
        Dim OldIODesc As String = ""
        Dim OthersChanged As Boolean = False
        Dim ListSyncRequired As Boolean = False
        Dim AffectedBoxes As List(Of String) = Nothing
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            MsgShown = False

            ' Nothing to save counts as success.
            If m_InfoChanged = False Then
                SaveComplete = True
                Call SetChangedState(False)
                Return SaveComplete
            End If

            Call GetStoredRecs(HybridRec, AdminRec, RCARec, GatewayRec, IOCodeRec)
            If HybridRec IsNot Nothing Then OldAccessCode = HybridRec.AccessDialCode
            If IOCodeRec IsNot Nothing Then
                OldIOCode = IOCodeRec.DialCode
                OldIODesc = IOCodeRec.Description
            End If

            If VerifyData(FromApplyButton, OldAccessCode, OldIOCode, MsgShown) = False Then
                Goodtogo = False
                Return SaveComplete
            End If

            ' VerifyData has written the checked values back as plain digits, so CInt sees
            ' checked values below.
            Select Case m_PropType
                Case PropTypes.Hybrid
                    HybridRec.AccessDialCode = txtAccessDialCode.Text
                    HybridRec.QueueTimeout = dpQueueTimeout.Duration
                    HybridRec.RingbackTimeout = dpRingbackTimeout.Duration
                    HybridRec.DirectCtrlSense = CInt(txtDirectCtrlSense.Text)
                    HybridRec.SilencePeriod = CInt(txtSilencePeriod.Text)
                    HybridRec.EmergLevel = CInt(cboEmergLevel.SelectedItem.ToString)
                    HybridRec.EmergRelayLevel = CInt(cboEmergRelayLevel.SelectedItem.ToString)
                    ' A hidden codec chooser (one codec only) keeps the stored codec.
                    If CodecChoiceShown(cboCodecHybrid) And cboCodecHybrid.SelectedItem IsNot Nothing Then
                        HybridRec.CodecType = CType(cboCodecHybrid.SelectedItem, clsItemForList).ItemVal
                    End If
                    If ALLOW_SIGN_GROUP Then HybridRec.SignGroup = GetGroupValue(cboSignGroup)
                    HybridRec.DigitalCorrect = chkDigitalCorrect.Checked
                    HybridRec.DigitalInterval = dpDigitalInterval.Duration
                    HybridRec.EmergXferPage = chkEmergXferPage.Checked
                    If chkEmergXferTimeout.Checked Then
                        HybridRec.EmergXferTimeout = dpEmergXferTimeout.Duration
                    Else
                        HybridRec.EmergXferTimeout = 0
                    End If
                    If ALLOW_EMERG_GROUP Then HybridRec.EmergXferGroup = GetGroupValue(cboEmergXferGroup)
                    HybridRec.DetectCardFaults = chkDetectCardFaults.Checked
                    HybridRec.ConfirmationTone = chkConfirmationTone.Checked
                    HybridRec.OWPreAnnounce = chkOWPreAnnounce.Checked
                    HybridRec.SwitchFailNotify = chkSwitchFailNotify.Checked
                    HybridRec.MicVOX = chkMicVOX.Checked

                Case PropTypes.RCA
                    HybridRec.DirectCtrlSense = CInt(txtRcaAttack.Text)
                    HybridRec.SilencePeriod = CInt(txtRcaRelease.Text)
                    HybridRec.DigitalCorrect = chkRcaDigitalCorrect.Checked
                    HybridRec.DigitalInterval = dpRcaDigitalInterval.Duration
                    RCARec.HFGainToSpkr = CInt(txtHFGainToSpkr.Text)
                    RCARec.HFGainFromSpkr = CInt(txtHFGainFromSpkr.Text)
                    RCARec.HFGainPrivacy = CInt(txtHFGainPrivacy.Text)
                    RCARec.HFGainPreAnn = CInt(txtHFGainPreAnn.Text)
                    RCARec.HFGainConf = CInt(txtHFGainConf.Text)
                    RCARec.OWGainToSpkr = CInt(txtOWGainToSpkr.Text)
                    RCARec.OWGainPreAnn = CInt(txtOWGainPreAnn.Text)

                Case PropTypes.Admin
                    AdminRec.RingbackTimeout = dpRingbackAdmin.Duration
                    If CodecChoiceShown(cboCodecAdmin) And cboCodecAdmin.SelectedItem IsNot Nothing Then
                        AdminRec.CodecType = CType(cboCodecAdmin.SelectedItem, clsItemForList).ItemVal
                    End If
                    If IOCodeRec IsNot Nothing Then
                        IOCodeRec.DialCode = txtAdminIOCode.Text
                        IOCodeRec.Description = FixStringForTool(txtAdminIODesc.Text)
                    End If

                Case PropTypes.ClockGW
                    GatewayRec.RestoreLCD = CInt(txtLCDTimeout.Text)
                    GatewayRec.PresenceEnable = chkPresenceEnable.Checked
                    GatewayRec.PresenceInterval = CInt(txtPresenceInterval.Text)
                    If ALLOW_LCD_TIME_FORMAT And cboLCDTimeFormat.SelectedItem IsNot Nothing Then
                        GatewayRec.LCDTimeFormat = CType(cboLCDTimeFormat.SelectedItem, clsItemForList).ItemVal
                    End If
                    If IOCodeRec IsNot Nothing Then
                        IOCodeRec.DialCode = txtClockIOCode.Text
                        IOCodeRec.Description = FixStringForTool(txtClockIODesc.Text)
                    End If

                Case Else
                    Goodtogo = False
            End Select

            If Goodtogo = True Then
                ' The records and the update-required flag are written together. A failure in
                ' any rolls all back, so the device is never flagged without its new settings.
                If dbAccess.Transaction_Begin(TransName) = False Then
                    Goodtogo = False
                Else
                    If Goodtogo And HybridRec IsNot Nothing Then
                        If dbAccess.HybridProps_AddEdit(HybridRec) = False Then Goodtogo = False
                    End If
                    If Goodtogo And HybridRec IsNot Nothing Then
                        ' Relays elsewhere that follow the old system access code are moved to
                        ' the new one. This runs after the write, so the old code is no longer
                        ' found on this controller.
                        If dbAccess.HybridProps_SyncAfterAccessCodeChange(False, OldAccessCode, HybridRec.AccessDialCode, OthersChanged) = False Then Goodtogo = False
                    End If
                    If Goodtogo And RCARec IsNot Nothing Then
                        If dbAccess.RCAProps_AddEdit(RCARec) = False Then Goodtogo = False
                    End If
                    If Goodtogo And AdminRec IsNot Nothing Then
                        If dbAccess.AdminProps_AddEdit(AdminRec) = False Then Goodtogo = False
                    End If
                    If Goodtogo And GatewayRec IsNot Nothing Then
                        If dbAccess.ClockGateway_AddEdit(GatewayRec) = False Then Goodtogo = False
                    End If
                    If Goodtogo And IOCodeRec IsNot Nothing Then
                        If dbAccess.CodeMisc_AddEdit(IOCodeRec) = False Then Goodtogo = False
                        If Goodtogo Then
                            If UpdateIOCodeList(IOCodeRec, OldIOCode, OldIODesc, ListSyncRequired, AffectedBoxes) = False Then Goodtogo = False
                        End If
                    End If
                    If Goodtogo = True Then
                        If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then Goodtogo = False
                    End If

                    If Goodtogo = False Then
                        dbAccess.Transaction_Rollback()
                    Else
                        SaveComplete = dbAccess.Transaction_Commit()
                        If SaveComplete Then
                            Call SetChangedState(False)
                            ' The main form is told only after the commit succeeds, so its
                            ' pending-update state never runs ahead of the database.
                            Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                            If ListSyncRequired Then Call frmMaine.DefInstance.SetListUpdateRequired(True, AffectedBoxes)
                            If OthersChanged Then Call frmMaine.DefInstance.RefreshUpdateRequired()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            dbAccess.Transaction_Rollback(TransName)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
        Return SaveComplete
    End Function

    ''' <summary>
    ''' Keeps the code list in step with the I/O access code, as for the other coded items: a
    ''' code added or removed synchronizes the list, a changed code or description updates it.
    ''' Devices left out of the code list skip this.
    ''' </summary>
    Private Function UpdateIOCodeList(ByVal IOCodeRec As VoipDataAccess.DataItems.dbCodeMisc, ByVal OldCode As String, ByVal OldDesc As String,
                                      ByRef ListSyncRequired As Boolean, ByRef AffectedBoxes As List(Of String)) As Boolean
        Dim RetVal As Boolean = True
        Dim ItemUpdated As Boolean
        Try
            If DEVINFO(m_DevType).ExcludeFromCodeList Then Return True
            If ((Len(OldCode) = 0) Or (Len(IOCodeRec.DialCode) = 0)) And (OldCode <> IOCodeRec.DialCode) Then
                Dim ListItemTypes As New HashSet(Of CodeListItemTypes)
                ListItemTypes.Add(CodeListItemTypes.IOControl)
                If dbAccess.CodeList_Synchronize(m_MacNum, ListItemTypes, AffectedBoxes, ListSyncRequired) = False Then RetVal = False
            Else
                ItemUpdated = False
                If dbAccess.CodeList_UpdateDesc(m_MacNum, 0, CodeListItemTypes.IOControl, IOCodeRec.Description, OldDesc, ItemUpdated) = False Then
                    RetVal = False
                ElseIf ItemUpdated Then
                    ListSyncRequired = True
                End If
                If RetVal Then
                    ItemUpdated = False
                    If dbAccess.CodeList_UpdateDialCode(m_MacNum, 0, CodeListItemTypes.IOControl, m_DevType, IOCodeRec.DialCode, OldCode, ItemUpdated) = False Then
                        RetVal = False
                    ElseIf ItemUpdated Then
                        ListSyncRequired = True
                    End If
                End If
                If RetVal And ListSyncRequired Then
                    If dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, AffectedBoxes) = False Then RetVal = False
                End If
            End If
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            ' Keeps the main form's pending-changes state in step with this page's Apply and
            ' Cancel buttons.
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Controls that depend on a tick: intervals and timeouts are editable only while their
    ''' feature is on. The server hint shows when overhead page transfer is on but no server
    ''' address is set.
    ''' </summary>
    Private Sub SetDependentStates()
        Try
            lblDigitalInterval.Enabled = chkDigitalCorrect.Checked
            dpDigitalInterval.Enabled = chkDigitalCorrect.Checked
            lblRcaDigitalInterval.Enabled = chkRcaDigitalCorrect.Checked
            dpRcaDigitalInterval.Enabled = chkRcaDigitalCorrect.Checked
            chkEmergXferTimeout.Enabled = chkEmergXferPage.Checked
            dpEmergXferTimeout.Enabled = chkEmergXferPage.Checked And chkEmergXferTimeout.Checked
            lblEmergXferGroup.Enabled = chkEmergXferPage.Checked
            cboEmergXferGroup.Enabled = chkEmergXferPage.Checked
            Dim ShowServerInfo As Boolean = chkEmergXferPage.Checked And String.IsNullOrWhiteSpace(m_AppServerAddr)
            pbAppServerInfo.Visible = ShowServerInfo
            lblAppServerInfo.Visible = ShowServerInfo
            lblPresenceInterval.Enabled = chkPresenceEnable.Checked
            txtPresenceInterval.Enabled = chkPresenceEnable.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the group box of the device's property type, with the buttons right under it.
    ''' Without a valid device, or for a type this page does not cover, everything is hidden.
    ''' </summary>
    Private Sub SetMainControlStates(ByVal AllowControls As Boolean)
        Try
            Dim ShownBox As System.Windows.Forms.GroupBox = Nothing
            ' Visible reads back False while the page itself is not shown yet, so the box is
            ' picked from the type rather than from the boxes.
            If AllowControls Then
                Select Case m_PropType
                    Case PropTypes.Hybrid : ShownBox = GroupBoxHybrid
                    Case PropTypes.Admin : ShownBox = GroupBoxAdmin
                    Case PropTypes.RCA : ShownBox = GroupBoxRCA
                    Case PropTypes.ClockGW : ShownBox = GroupBoxClockGW
                End Select
            End If
            GroupBoxHybrid.Visible = (ShownBox Is GroupBoxHybrid)
            GroupBoxAdmin.Visible = (ShownBox Is GroupBoxAdmin)
            GroupBoxRCA.Visible = (ShownBox Is GroupBoxRCA)
            GroupBoxClockGW.Visible = (ShownBox Is GroupBoxClockGW)

            If ShownBox Is Nothing Then
                PanelButtons.Visible = False
            Else
                ' Locations are shifted by the scroll position while the page is scrolled.
                ShownBox.Top = m_GroupBoxTop + Me.AutoScrollPosition.Y
                PanelButtons.Top = ShownBox.Top + ShownBox.Height + m_Scaler.ScaleHeightByCurrent(5)
                PanelButtons.Visible = True
            End If
            cmdEmail.Visible = (m_PropType = PropTypes.ClockGW)

            lblAdminIOCode.Visible = m_HasIOCode
            txtAdminIOCode.Visible = m_HasIOCode
            lblAdminIODesc.Visible = m_HasIOCode
            txtAdminIODesc.Visible = m_HasIOCode
            lblClockIOCode.Visible = m_HasIOCode
            txtClockIOCode.Visible = m_HasIOCode
            lblClockIODesc.Visible = m_HasIOCode
            txtClockIODesc.Visible = m_HasIOCode

            Dim ShowCodec As Boolean = CodecChoiceShown(cboCodecHybrid)
            lblCodecHybrid.Visible = ShowCodec
            cboCodecHybrid.Visible = ShowCodec
            ShowCodec = CodecChoiceShown(cboCodecAdmin)
            lblCodecAdmin.Visible = ShowCodec
            cboCodecAdmin.Visible = ShowCodec
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            ' this catches Designer errors
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A dial code is blank or exactly CURRENT_CODE_LENGTH digits, and must not clash with
    ''' another code. The trimmed code is written back to the box. Conflicts are listed in the
    ''' code error form; only the Apply button may continue past them.
    ''' </summary>
    Private Sub VerifyDialCode(ByVal txtCode As System.Windows.Forms.TextBox, ByVal FieldName As String, ByVal CodeType As CodeTypes, ByVal CurrCode As String,
                               ByVal FromApplyButton As Boolean, ByRef ErrMsg As String, ByRef TheControl As Control, ByRef MsgShown As Boolean)
        Dim EnteredCode As String = Trim(txtCode.Text)
        Dim InvalidCodes As List(Of VoipDataAccess.DataItems.dbCodeItem) = Nothing
        txtCode.Text = EnteredCode
        If EnteredCode.Length = 0 Then Exit Sub
        If EnteredCode.Length <> CURRENT_CODE_LENGTH Or AllDigits(EnteredCode) = False Then
            ErrMsg = "The '" & FieldName & "' must be " & CURRENT_CODE_LENGTH & " digits or left blank."
            TheControl = txtCode
            Exit Sub
        End If

        Dim EnteredItem As New VoipDataAccess.DataItems.dbCodeItem
        EnteredItem.DialCode = EnteredCode
        EnteredItem.CodeType = CodeType
        EnteredItem.CurrentCode = CurrCode
        EnteredItem.MacNum = m_MacNum
        EnteredItem.DevType = m_DevType
        EnteredItem.ItemIndex = 0
        ' If conflicts cannot be looked up, the code is treated as invalid rather than accepted.
        If dbAccess.DialCodes_GetItemConflicts(InvalidCodes, EnteredItem) = False Then
            ErrMsg = "The validity of the entered '" & FieldName & "' could not be determined."
            TheControl = txtCode
        ElseIf InvalidCodes.Count > 0 Then
            Dim ErrorForm As New frmCodeErrors
            ErrorForm.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered
            ErrorForm.EnteredItem = EnteredItem
            ErrorForm.InvalidCodes = InvalidCodes
            ErrorForm.AvoidFullRefresh = True
            Me.Cursor = System.Windows.Forms.Cursors.Default
            ErrorForm.ShowDialog()
            If Not FromApplyButton Or Not ErrorForm.AllowContinue Then
                MsgShown = True
                TheControl = txtCode
            End If
            ErrorForm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' A number box must hold a whole number; the parsed value is written back, so "0090"
    ''' becomes "90". Only gains may be negative.
    ''' </summary>
    Private Sub VerifyNumber(ByVal txtNumber As System.Windows.Forms.TextBox, ByVal FieldName As String, ByVal AllowNegative As Boolean,
                             ByRef ErrMsg As String, ByRef TheControl As Control)
        Dim CurrValue As Integer
        Dim txtData As String = Trim(txtNumber.Text)
        If Integer.TryParse(txtData, CurrValue) AndAlso (AllowNegative Or (CurrValue >= 0 And AllDigits(txtData))) Then
            txtNumber.Text = CStr(CurrValue)
        Else
            ErrMsg = "The '" & FieldName & "' must be a whole number."
            TheControl = txtNumber
        End If
    End Sub

    ' verifies all data input on form.
    ' Pops up a messagebox if there is a problem and sets focus on the
    ' appropriate control.
    ' - returns true if data on form is sane
    Private Function VerifyData(ByVal FromApplyButton As Boolean, ByVal CurrAccessCode As String, ByVal CurrIOCode As String, ByRef MsgShown As Boolean) As Boolean
        ' Checks run in a fixed order and each runs only while no problem was found, so only the
        ' first problem is reported and focused.
        Dim TheControl As Control = Nothing
        Dim ErrMsg As String = ""
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            VerifyData = False
            MsgShown = False

            Select Case m_PropType
                Case PropTypes.Hybrid
                    If ErrMsg = "" And MsgShown = False Then VerifyDialCode(txtAccessDialCode, "System Access Dial Code", CodeTypes.SystemAccessCode, CurrAccessCode, FromApplyButton, ErrMsg, TheControl, MsgShown)
                    If ErrMsg = "" And MsgShown = False Then VerifyNumber(txtDirectCtrlSense, "Audio Detect Direction Control Sensitivity", False, ErrMsg, TheControl)
                    If ErrMsg = "" And MsgShown = False Then VerifyNumber(txtSilencePeriod, "Handsfree Silence Confirmation Period", False, ErrMsg, TheControl)
                    If ErrMsg = "" And MsgShown = False Then
                        If cboEmergLevel.SelectedItem Is Nothing Then
                            ErrMsg = "A valid 'Emergency Group Volume Priority Level' must be selected."
                            TheControl = cboEmergLevel
                        ElseIf cboEmergRelayLevel.SelectedItem Is Nothing Then
                            ErrMsg = "A valid 'Emergency Group Relay Priority Level' must be selected."
                            TheControl = cboEmergRelayLevel
                        ElseIf CodecChoiceShown(cboCodecHybrid) And cboCodecHybrid.SelectedItem Is Nothing Then
                            ErrMsg = "A valid 'Codec Type' must be selected."
                            TheControl = cboCodecHybrid
                        End If
                    End If

                Case PropTypes.RCA
                    If ErrMsg = "" Then VerifyNumber(txtRcaAttack, "Audio Detect Direction Control Sensitivity", False, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtRcaRelease, "Handsfree Silence Confirmation Period", False, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtHFGainToSpkr, "Handsfree Gain to Speaker", True, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtHFGainFromSpkr, "Handsfree Gain from Speaker", True, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtHFGainPrivacy, "Handsfree Gain Privacy Tone", True, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtHFGainPreAnn, "Handsfree Gain Pre-Announce", True, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtHFGainConf, "Handsfree Gain Confirmation Tone", True, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtOWGainToSpkr, "One-Way Gain to Speaker", True, ErrMsg, TheControl)
                    If ErrMsg = "" Then VerifyNumber(txtOWGainPreAnn, "One-Way Gain Pre-Announce", True, ErrMsg, TheControl)

                Case PropTypes.Admin
                    If m_HasIOCode Then VerifyDialCode(txtAdminIOCode, "Device I/O Access Code", CodeTypes.CodeListIOCode, CurrIOCode, FromApplyButton, ErrMsg, TheControl, MsgShown)
                    If ErrMsg = "" And MsgShown = False Then
                        If CodecChoiceShown(cboCodecAdmin) And cboCodecAdmin.SelectedItem Is Nothing Then
                            ErrMsg = "A valid 'Codec Type' must be selected."
                            TheControl = cboCodecAdmin
                        End If
                    End If

                Case PropTypes.ClockGW
                    If m_HasIOCode Then VerifyDialCode(txtClockIOCode, "Device I/O Access Code", CodeTypes.CodeListIOCode, CurrIOCode, FromApplyButton, ErrMsg, TheControl, MsgShown)
                    If ErrMsg = "" And MsgShown = False Then VerifyNumber(txtLCDTimeout, "LCD Return to Home Timeout", False, ErrMsg, TheControl)
                    If ErrMsg = "" And MsgShown = False Then VerifyNumber(txtPresenceInterval, "Presence Message Interval", False, ErrMsg, TheControl)
            End Select

            If ErrMsg = "" And MsgShown = False Then
                ' everything checked out, so far so good...
                VerifyData = True
            Else
                ' something didn't work
                If MsgShown = False Then
                    MsgShown = True
                    ' The wait cursor is cleared before the modal box so it does not stay busy
                    ' while the user reads the error.
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If
                If TheControl Is Nothing = False Then
                    If TheControl.Enabled Then TheControl.Focus()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Function

End Class
