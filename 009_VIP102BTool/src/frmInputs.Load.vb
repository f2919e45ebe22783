Imports VIP102BTool.VoipConstants
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmInputs
    Inherits Form

#Region "Helper Methods"

    ''' <summary>
    ''' Clear out and initialized the input form controls so they can be
    ''' loaded with new input data (InitForLoadData)
    ''' </summary>
    ''' <returns>A boolean indicating the result of the operation</returns>
    ''' <remarks></remarks>
    Private Function InitForLoadData() As Boolean

        ' Called on every LoadData before any stored values are applied. Fields that the loaders
        ' write only for certain input functions keep these blank or default values for all other
        ' functions.
        Try

            ' First initialize all the controls
            m_VoxConflictChannel = -1

            txtHours.Text = "0"
            txtMins.Text = "0"
            txtSecs.Text = "0"
            txtName.Text = ""
            txtDestCode.Text = ""
            txtSyslogMsg.Text = ""
            txtValAuto.Text = ""
            txtValSec.Text = ""
            cboValAuto.Text = ""
            cboValSec.Text = ""
            txtSIPAuto.Text = ""
            txtSIPSec.Text = ""
            txtSIPFwdRequest.Text = ""
            txtSMAddress.Text = ""
            txtSMPlaylist.Text = ""
            txtSMToken.Text = ""

            chkGroupHandshake.Checked = False
            chkSuperInputBase.Checked = False
            chkSuperInputLocal.Checked = False
            chkSMValidate.Checked = False

            ' These defaults stay in place unless the input's function is cfOperatorMonitor, since
            ' only that function overwrites them.
            chkAllowCancel.Checked = True
            dpStrobeDuration.Duration = 300
            SelectComboByValue(cboSMProtocol, 0)

            ' These limits cap every code entry box at CURRENT_CODE_LENGTH characters.
            txtDestCode.MaxLength = CURRENT_CODE_LENGTH
            txtValAuto.MaxLength = CURRENT_CODE_LENGTH
            txtValSec.MaxLength = CURRENT_CODE_LENGTH
            cboValAuto.MaxLength = CURRENT_CODE_LENGTH
            cboValSec.MaxLength = CURRENT_CODE_LENGTH

            Try

                ' Unchecking items raises ItemChecked. LoadData sets m_IgnoreClicks before calling
                ' this so those events are ignored.
                lvGroups.BeginUpdate()

                For Each lvi As ListViewItem In lvGroups.Items
                    lvi.Checked = False
                Next lvi

            Catch ex As Exception

            Finally

                ' The inner Try swallows errors so that EndUpdate always runs and an unchecking
                ' failure does not make this method return False.
                lvGroups.EndUpdate()

            End Try

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Only exactly zero means "no boot delay". A negative value counts as a set delay and is
    ''' loaded as is. With zero, the picker shows 60 ready for the user to enable it.
    ''' </summary>
    Private Sub LoadBootDelay(ByVal BootDelay As Integer)

        Try

            'Do we have a delay for supervision during boot?
            If BootDelay = 0 Then
                ' No BootDelay, uncheck the control and set to default
                chkBootDelay.Checked = False
                dpBootDelay.Duration = 60
            Else
                ' Yes BootDelay, check the control and load it
                chkBootDelay.Checked = True
                dpBootDelay.Duration = BootDelay
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the boot delay, any value of zero or below counts as "off" here. The picker then
    ''' shows 30.
    ''' </summary>
    Private Sub LoadDNDDuration(ByVal DNDDuration As Integer)

        Try

            'Do we have a dnd duration?
            If DNDDuration > 0 Then
                ' Yes DNDDuration, check the control and load it
                chkDNDDuration.Checked = True
                dpDNDDuration.Duration = DNDDuration
            Else
                ' No DNDDuration, uncheck the control and set to default
                chkDNDDuration.Checked = False
                dpDNDDuration.Duration = 30
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Any value of zero or below counts as "off".
    ''' </summary>
    Private Sub LoadDNDNotify(ByVal DNDNotify As Integer)

        Try

            'Do we have a dnd notify?
            If DNDNotify > 0 Then
                ' Yes DNDNotify, check the control and load it
                chkDNDNotify.Checked = True
                dpDNDNotify.Duration = DNDNotify
            Else
                ' No DNDNotify, uncheck the control and set to default
                chkDNDNotify.Checked = False
                dpDNDNotify.Duration = 10
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Only exactly zero means "off", and the picker is then also set to 0.
    ''' </summary>
    Private Sub LoadValidityDelay848(ByVal ValidityDelay As Integer)

        Try
            'Do we have a delay?
            If ValidityDelay = 0 Then
                ' No Delay, uncheck the control and set to default
                chkValidityDelay848.Checked = False
                dpValidityDelay848.Duration = 0
            Else
                ' Yes Delay, check the control and load it
                chkValidityDelay848.Checked = True
                dpValidityDelay848.Duration = ValidityDelay
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Same rule as the 848 version, but for the standard controls: only exactly zero means "off".
    ''' </summary>
    Private Sub LoadValidityDelayStnd(ByVal ValidityDelay As Integer)

        Try

            'Do we have a delay?
            If ValidityDelay = 0 Then
                ' No Delay, uncheck the control and set to default
                chkValidityDelayStnd.Checked = False
                dpValidityDelayStnd.Duration = 0
            Else
                ' Yes Delay, check the control and load it
                chkValidityDelayStnd.Checked = True
                dpValidityDelayStnd.Duration = ValidityDelay
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' InitDevice rebuilds every device-level list and layout. InitCard, or InitDevice, reloads the
    ''' active card. The current input is always reloaded. Returns False if any step failed, but the
    ''' remaining steps still run, so the form may be partly filled.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean, ByVal InitCard As Boolean) As Boolean

        Dim bRetVal As Boolean
        Dim dbBoxTemp As dbBox = Nothing

        ' m_IgnoreClicks was set first because InitForLoadData and the group load change item
        ' check states. The Finally clears the flag again even if a step throws.
        Try

            'Initialize our return value
            bRetVal = True

            'Block lvGroups.ItemChecked from firing 
            m_IgnoreClicks = True

            Me.Cursor = Cursors.WaitCursor

            'Init our controls before populating
            If InitForLoadData() = False Then bRetVal = False

            'Load the BoxInfo
            If dbAccess.Boxes_GetItem(dbBoxTemp, m_MacNum) = False Then
                ' Without the box record, no device, card or input setup runs.
                bRetVal = False

                'No BoxInfo, hide all controls
                HideAllControls()

            Else

                '**********************************************************
                'Are we initializing the device?
                If InitDevice = True Then

                    'Set all the variables relevant to the device
                    If Not SetDeviceVariables(dbBoxTemp) Then
                        bRetVal = False
                    End If

                    'Setup our card list dropdown
                    If Not SetupCardList(dbBoxTemp.InputChannels, dbBoxTemp.Inputs) Then
                        bRetVal = False
                    End If

                    'Setup the view for BaseSupervision
                    If Not SetupBaseSupervision() Then bRetVal = False

                    'Setup our channel list dropdown
                    If Not SetupChannelList(dbBoxTemp.Channels) Then
                        bRetVal = False
                    End If

                    'Setup our Config list dropdown
                    If Not SetupConfigList() Then bRetVal = False

                    'Setup the groups listview control
                    If Not SetupGroupsList() Then bRetVal = False

                    'Create our AutoDest lookup table
                    If Not SetupAutoDestLookup(dbBoxTemp.DevType) Then bRetVal = False

                    'Show the ResendInterval
                    If Not SetupResendInterval() Then bRetVal = False

                    'Setup our SIP Active Time dropdown
                    If Not SetupSIPActiveTime() Then bRetVal = False

                    'Setup our Active Time dropdowns
                    If Not SetupVPHActiveTime() Then bRetVal = False
                    ' Both active time lists are built on every device init, even though
                    ' Load848Data shows them only when the device has VPH.
                    If Not SetupBaseActiveTime() Then bRetVal = False

                    'Setup our Mode dropdown
                    If Not SetupCtlMode() Then bRetVal = False

                    'Setup our Deactivate dropdown
                    If Not SetupDeactivationMode() Then bRetVal = False

                    'Setup our SendState list dropdown
                    If Not SetupSendStateList() Then bRetVal = False

                    'Setup our controls select list, combos, etc
                    If Not SetupControlList() Then bRetVal = False

                    'Setup the start/stop locations for controls
                    If Not SetControlLocations(dbBoxTemp.InputChannels) Then bRetVal = False

                End If

                '**********************************************************
                'Do we need to setup for an active card
                If InitDevice = True Or InitCard = True Then
                    ' Yes, need to setup for an active card

                    'Load the current active card into memory and populate the controls
                    If Not SetupForActiveCard() Then bRetVal = False

                    'Setup for multi-card devices
                    If Not SetMainControlStates() Then bRetVal = False

                    'Setup all of our navigation button states
                    If Not SetNavButtonStates() Then bRetVal = False

                End If

                '**********************************************************
                'Set our current input
                If Not SetCurrentInput() Then bRetVal = False

                '**********************************************************
                'Setup the view for our current inputType
                If Not SetupForInputType() Then bRetVal = False

                '**********************************************************
                'Load the data
                If m_Use848Values = True Then
                    'Do we use 848 values for this device?
                    ' Yes
                    'Load the current input into memory and populate controls
                    If Not Load848Data() Then bRetVal = False
                Else
                    ' No, Load Local values
                    If Not LoadStandardData() Then bRetVal = False
                End If

                ' This runs last, after the controls hold the loaded input's values.
                If Not SetupForFunction() Then bRetVal = False

                '**********************************************************

            End If

            ' A False result can come from any single step. The others have still been applied.
            Return bRetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return (False)

        Finally

            'Mess with our current variables
            m_LastMacNum = m_MacNum
            ' The card and port selections are cleared in the Finally, so a later load never
            ' reuses them, even after a failure.
            m_InitCardNum = -1
            m_InitPortNum = 0

            'Set our changed flag so our current card
            'goes into the database
            SetChangedState(False)

            'Reset our cursor
            Me.Cursor = Cursors.Default

            'Re-enable the lvGroups checked event
            m_IgnoreClicks = False

        End Try

    End Function

    ''' <summary>
    ''' Loads the current input from the 848 table. If no record exists, it falls back to
    ''' Load848Defaults. Visibility of the optional controls is set before any values so hidden
    ''' controls are not left showing.
    ''' </summary>
    Private Function Load848Data() As Boolean

        Dim retVal As Boolean
        Dim iIndex As Integer

        Dim currSendState As String

        Dim CtrlIndex As Integer
        Dim ControlString As String
        Dim CodeMapFormat As CodeMapFormats
        Dim CodeItem As dbCodeMap

        Dim SendDefault848 As dbInput848
        Dim Input848 As dbInput848 = Nothing

        Try

            retVal = True

            'Reset our vox controls
            If SetVOXInfoState(False, -1) = False Then retVal = False

            'Reset our autolink checkstate
            If SetAutoLinkState(False) = False Then retVal = False

            'Should we show our Validity and BootDelay?
            chkBootDelay.Visible = m_HasBootDelay
            dpBootDelay.Visible = m_HasBootDelay
            chkValidityDelay848.Visible = m_HasValidityDelay
            dpValidityDelay848.Visible = m_HasValidityDelay

            'Should we show our sip active time
            ' These controls are visible only when active devices
            ' require 848 values, unless it moves to non-848
            lblSIPActiveTime.Visible = m_HasSIPActiveTime
            cboSIPActiveTime.Visible = m_HasSIPActiveTime

            lblVPHActiveTime.Visible = m_HasVPH
            cboVPHActiveTime.Visible = m_HasVPH
            lblBaseActiveTime.Visible = m_HasVPH
            cboBaseActiveTime.Visible = m_HasVPH
            lblCtlMode.Visible = m_HasVPH
            cboCtlMode.Visible = m_HasVPH
            lblDeactivateMode.Visible = m_HasVPH
            cboDeactivateMode.Visible = m_HasVPH


            'Initialize our send default values
            SendDefault848 = New dbInput848
            ' These defaults back up stored priority and send state values that are not in their
            ' lists.
            InitDefaults(SendDefault848)

            'Try to retrieve our item from the db
            If dbAccess.Inputs848_GetItem(Input848, m_MacNum, m_InputNum) = False Then
                'We failed to retrieve the item
                retVal = False

                'So we'll load a empty item
                Load848Defaults()

            Else

                txtName.Text = Input848.Description

                chkGroupHandshake.Checked = Input848.GroupHandshake

                'We retrieved our item so show the data

                'Priority
                If cboPriority.Items.Count > 0 Then
                    ' Fallback order is the stored value, then the default value, then the first
                    ' entry. Any fallback marks the load as failed.
                    If SelectStrComboByValue(cboPriority, Input848.Priority) = False Then
                        'This is not a critical error, we can still continue
                        retVal = False
                        'If still can't set priority to default then set to index 0
                        If SelectStrComboByValue(cboPriority, SendDefault848.Priority) = False Then
                            cboPriority.SelectedIndex = 0
                        End If
                    End If
                End If

                'SendState
                If cboSendState.Items.Count > 0 Then
                    currSendState = Input848.SendState

                    ' Without extension values, the momentary states are shown as their plain
                    ' counterparts. For example, a stored MOMCLOSED selects CLOSED.
                    If Not m_Ext848Values Then

                        'If we are running on non-extension values then hide our current open/closed
                        currSendState = If(currSendState = "MOMOPEN", "OPEN", currSendState)
                        currSendState = If(currSendState = "MOMCLOSED", "CLOSED", currSendState)

                    End If

                    If SelectStrComboByValue(cboSendState, currSendState) = False Then
                        'This is not a critical error, we can still continue
                        retVal = False
                        'If still can't set sendState to default then set to index 0
                        If SelectStrComboByValue(cboSendState, SendDefault848.SendState) = False Then
                            cboSendState.SelectedIndex = 0
                        End If
                    End If
                End If

                'resendInterval
                If SelectComboIndex(cboResendInterval, Input848.ResendInterval) = False Then
                    'This is not a critical error, we can still continue
                    cboResendInterval.SelectedIndex = -1
                End If

                'resendCheck
                If Load848ResendCheck(Input848.ResendCheck) = False Then
                    'This is not a critical error, we can still continue
                    retVal = False
                End If

                'We have our _BootDelay inputs checked
                If m_HasBootDelay = True Then
                    'So we will load it
                    LoadBootDelay(Input848.BootDelay)
                End If

                'We have our _ValidityDelay inputs checked
                If m_HasValidityDelay = True Then
                    'So we will load it
                    LoadValidityDelay848(Input848.ValidityDelay)
                End If

                'Need to setup our SIP Active Time?
                If m_HasSIPActiveTime = True Then
                    ' Yes, our SIP ActiveTime has a standard set of valid values
                    If SelectComboIndex(cboSIPActiveTime, Input848.SIPActiveTime) = False Then
                        'This is not a critical error, we can still continue
                        cboSIPActiveTime.SelectedIndex = -1
                    End If
                End If

                'Does this input have VPH values?
                If m_HasVPH = True Then
                    ' Yes, VPH values
                    'So select the proper items for the VPH controls

                    'VPHActiveTime has a standard set of valid values
                    'so show the combo box with them
                    If SelectComboIndex(cboVPHActiveTime, Input848.VPHActiveTime) = False Then
                        'This is not a critical error, we can still continue
                        cboVPHActiveTime.SelectedIndex = -1
                    End If

                    'BaseActiveTime has a standard set of valid values
                    'so show the combo box with them
                    If SelectComboIndex(cboBaseActiveTime, Input848.BaseActiveTime) = False Then
                        'This is not a critical error, we can still continue
                        cboBaseActiveTime.SelectedIndex = -1
                    End If

                    'SelectCtlMode from the combo
                    If cboCtlMode.SelectItemValue(Input848.CtlMode) = False Then
                        'This is not a critical error, we can still continue
                        cboCtlMode.SelectedIndex = -1
                    End If

                    'SelectDeactivateMode from the combo
                    If cboDeactivateMode.SelectItemValue(Input848.DeactivateMode) = False Then
                        'This is not a critical error, we can still continue
                        cboDeactivateMode.SelectedIndex = -1
                    End If

                End If

                'Setup base destinations
                CtrlIndex = -1
                ' The format and code string from the record decide which list entry is selected.
                CodeMapFormat = Input848.DestFormat
                ControlString = Input848.ControlCodeString

                'Now see if we have this code in our combo
                If cboControl.Items.Count > 0 Then
                    For i = 0 To cboControl.Items.Count - 1

                        'Get the current ControlCodeItem
                        CodeItem = cboControl.Items(i)

                        ' A stored format of 0 matches a code string in any format. Otherwise the
                        ' format must match too. The first matching entry in list order wins.
                        If CodeItem.CodeString = ControlString AndAlso _
                            (CodeMapFormat = 0 Or CodeMapFormat = CodeItem.MapFormat) Then
                            'Found it, set our pointer and select our control item
                            CtrlIndex = i
                            cboControl.SelectedIndex = i
                            Exit For

                        End If

                    Next i
                End If

                ' When the stored code is already in the list, the extra entry added on an earlier
                ' load is kept only if it is the one that matched. Any other extra entry is
                ' dropped.
                If CtrlIndex >= 0 Then
                    'We found our code

                    'Is our m_MissingCode current
                    If CtrlIndex <> m_MissingCtrlIndex Then
                        'No, delete the existing missing code
                        RemoveMissingCtrl()
                    End If

                ElseIf CtrlIndex < 0 Then
                    ' No, don't have this code

                    'Remove extra code if any exists
                    RemoveMissingCtrl()

                    'Do we have a code string to look for?
                    If Input848.DestCode.Length > 0 Then
                        ' Yes, Code length > 0

                        'Build a new item
                        If Input848.DestGroup = True Then
                            ' This is a group address
                            CodeItem = BuildCodeMapItem(CodeMapModes.ControlItem, Input848.DestCode, 0, CType(3, CodeMapFormats))
                        Else
                            ' This is a normal address
                            CodeItem = BuildCodeMapItem(CodeMapModes.ControlItem, Input848.DestCode, Input848.DestRelay,
                                                        Input848.DestFormat)
                        End If

                        'Check and report failure
                        If CodeItem Is Nothing Then
                            ' A code that cannot be built marks the load as failed but leaves the
                            ' list unchanged.
                            retVal = False

                        Else

                            'Add our new CodeMapItem to the CodeMapCollection
                            iIndex = -1
                            ' New entries go to the end of the list. The index is recorded so the
                            ' next load can remove this entry again.
                            iIndex = cboControl.Items.Add(CodeItem)

                            If iIndex >= 0 Then
                                'The code was added successfully
                                cboControl.SelectedIndex = iIndex

                                'Set our pointer to the end
                                m_MissingCtrlIndex = iIndex

                            Else

                                'Failed to add missing code to the CodeMapCollection
                                retVal = False

                            End If

                        End If

                    End If
                End If

            End If

            Return (retVal)

        Catch ex As Exception
            ' The Finally refreshes the delay and warning controls for every outcome, including
            ' the defaults path and an exception.
            Trace.WriteLine(ex.ToString)
            Return (False)
        Finally

            'Setup our bootdelay controls
            SetupBootDelay()

            'Setup our Validity delay
            SetupValidityDelay848()

            'Setup the state of our control warning
            SetupControlWarning()

        End Try

    End Function

    ''' <summary>
    ''' Fills the 848 controls from fresh defaults when no stored record exists for the input.
    ''' </summary>
    Private Function Load848Defaults() As Boolean

        Dim Input848 As dbInput848

        Try

            Load848Defaults = True

            'Initialize our send-to-box item
            Input848 = New dbInput848

            'Get our defaults so we are sure we have a valid item
            InitDefaults(Input848)

            'Set the item value to show the user
            If m_InputNum >= 0 Then
                ' Inputs are numbered from zero but named from one. For example, input 0 gets the
                ' name "SW-1". A negative input number keeps the default description.
                Input848.Description = $"SW-{m_InputNum + 1}"
            End If

            txtName.Text = Input848.Description
            chkGroupHandshake.Checked = Input848.GroupHandshake

            'DestCode
            If cboControl.Items.Count > 0 Then
                ' With no stored record there is no code to match, so the first code entry is
                ' selected.
                cboControl.SelectedIndex = 0
            End If

            'Priority
            If cboPriority.Items.Count > 0 Then
                If SelectStrComboByValue(cboPriority, Input848.Priority) = False Then
                    'This is not a critical error, we can still continue
                    cboPriority.SelectedIndex = 0
                End If
            End If

            'SendState
            If cboSendState.Items.Count > 0 Then
                If SelectStrComboByValue(cboSendState, Input848.SendState) = False Then
                    'This is not a critical error, we can still continue
                    cboSendState.SelectedIndex = 0
                End If
            End If

            'resendInterval
            If SelectComboIndex(cboResendInterval, Input848.ResendInterval) = False Then
                'This is not a critical error, we can still continue
                cboResendInterval.SelectedIndex = -1
            End If

            'resendCheck
            If Load848ResendCheck(Input848.ResendCheck) = False Then
                'This is not a critical error, we can still continue
                Load848Defaults = False
            End If

            'Should we show the BootDelay for this 848 card?
            If m_HasBootDelay = True Then
                Call LoadBootDelay(Input848.BootDelay)
            End If

            'Should we show the ValidityDelay for this 848 card?
            If m_HasValidityDelay = True Then
                Call LoadValidityDelay848(Input848.ValidityDelay)
            End If

            'Need to setup our SIP Active Time?
            If m_HasSIPActiveTime = True Then
                ' Yes, our SIP ActiveTime has a standard set of valid values
                If SelectComboIndex(cboSIPActiveTime, Input848.SIPActiveTime) = False Then
                    'This is not a critical error, we can still continue
                    cboSIPActiveTime.SelectedIndex = -1
                End If
            End If

            'Does this input have VPH values?
            If m_HasVPH = True Then
                ' Yes, VPH values
                'So select the proper items for the VPH controls

                'VPHActiveTime has a standard set of valid values
                'so show the combo box with them
                If SelectComboIndex(cboVPHActiveTime, Input848.VPHActiveTime) = False Then
                    'This is not a critical error, we can still continue
                    cboVPHActiveTime.SelectedIndex = -1
                End If

                'BaseActiveTime has a standard set of valid values
                'so show the combo box with them
                If SelectComboIndex(cboBaseActiveTime, Input848.BaseActiveTime) = False Then
                    'This is not a critical error, we can still continue
                    cboBaseActiveTime.SelectedIndex = -1
                End If

                'SelectCtlMode from the combo
                If cboCtlMode.SelectItemValue(Input848.CtlMode) = False Then
                    'This is not a critical error, we can still continue
                    cboCtlMode.SelectedIndex = -1
                End If

                'SelectDeactivateMode from the combo
                If cboDeactivateMode.SelectItemValue(Input848.DeactivateMode) = False Then
                    'This is not a critical error, we can still continue
                    cboDeactivateMode.SelectedIndex = -1
                End If

            End If ' Does this input have VPH values?

        Catch ex As Exception
            Load848Defaults = False
            Trace.WriteLine(ex.ToString)

        Finally

            'Setup our bootdelay controls
            SetupBootDelay()

            'Setup our Validity delay
            SetupValidityDelay848()

            'Setup the state of our control warning
            SetupControlWarning()

        End Try

    End Function

    ''' <summary>
    ''' Splits a seconds count into the hours, minutes and seconds boxes.
    ''' </summary>
    Private Function Load848ResendCheck(ByVal ResendCheck As Integer) As Boolean

        Dim temp As Integer

        Try

            Load848ResendCheck = True

            ' The boxes must be reset first because each step below writes only while a remainder
            ' above zero is left. For 7200 seconds, minutes and seconds are never written and keep
            ' these zeros. For zero or a negative value, all three stay "0".
            txtHours.Text = "0"
            txtMins.Text = "0"
            txtSecs.Text = "0"

            'get hours
            If ResendCheck > 0 Then

                ' Worked example: 3725 seconds gives 1 hour (3725 \ 3600) and leaves 125. That
                ' becomes 2 minutes and leaves 5 seconds, so the boxes show 1, 2 and 5.
                temp = ResendCheck \ 3600 ' 1 hour = 3600 secs
                If temp > 0 Then
                    ResendCheck = ResendCheck Mod 3600
                Else
                    temp = 0
                End If
                txtHours.Text = CStr(temp)
            End If

            'get mins
            If ResendCheck > 0 Then

                ' Only the remainder under one hour reaches here. For example, 125 gives 2 minutes
                ' and leaves 5 seconds.
                temp = ResendCheck \ 60
                If temp > 0 Then
                    ResendCheck = ResendCheck Mod 60
                Else
                    temp = 0
                End If
                txtMins.Text = CStr(temp)
            End If

            'get secs
            If ResendCheck > 0 Then
                ' Only the remainder under one minute is left here.
                txtSecs.Text = CStr(ResendCheck)
            End If

        Catch ex As Exception
            Load848ResendCheck = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Loads the current input from the standard table. If no stored input exists, it loads the
    ''' device's default input function values. The Finally always refreshes the dependent controls
    ''' and the vox warning.
    ''' </summary>
    Private Function LoadStandardData() As Boolean

        Dim retVal As Boolean
        Dim voxConflictInput As Boolean
        Dim voxConflictChannel As Integer = -1                  'So we don't execute is checking against our channels default value of 0

        Dim defValue As Integer
        Dim inputRelay As Integer

        Dim enableCtrl As Boolean
        Dim groupName As String

        Dim Input As dbInput
        Dim Item As ListViewItem = Nothing
        Dim InputItem As dbInput = Nothing
        Dim InputChannel As dbInputChannel = Nothing
        Dim InputGroups As HashSet(Of String) = Nothing

        Try
            ' Declaration for reads
            retVal = True
            voxConflictInput = False


            ' The device type's default input function drives these defaults. The resulting record
            ' supplies the type and access level fallbacks below.
            defValue = modVIPTool.DEVINFO(m_DevType).InputFuncDefault
            Input = New dbInput
            InitDefaults(Input, defValue)

            'Try retrieve our item from the db
            If dbAccess.Inputs_GetItem(InputItem, m_MacNum, m_BaseIndex, m_InputNum) = False Then
                'We failed to retrieve the device
                retVal = False

                'We failed to get the input
                'Get the input number using the logic that was in place before, enabling the channel to follow 
                'the input number except in special cases
                inputRelay = GetDefaultChannelNum()
                'Enable AUTOLINK button, disable input channels combo
                SetAutoLinkState(True)
                ' For an input with no record, autolink is turned on and the channel follows the
                ' input number.
                SelectChannelNum(inputRelay)

                chkIgnoreBoot.Checked = False
                LoadValidityDelayStnd(0)
                LoadDNDDuration(30)
                LoadDNDNotify(0)
                ' These fallback values match the ones used for a stored input whose function is
                ' not do-not-disturb, so both cases look the same.
                SelectComboValue(cboDNDPriority, 5)
                'When you go to an unused input, default to the input's default type
                SelectComboByValue(cboType, Input.InputType)
                SelectComboByValue(cboAccessLevel, Input.AccessLevel)
                SelectComboByValue(cboAccessNight, Input.AccessNight)

                SelectStrComboByValue(cboStrobeGroup, String.Empty)

                'No function selected
                cboFunction.SelectedIndex = -1

            Else

                'Select the proper function
                If cboFunction.Items.Count > 0 Then
                    ' An unknown stored function leaves no function selected and marks the load as
                    ' failed.
                    If SelectComboByValue(cboFunction, InputItem.InputFunction) = False Then
                        'This is not a critical error, we can still continue
                        retVal = False
                        cboFunction.SelectedIndex = -1
                    End If
                End If

                'Select the proper Channel
                If SelectChannelNum(InputItem.Channel) = False Then
                    retVal = False
                End If

                ' The vox check runs only when both the function and the channel were selected
                ' without error. Up to here, retVal changes only in those two steps.
                If retVal Then
                    'Does the current input cause a conflict with the channels Vox
                    voxConflictInput = VoxConflictPresent(InputItem.InputFunction, InputItem.Channel)
                    ' At most one channel is recorded as conflicting. It stays -1 when there is no
                    ' conflict.
                    If voxConflictInput Then
                        'Sets the channel. Only ONE channel can conflict at any time
                        voxConflictChannel = InputItem.Channel
                    End If

                End If

                'autolink button checkstate
                If SetAutoLinkState(InputItem.IsAutoLinked) = False Then
                    retVal = False
                End If


                'Select the proper Type
                If cboType.Items.Count > 0 Then

                    'Reset our flag
                    enableCtrl = True

                    'Do we allow type setting for this InputFunction
                    If VoipDeviceInfo.DeviceInfo.InputFuncAllowsActivateOn(InputItem.InputFunction) = True Then
                        'Yes

                        'We put the CODE here to SHOW the control, but 
                        'disable it so the user can see which InputType
                        'is setup for the input
                        ' DO NOT SET THE ENABLE STATE OF THE CONTROL HERE!
                        If SelectComboByValue(cboType, InputItem.InputType) = True Then
                            'Set our flag
                            enableCtrl = False
                        Else
                            'Flag for no load of data
                            retVal = False
                        End If

                    End If

                    'enable this control?
                    If enableCtrl = True Then
                        'No, we should disable it because it doesn't
                        'apply to this input's InputFunction

                        If SelectComboByValue(cboType, Input.InputType) = False Then
                            'This is not a critical error, we can still continue
                            'Now force the list to the first item
                            cboType.SelectedIndex = 0
                        End If

                    End If

                End If

                'load destCode and msg if func = SYSLOG
                If InputItem.InputFunction = InputFuncsStnd.ExtSupervision Then

                    ' These boxes are filled only for syslog inputs and stay blank otherwise.
                    txtDestCode.Text = InputItem.DestCode
                    txtSyslogMsg.Text = InputItem.SyslogMsg

                End If

                'Load dnd stuff?
                If InputItem.InputFunction = InputFuncsStnd.DoNotDisturb Then

                    LoadDNDDuration(InputItem.DNDDuration)
                    LoadDNDNotify(InputItem.DNDNotify)

                    'load the priority
                    If SelectComboValue(cboDNDPriority, InputItem.DNDPriority) = False Then
                        retVal = False
                        'set to the default, normal priority
                        SelectComboValue(cboDNDPriority, 5)
                    End If
                Else
                    'initialize controls
                    LoadDNDDuration(30)
                    LoadDNDNotify(0)
                    SelectComboValue(cboDNDPriority, 5)
                End If

                'load SM address, playlist and protocol
                If InputItem.InputFunction = InputFuncsStnd.SiteManager Then

                    ' These fields are filled only for site manager inputs and keep their cleared
                    ' values otherwise.
                    txtSMAddress.Text = InputItem.SMAddress
                    txtSMPlaylist.Text = InputItem.SMPlaylist
                    txtSMToken.Text = InputItem.SMToken
                    chkSMValidate.Checked = InputItem.SMValidate

                    'Select the proper Protocol
                    If SelectComboByValue(cboSMProtocol, InputItem.SMProtocol) = False Then
                        retVal = False
                        'Set the protocol to the default
                        SelectComboByValue(cboSMProtocol, 0)
                    End If
                End If

                'Load AutoDest values if applicable
                If VoipDeviceInfo.DeviceInfo.InputFuncAllowsAutoDest(m_ConfigStyle, InputItem.InputFunction) = _
                    True Then
                    'Yes, function allows configurable autodest
                    'so load our automation codes.
                    txtValAuto.Text = InputItem.ValAuto
                    ' The same stored codes fill both the text boxes and the combos.
                    txtValSec.Text = InputItem.ValSec
                    cboValAuto.SelectItemValue(InputItem.ValAuto)
                    cboValSec.SelectItemValue(InputItem.ValSec)

                    'Old cards had no SipAuto/Sec. So only show if applicable
                    If m_HasSIPSettings Then
                        ' Without SIP settings, these boxes keep the blanks set by
                        ' InitForLoadData.
                        txtSIPAuto.Text = InputItem.SIPAuto
                        txtSIPSec.Text = InputItem.SIPSec
                    End If

                End If

                'SIPFwdRequest
                If AllowSIPFwdRequest(InputItem.InputFunction) Then
                    txtSIPFwdRequest.Text = InputItem.SIPFwdRequest
                End If

                'Set our ignoreboot flag
                If AllowIgnoreBoot(InputItem.InputFunction) = True Then
                    ' Functions that do not allow ignore-boot always show it unchecked.
                    chkIgnoreBoot.Checked = InputItem.IgnoreBoot
                Else
                    chkIgnoreBoot.Checked = False
                End If

                'Do we allow validity for this function
                If AllowValidityDelayStnd(InputItem.InputFunction) = True Then
                    'Show and load our validity delay
                    LoadValidityDelayStnd(InputItem.ValidityDelay)
                Else
                    'Hide our validity delay
                    LoadValidityDelayStnd(0)
                End If

                'Do we allow a strobe group for this function
                If VoipDeviceInfo.DeviceInfo.InputFuncAllowsStrobeGroup(InputItem.InputFunction) = False Then
                    ' A stored strobe group that is not in the list falls back to the empty entry,
                    ' as does any function that does not allow a strobe group.
                    SelectStrComboByValue(cboStrobeGroup, String.Empty)
                Else
                    If Not SelectStrComboByValue(cboStrobeGroup, InputItem.StrobeGroup) Then
                        SelectStrComboByValue(cboStrobeGroup, String.Empty)
                    End If
                End If

                'Do we allow strobe duration and cancel for this function?
                If InputItem.InputFunction = InputFuncsStnd.StrobeTimer Then
                    ' These values are overwritten only for strobe timer inputs.
                    dpStrobeDuration.Duration = InputItem.StrobeDuration
                    chkAllowCancel.Checked = InputItem.AllowCancel
                End If

                'Select the proper AccessLevel
                If cboAccessLevel.Items.Count > 0 Then

                    'Reset our flag
                    enableCtrl = True

                    'Can our device set access levels and 
                    '...does this InputFunction allow us to set access levels?
                    If VoipDeviceInfo.DeviceInfo.InputFuncAllowsAccessLevel(m_HasSerialCards, InputItem.InputFunction) = True Then
                        'Yes

                        'We put the CODE here to SHOW the control, but 
                        'disable it so the user can see which one our 
                        'input channel is programmed to control.
                        ' DO NOT SET THE ENABLE STATE OF THE CONTROL HERE!
                        If SelectComboByValue(cboAccessLevel, InputItem.AccessLevel) = True Then
                            'Set our flag
                            enableCtrl = False
                        Else
                            'Flag for no load of data
                            retVal = False
                        End If

                    End If

                    'Enable this control?
                    If enableCtrl = True Then
                        'No, we should disable it because
                        'it doesn't apply to this input's InputFunction

                        'Set to the default, all
                        If SelectComboByValue(cboAccessLevel, Input.AccessLevel) = False Then
                            'This is not a critical error, we can still continue
                            'Select the first item
                            cboAccessLevel.SelectedIndex = 0
                        End If

                    End If

                End If

                'Select the proper Night AccessLevel
                If cboAccessNight.Items.Count > 0 Then

                    'Reset our flag
                    enableCtrl = True

                    'Can our device set access levels and 
                    '...does this InputFunction allow us to set access levels?
                    If VoipDeviceInfo.DeviceInfo.InputFuncAllowsAccessLevel(m_HasSerialCards, InputItem.InputFunction) = True Then
                        'Yes

                        'We put the CODE here to SHOW the control, but 
                        'disable it so the user can see which one our 
                        'input channel is programmed to control.
                        ' DO NOT SET THE ENABLE STATE OF THE CONTROL HERE!
                        If SelectComboByValue(cboAccessNight, InputItem.AccessNight) = True Then
                            'Set our flag
                            enableCtrl = False
                        Else
                            'Flag for no load of data
                            retVal = False
                        End If

                    End If

                    'Enable this control?
                    If enableCtrl = True Then
                        'No, we should disable it because
                        'it doesn't apply to this input's InputFunction

                        'Set to the default, all
                        If SelectComboByValue(cboAccessNight, Input.AccessNight) = False Then
                            'This is not a critical error, we can still continue
                            'Select the first item
                            cboAccessNight.SelectedIndex = 0
                        End If

                    End If

                End If

                'Do we have a local supervision input?
                If m_SuperStyle = SuperviseStyles.Local Then

                    ' YES, we have local supervision inputs

                    'Does this Function support supervision
                    If VoipDeviceInfo.DeviceInfo.InputFuncAllowsSupervise(InputItem.InputFunction) = True Then
                        'YES, this function allows supervision

                        'Set our supervision checkbox
                        chkSuperInputLocal.Checked = InputItem.Supervised

                    End If

                End If  ' Do we have a local supervision input?

                'Do we have groups?
                ' If no access to groups we won't even have listview items
                If InputItem.InputFunction = InputFuncsStnd.GroupSelect Then
                    'Yes, this is a group function
                    If lvGroups.Items.Count > 0 Then
                        ' Wouldn't happen if channel has no groups assigned.
                        'Call our db interface to retrieve all grouppairs for this input
                        If dbAccess.GroupSelect_GetGroups(m_MacNum, m_BaseIndex, m_InputNum, InputGroups) = False Then
                            'This is not a critical error, we can still continue
                            retVal = False
                        Else
                            ' Every group item was unchecked in InitForLoadData, so after this
                            ' loop only the groups stored for this input are checked.
                            If InputGroups IsNot Nothing AndAlso InputGroups.Count > 0 Then
                                For Each Item In lvGroups.Items
                                    ' Items are matched by their Name, not their displayed text.
                                    groupName = Item.Name

                                    If InputGroups.Contains(groupName) Then
                                        'Check our item so it shows the correct value
                                        Item.Checked = True
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If  ' Do we have groups?
            End If

            'Do we have a basewide supervision input
            If m_SuperStyle = SuperviseStyles.Base Then
                ' YES, we have basewide supervision inputs

                'Get our supervision setting from the InputChannel
                If Not dbAccess.InputChannels_GetItem(InputChannel, m_MacNum, m_BaseIndex) Then
                    'Failed to retrieve our InputChannel?
                    retVal = False
                Else
                    'Set our supervision checkbox from our InputChannel
                    chkSuperInputBase.Checked = InputChannel.Supervised
                End If

            End If  ' Do we have basewide supervision inputs

            ' Base-wide supervision comes from the input channel record, so it is read whether or
            ' not a stored input was found.
            Return retVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return (False)
        Finally
            ' These setup calls run on every outcome, so dependent controls always follow the
            ' values that were loaded.
            SetupSuperButton()

            'Setup the dnd duration controls
            SetupDNDDuration()

            'Setup the dnd notify controls
            SetupDNDNotify()

            'Setup the SMValidate control
            SetupSMValidate()

            'Setup the ValidityDelayStnd control
            SetupValidityDelayStnd()

            ' A channel of -1 means there is no conflict. This is the same reset state that
            ' Load848Data applies.
            SetVOXInfoState(voxConflictInput, voxConflictChannel)

        End Try


    End Function


    ''' <summary>
    ''' Removes the single code entry that was added to cboControl because a stored code was not in
    ''' the list. Returns False only if the removal throws.
    ''' </summary>
    Private Function RemoveMissingCtrl() As Boolean

        Try
            RemoveMissingCtrl = True

            'is hold control index is valid
            If m_MissingCtrlIndex > 0 AndAlso _
                m_MissingCtrlIndex < cboControl.Items.Count Then

                'Remove our missing control which is in the end portion of the ControlCodeCollection
                cboControl.Items.RemoveAt(m_MissingCtrlIndex)
                ' The index is cleared so that a second call cannot remove a different entry that
                ' has moved into this slot.
                m_MissingCtrlIndex = -1

            End If

        Catch ex As Exception
            RemoveMissingCtrl = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

End Class
